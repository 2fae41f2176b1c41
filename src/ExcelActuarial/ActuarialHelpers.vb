' Helper routines for an Excel add-in, in four groups: string utilities, sorting workbook named
' ranges by the shape and contents of their cells, setting up and showing the factor dialog and
' detail boxes, and a family of calculation wrappers. Each wrapper refreshes cached probability
' arrays through MortalityModule.ComputeSurvivalProbabilities only when its br value has changed,
' then passes them to an evaluation or pricing routine and returns the result through a ByRef
' argument. Shared state lives in ExcelReport and GlobalState. BuildSummarySheetData fills
' ExcelReport.CellValues and ErrorCount, which ExportWorkbookReport reads when chInd is 7, so it
' must run first. The license is checked once, before any member of the module can be used.
Imports Excel
Imports ResourceStrings
Imports ExcelMortality
Imports ExcelReporting
Imports App.Runtime
Imports Numerics.Evaluation
Imports SpreadsheetCurves
Imports Pricing

Namespace ExcelActuarial
<System.ComponentModel.LicenseProvider(GetType(LicenseHost.AppLicenseProvider))>
Module ActuarialHelpers

    ''' <summary>
    ''' A module's Sub New is its shared constructor, so it runs once before the first member is
    ''' used. If LicenseManager.Validate throws, the type fails to initialize and every later call
    ''' into the module fails.
    ''' </summary>
    Sub New()
        System.ComponentModel.LicenseManager.Validate(GetType(ActuarialHelpers))
    End Sub

    ''' <summary>
    ''' Turns text made of two-character hex codes into characters, reading each pair three
    ''' characters apart so that one separator between pairs is skipped. Any error, such as reading
    ''' past the end, returns an empty string rather than a partial result.
    ''' </summary>
    Public Function DecodeHexString(ByVal hexText As Object) As Object 'convert hexadecimal to character string
        On Error GoTo ErrorHandler

        Dim charCode As Integer, pos As Integer
        Dim high As Integer, low As Integer
        Dim n As Integer, hiCode As Integer, loCode As Integer

        DecodeHexString = ""

        ' The pair count is the length plus one, divided by three. For "41 42" the length is 5, so
        ' 2 pairs are read: "41" at positions 1 and 2, and "42" at positions 4 and 5, giving "AB".
        For n = 1 To (Len(hexText) + 1) / 3
            pos = 3 * n - 3
            hiCode = Asc(Mid(hexText, pos + 1, 1))
            ' Only the digits 0 to 9 (codes 48 to 57) and uppercase A to F (codes 65 to 70) are
            ' read as hex values. Any other character, lowercase letters included, counts as 0.
            If 48 <= hiCode And hiCode <= 57 Then
                high = hiCode - 48
            ElseIf 65 <= hiCode And hiCode <= 70 Then
                high = hiCode - 55
            Else
                high = 0
            End If
            loCode = Asc(Mid(hexText, pos + 2, 1))
            If 48 <= loCode And loCode <= 57 Then
                low = loCode - 48
            ElseIf 65 <= loCode And loCode <= 70 Then
                low = loCode - 55
            Else
                low = 0
            End If
            ' A pair such as "4F" gives 4 * 16 + 15 = 79, which Chr turns into "O".
            charCode = high * 16 + low
            DecodeHexString = DecodeHexString & Chr(charCode)
        Next n

        Exit Function

ErrorHandler:
        Return ""

    End Function

    ''' <summary>
    ''' Returns everything after the last occurrence of the delimiter character from string-table
    ''' entry 21200. Text with no delimiter, or empty text, returns an empty string.
    ''' </summary>
    Public Function TextAfterLastDelimiter(ByVal text As String) As Object
        On Error GoTo ErrorHandler

        Dim pos As Integer
        TextAfterLastDelimiter = ""

        ' Scanning from the end means the first match is the last delimiter. With D as the
        ' delimiter, "aDbDc" returns "c", and a delimiter as the final character returns an empty
        ' string.
        For pos = Len(text) To 1 Step -1
            If Mid(text, pos, 1) = StringTable.GetString(21200) Then
                Return Mid(text, pos + 1)
            End If
        Next pos

        Exit Function

ErrorHandler:
        Return ""

    End Function

    ''' <summary>
    ''' Sorts a workbook Name into one of four table shapes by the size of its range and the values
    ''' in its cells. The ByRef outputs report the details, kind gets 1 to 4 (or 0), and the
    ''' function returns True only when a shape matched. A name that does not refer to a range, or
    ''' any other error, returns False.
    ''' </summary>
    Public Function TryGetNamedRangeInfo(ByVal item As Name, ByRef rangeName As String, ByRef rng As Range, ByRef sheet As Worksheet, ByRef sheetName As String, ByRef rowCount As Integer, ByRef colCount As Integer, ByRef kind As Integer) As Boolean
        Dim headerRange As Range
        Dim valueRange As Range
        Dim values(6) As Object

        On Error GoTo ErrorHandler
        ' The outputs are assigned before any test, so they stay filled in for the caller even
        ' when the function later returns False.
        rangeName = item.Name
        rng = item.RefersToRange
        sheet = rng.Parent
        sheetName = sheet.Name
        rowCount = rng.Rows.Count
        colCount = rng.Columns.Count
        kind = 0

        ' A name containing string-table entry 20028 is rejected at once by jumping to the
        ' handler, which returns False.
        If InStr(rangeName, StringTable.GetString(20028)) <> 0 Then GoTo ErrorHandler
        'Case 1: qx 1-col, single ht.
        If colCount = 2 And 1 <= rowCount And rowCount <= 200 Then
            Dim ageRange As Range = sheet.Range(rng.Cells(1, 1), rng.Cells(rowCount, 1))
            valueRange = sheet.Range(rng.Cells(1, 2), rng.Cells(rowCount, 2))
            If MortalityModule.IsIntegerColumnInRange(ageRange, -1, 999) And MortalityModule.AreNumbersInRange(valueRange, 0, 1) Then kind = 1
        End If
        'Case 2: qx, dual ht.
        If colCount = 2 And 1 <= rowCount And rowCount <= 201 Then
            Dim ageRange As Range = sheet.Range(rng.Cells(1, 1), rng.Cells(rowCount, 1))
            valueRange = sheet.Range(rng.Cells(1, 2), rng.Cells(rowCount, 2))
            If MortalityModule.IsIntegerColumnInRange(ageRange, 0, 200) And MortalityModule.AreNumbersInRange(valueRange, -1, 1) Then kind = 2
            'Case 3: interest rates
        ElseIf rowCount = 6 And colCount = 1 Or rowCount = 1 And colCount = 6 Then
            ' Index 0 is never used, so values(1) to values(6) line up with the six cells in
            ' order.
            ReDim values(6)
            If rowCount = 6 And colCount = 1 Then
                values(1) = rng.Cells(1, 1).Value
                values(2) = rng.Cells(2, 1).Value
                values(3) = rng.Cells(3, 1).Value
                values(4) = rng.Cells(4, 1).Value
                values(5) = rng.Cells(5, 1).Value
                values(6) = rng.Cells(6, 1).Value
            Else
                values(1) = rng.Cells(1, 1).Value
                values(2) = rng.Cells(1, 2).Value
                values(3) = rng.Cells(1, 3).Value
                values(4) = rng.Cells(1, 4).Value
                values(5) = rng.Cells(1, 5).Value
                values(6) = rng.Cells(1, 6).Value
            End If
            If MortalityModule.IsWholeNumber(values(1)) And MortalityModule.IsWholeNumber(values(4)) And MortalityModule.IsWholeNumber(values(5)) And MortalityModule.IsWholeNumber(values(6)) Then
                ' The first value must be 0, 1 or 2, the second and third must not be blank, the
                ' fourth and fifth must lie between 1900 and 2300, and the sixth must be at least
                ' 3. These comparisons run only after IsWholeNumber has passed for values 1, 4, 5
                ' and 6.
                If (values(1) = 0 Or values(1) = 1 Or values(1) = 2) And (Len(Trim(CStr(values(2)))) > 0) And (Len(Trim(CStr(values(3)))) > 0) And _
                   1900 <= values(4) And values(4) <= 2300 And 1900 <= values(5) And values(5) <= 2300 And 3 <= values(6) Then
                    kind = 3
                End If
            End If
            'Case 4: Annuities ending at a(t).
        ElseIf colCount > 2 And 2 < rowCount And rowCount <= 202 Then
            Dim ageRange As Range = sheet.Range(rng.Cells(2, 1), rng.Cells(rowCount, 1))
            headerRange = sheet.Range(rng.Cells(1, 2), rng.Cells(1, colCount))
            ' The ByRef rng is replaced by the body alone, without its header row and column. A
            ' caller of kind 4 therefore gets the body back, while rowCount and colCount still
            ' give the size of the full range.
            rng = sheet.Range(rng.Cells(2, 2), rng.Cells(rowCount, colCount))
            If MortalityModule.IsIntegerColumnInRange(ageRange, 0, 200) And MortalityModule.IsIntegerRowInRange(headerRange, 1900, 2300) And MortalityModule.AreNumbersInRange(rng, -1, 1) Then kind = 4
        End If
        ' The return comes before the label, so a successful path never reaches the handler.
        Return kind > 0
ErrorHandler:
        Return False

    End Function

    ''' <summary>
    ''' Builds the factor dialog from ExcelReport.FactorFormMode, fills its fields from
    ''' ExcelReport.Layout, and shows it modally. Any error shows a message only when ShowErrors is
    ''' set.
    ''' </summary>
    Public Sub ShowMortalityFactorForm()
        Dim hasSecondLife As Boolean
        Dim toAgeFromTerm As Boolean
        Dim hideAges As Boolean
        Dim i As Integer

        On Error GoTo ErrorHandler
        ' FactorFormMode (1..7) picks the dialog mode. A value of 3 sets both hasSecondLife and
        ' toAgeFromTerm, giving a second life and a to-age taken from Term.
        hasSecondLife = (ExcelReport.FactorFormMode = 3 Or ExcelReport.FactorFormMode = 5)
        toAgeFromTerm = (ExcelReport.FactorFormMode = 2 Or ExcelReport.FactorFormMode = 3)
        ' The modes with a second life (3 and 5) and the modes that hide ages (6 and 7) do not
        ' overlap. That is why the second-age controls can follow hasSecondLife alone without
        ' checking hideAges.
        hideAges = (ExcelReport.FactorFormMode = 6 Or ExcelReport.FactorFormMode = 7)

        With New DorsaVan.FrmFactor

            Select Case ExcelReport.FactorFormMode
                Case 1
                    .Text = StringTable.GetString(21206)
                Case 2
                    .Text = StringTable.GetString(21240)
                Case 3
                    .Text = StringTable.GetString(21302)
                Case 4
                    .Text = StringTable.GetString(21362)
                Case 5
                    .Text = StringTable.GetString(21432)
                Case 6
                    .Text = StringTable.GetString(21500)
                Case 7
                    .Text = StringTable.GetString(21566)
            End Select
            .LblPrmMort.Visible = True
            .LblSecMort.Visible = (hasSecondLife)
            .CmbPrmMort.Visible = True
            .CmbSecMort.Visible = (hasSecondLife)
            .FrameAges.Visible = Not (hideAges)
            .LblPrmAge.Visible = Not (hideAges)
            .LblSecAge.Visible = hasSecondLife
            ' Mode 1 hides the to-age and the rate controls. Modes 6 and 7 hide the to-age but
            ' keep the rate controls.
            .LblToAge.Visible = (ExcelReport.FactorFormMode <> 1) And Not (hideAges)
            .TbPrmAge.Visible = Not (hideAges)
            .TbSecAge.Visible = hasSecondLife
            .TbToAge.Visible = (ExcelReport.FactorFormMode <> 1) And Not (hideAges)
            .LblIntRate.Visible = (ExcelReport.FactorFormMode <> 1)
            .PercentLabel.Visible = (ExcelReport.FactorFormMode <> 1)
            .TbIntRate.Visible = (ExcelReport.FactorFormMode <> 1)
            If hasSecondLife Then
                .LblPrmMort.Text = StringTable.GetString(8190)
                .LblSecMort.Text = StringTable.GetString(8264)
                .LblPrmAge.Text = StringTable.GetString(8694)
                .LblSecAge.Text = StringTable.GetString(8642)
            Else
                .LblPrmMort.Text = StringTable.GetString(21636)
                .LblPrmAge.Text = StringTable.GetString(21670)
            End If
            If toAgeFromTerm Then
                .LblToAge.Text = StringTable.GetString(21704)
            Else
                .LblToAge.Text = StringTable.GetString(8564)
            End If
            .CmbPrmMort.Items.Clear()
            ' Records is read from index 1 up to RecordCount, so the combo order matches the
            ' 1-based table index.
            For i = 1 To GlobalState.RecordCount
                .CmbPrmMort.Items.Add(GlobalState.Records(i).Name)
            Next i
            ' FindTableIndex gives a 1-based table index and the combo is 0-based, hence the minus
            ' one. A returned index of 0 gives -1, which leaves the combo with nothing selected.
            .CmbPrmMort.SelectedIndex = CurveSheetReader.FindTableIndex(ExcelReport.Layout.TableName) - 1
            If hasSecondLife Then
                .CmbSecMort.Items.Clear()
                For i = 1 To GlobalState.RecordCount
                    .CmbSecMort.Items.Add(GlobalState.Records(i).Name)
                Next i
                .CmbSecMort.SelectedIndex = CurveSheetReader.FindTableIndex(ExcelReport.Layout.JointTableName) - 1
            End If
            ' The rate is shown as a percentage next to PercentLabel, so a Layout.Rate of 0.035 is
            ' shown as 3.5.
            .TbIntRate.Text = CStr(100 * ExcelReport.Layout.Rate)
            .TbPrmAge.Text = CStr(ExcelReport.Layout.Age)
            .TbSecAge.Text = CStr(ExcelReport.Layout.JointAge)
            ' The to-age box is filled from Term in modes 2 and 3 and from StartYear in every
            ' other mode, matching the label set above.
            If toAgeFromTerm Then
                .TbToAge.Text = CStr(ExcelReport.Layout.Term)

            Else
                .TbToAge.Text = CStr(ExcelReport.Layout.StartYear)
            End If
            ' ShowDialog blocks until the form closes, and only then is the form disposed.
            .ShowDialog()
            .Dispose()
        End With

        Exit Sub

ErrorHandler:
        If ExcelReport.ShowErrors Then
            MsgBox(StringTable.GetString(21756), vbCritical, StringTable.GetString(1182))
        End If
        Exit Sub

    End Sub


    ''' <summary>
    ''' Shows one entry's details in a message box. The text joins the entry's fields with
    ''' string-table separators, and the header lists add more fields than the records.
    ''' </summary>
    Public Sub ShowEntryDetails(ByVal listKind As Integer, ByVal index As Integer)
        Dim details As String
        details = ""
        On Error GoTo Cleanup
        ' listKind 2 reads PrimaryHeaders and 3 reads SecondaryHeaders, which adds MinYear and
        ' MaxYear. Any other value reads GlobalState.Records. The index is used as given, so an
        ' index outside the list goes to Cleanup.
        Select Case listKind
            Case 2
                With MortalityModule.PrimaryHeaders(index)
                    details = .Name & StringTable.GetString(20272) & .Description & StringTable.GetString(21788) & .MinAge & StringTable.GetString(21862) & .MaxAge & StringTable.GetString(21886) & .Source
                End With
            Case 3
                With MortalityModule.SecondaryHeaders(index)
                    details = .Name & StringTable.GetString(20272) & .Description & StringTable.GetString(21918) & .MinAge & StringTable.GetString(21862) & .MaxAge & StringTable.GetString(21998) & .MinYear & StringTable.GetString(22024) & .MaxYear & StringTable.GetString(21886) & .Source
                End With
            Case Else
                With GlobalState.Records(index)
                    details = .Name & StringTable.GetString(20272) & .Description & StringTable.GetString(22050) & .MinAge & StringTable.GetString(21862) & .MaxAge & StringTable.GetString(21886) & .Source
                End With

        End Select
        MsgBox(details)
        Exit Sub

Cleanup:
        If ExcelReport.ShowErrors Then
            MsgBox(StringTable.GetString(22132), vbCritical, StringTable.GetString(1182))
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' The caller keeps br_ and the two rate arrays between calls. They are recomputed only when br
    ''' differs from br_, so a caller that changes any other input must also change br_ to force a
    ''' refresh.
    ''' </summary>
    Public Sub ComputeFirstActuarialValue(ByVal br As Integer, ByRef br_ As Integer, _
                               ByVal tlMort_ As MortalityModule.DecrementInput, ByVal t1_ As Integer, ByVal tu_ As Integer, ByRef ratetJ_() As Double, _
                               ByVal tlAmort_ As MortalityModule.DecrementInput, ByVal iAmort_ As Integer, ByVal n_amort_ As Integer, _
                               ByRef rateutAmort_() As Double, ByVal nAnn_ As Integer, ByVal tvls_() As GlobalState.Point2D, _
                               ByVal vlsLen_ As Long, ByVal iDx_ As Integer, ByVal m_ As Integer, ByVal iTermpx_ As Integer, _
                               ByVal iSxFac_ As Integer, ByVal iAx_ As Integer, ByVal iIec_ As Integer, ByRef Iecpx As Double)

        On Error GoTo ErrorHandler
        ' br_ is updated only after both arrays are filled. If either call fails, br_ keeps its
        ' old value and the next call tries again.
        If br_ <> br Then
            MortalityModule.ComputeSurvivalProbabilities(br, tlMort_, t1_, tu_, ratetJ_)
            MortalityModule.ComputeSurvivalProbabilities(br, tlAmort_, iAmort_, n_amort_, rateutAmort_)
            br_ = br
        End If
        Iecpx = EvaluationModule.EvaluateScaled(rateutAmort_, n_amort_, ratetJ_, tu_, nAnn_, tvls_, vlsLen_, iDx_, m_, br, _
                                        iTermpx_, iSxFac_, iAx_, iIec_)

        Exit Sub
ErrorHandler:
        ' Every wrapper in this family reports an error the same way: it writes the number
        ' converted from string-table entry 17996 instead of a result.
        Iecpx = CDbl(StringTable.GetString(17996))

    End Sub

    ''' <summary>
    ''' Works like ComputeFirstActuarialValue, but for two lives. Each life has its own cache key
    ''' (br_ and bj_) and its own pair of arrays, and both pairs go to EvaluateWeighted.
    ''' </summary>
    Public Sub ComputeJointActuarialValue(ByVal br As Integer, ByVal bj As Integer, ByRef br_ As Integer, ByRef bj_ As Integer, _
                               ByVal tlMort0_ As MortalityModule.DecrementInput, ByVal t10_ As Integer, ByVal tu0_ As Integer, _
                               ByRef ratet0_() As Double, ByVal tlAmort0_ As MortalityModule.DecrementInput, ByVal iAmort0_ As Integer, _
                               ByVal n_amort0_ As Integer, ByRef rateutAmort0_() As Double, ByVal tlMortj_ As MortalityModule.DecrementInput, _
                               ByVal t1j_ As Integer, ByVal tuj_ As Integer, _
                               ByRef ratetj_() As Double, ByVal tlAmortj_ As MortalityModule.DecrementInput, ByVal iAmortj_ As Integer, ByVal n_amortj_ As Integer, _
                               ByRef rateutAmortj_() As Double, ByVal nAnn_ As Integer, ByVal tvls_() As GlobalState.Point2D, ByVal vlsLen_ As Long, ByVal iDx_ As Integer, _
                               ByVal m_ As Integer, ByVal iTermpx_ As Integer, _
                               ByVal r_ As Double, ByVal a2Fac_ As Integer, ByVal iSxnFac_ As Integer, ByVal iAxn_ As Integer, _
                               ByVal iIec_ As Integer, ByVal bL2F_ As Integer, ByRef Iecpx As Double)

        On Error GoTo ErrorHandler
        If br_ <> br Then
            MortalityModule.ComputeSurvivalProbabilities(br, tlMort0_, t10_, tu0_, ratet0_)
            MortalityModule.ComputeSurvivalProbabilities(br, tlAmort0_, iAmort0_, n_amort0_, rateutAmort0_)
            br_ = br
        End If
        ' The second life's arrays are refreshed apart from the first, so changing only bj leaves
        ' the first life's arrays alone.
        If bj_ <> bj Then
            MortalityModule.ComputeSurvivalProbabilities(bj, tlMortj_, t1j_, tuj_, ratetj_)
            MortalityModule.ComputeSurvivalProbabilities(bj, tlAmortj_, iAmortj_, n_amortj_, rateutAmortj_)
            bj_ = bj
        End If
        Iecpx = EvaluationModule.EvaluateWeighted(rateutAmort0_, n_amort0_, rateutAmortj_, n_amortj_, ratet0_, _
                                         tu0_, ratetj_, tuj_, nAnn_, tvls_, vlsLen_, iDx_, m_, iTermpx_, r_, a2Fac_, _
                                         br, bj, iSxnFac_, iAxn_, iIec_, bL2F_)


        Exit Sub
ErrorHandler:
        Iecpx = CDbl(StringTable.GetString(17996))

    End Sub

    ''' <summary>
    ''' A single-array version of the cache pattern. Only the array for tlMort_ is kept, and it is
    ''' passed to EvaluateRatio.
    ''' </summary>
    Public Sub ComputeSimpleActuarialValue(ByVal br As Integer, ByRef br_ As Integer, _
                               ByVal tlMort_ As MortalityModule.DecrementInput, ByVal t1_ As Integer, ByVal tu_ As Integer, ByRef t_() As Double, ByVal nAnn_ As Integer, _
                               ByVal tvls_() As GlobalState.Point2D, ByVal vlsLen_ As Long, ByVal iDx_ As Integer, ByVal m_ As Integer, _
                               ByVal iSxFac_ As Integer, ByVal iAx_ As Integer, ByVal bL2F_ As Integer, ByRef Bxpx As Double)

        On Error GoTo ErrorHandler
        If br_ <> br Then
            MortalityModule.ComputeSurvivalProbabilities(br, tlMort_, t1_, tu_, t_)
            br_ = br
        End If
        Bxpx = EvaluationModule.EvaluateRatio(t_, tu_, nAnn_, tvls_, vlsLen_, iDx_, m_, _
                                        iSxFac_, iAx_, br, bL2F_)

        Exit Sub
ErrorHandler:
        Bxpx = CDbl(StringTable.GetString(17996))

    End Sub

    ''' <summary>
    ''' A two-life version that keeps one array for each life, without the extra arrays the joint
    ''' wrapper uses, and passes both to EvaluateSwitchedRatio.
    ''' </summary>
    Public Sub ComputeBlendedActuarialValue(ByVal br As Integer, ByVal bj As Integer, ByRef br_ As Integer, ByRef bj_ As Integer, _
                               ByVal tlMort0_ As MortalityModule.DecrementInput, ByVal t10_ As Integer, ByVal tu0_ As Integer, _
                               ByRef ratet0_() As Double, ByVal tlMortj_ As MortalityModule.DecrementInput, ByVal t1j_ As Integer, _
                               ByVal tuj_ As Integer, ByRef ratetj_() As Double, ByVal nAnn_ As Integer, _
                               ByVal tvls_() As GlobalState.Point2D, ByVal vlsLen_ As Long, ByVal iDx_ As Integer, _
                               ByVal m_ As Integer, ByVal iTermpx_ As Integer, _
                               ByVal r_ As Double, ByVal a2Fac_ As Integer, ByVal iSxnFac_ As Integer, _
                               ByVal iBxn_ As Integer, ByRef Bxn As Double)

        On Error GoTo ErrorHandler
        If br_ <> br Then
            MortalityModule.ComputeSurvivalProbabilities(br, tlMort0_, t10_, tu0_, ratet0_)
            br_ = br
        End If
        If bj_ <> bj Then
            MortalityModule.ComputeSurvivalProbabilities(bj, tlMortj_, t1j_, tuj_, ratetj_)
            bj_ = bj
        End If
        Bxn = EvaluationModule.EvaluateSwitchedRatio(ratet0_, tu0_, ratetj_, tuj_, nAnn_, tvls_, vlsLen_, iDx_, _
                                           m_, iTermpx_, r_, a2Fac_, iSxnFac_, br, bj, iBxn_)

        Exit Sub
ErrorHandler:
        Bxn = CDbl(StringTable.GetString(17996))

    End Sub

    ''' <summary>
    ''' Like ComputeSimpleActuarialValue, with a bLock_ flag that also goes to
    ''' EvaluateConditionalRatio.
    ''' </summary>
    Public Sub ComputeConditionalActuarialValue(ByVal br As Integer, ByRef br_ As Integer, _
                              ByVal tlMort_ As MortalityModule.DecrementInput, ByVal t1_ As Integer, ByVal tu_ As Integer, ByRef t_() As Double, ByVal nAnn_ As Integer, _
                              ByVal tvls_() As GlobalState.Point2D, ByVal vlsLen_ As Long, ByVal iDx_ As Integer, ByVal m_ As Integer, _
                              ByVal mSub2_ As Integer, ByVal iSxFac_ As Integer, ByVal iAx_ As Integer, ByVal bL2F_ As Integer, ByVal r_ As Double, _
                              ByVal i_ As Double, ByVal ia_ As Integer, ByVal bLock_ As Boolean, ByRef Imwrpx_t As Double)

        On Error GoTo ErrorHandler
        ' While bLock_ is True the array is never recomputed and br_ is not updated, even when br
        ' has changed, so the array filled by an earlier call is used.
        If (bLock_ = False) And (br_ <> br) Then
            MortalityModule.ComputeSurvivalProbabilities(br, tlMort_, t1_, tu_, t_)
            br_ = br
        End If
        Imwrpx_t = EvaluationModule.EvaluateConditionalRatio(t_, tu_, nAnn_, tvls_, vlsLen_, iDx_, m_, _
                                          mSub2_, iSxFac_, iAx_, bL2F_, br, r_, i_, _
                                           ia_, bLock_)

        Exit Sub
ErrorHandler:
        Imwrpx_t = CDbl(StringTable.GetString(17996))

    End Sub

    ''' <summary>
    ''' Uses the same two arrays as ComputeFirstActuarialValue but evaluates them with
    ''' EvaluateDirectionalRatio.
    ''' </summary>
    Public Sub ComputeDeferredActuarialValue(ByVal br As Integer, ByRef br_ As Integer, _
                               ByVal tlMort_ As MortalityModule.DecrementInput, ByVal t1_ As Integer, ByVal tu_ As Integer, ByRef ratetJ_() As Double, ByVal tlAmort_ As MortalityModule.DecrementInput, _
                               ByVal iAmort_ As Integer, ByVal n_amort_ As Integer, ByRef rateutAmort_() As Double, ByVal nAnn_ As Integer, _
                               ByVal tvls_() As GlobalState.Point2D, ByVal vlsLen_ As Long, ByVal iDx_ As Integer, ByVal m_ As Integer, ByVal iSxFac_ As Integer, _
                               ByVal iAx_ As Integer, ByRef Exn As Double)

        On Error GoTo ErrorHandler
        If br_ <> br Then
            MortalityModule.ComputeSurvivalProbabilities(br, tlMort_, t1_, tu_, ratetJ_)
            MortalityModule.ComputeSurvivalProbabilities(br, tlAmort_, iAmort_, n_amort_, rateutAmort_)
            br_ = br
        End If
        Exn = EvaluationModule.EvaluateDirectionalRatio(rateutAmort_, n_amort_, ratetJ_, tu_, nAnn_, tvls_, vlsLen_, _
                                            iDx_, m_, br, iSxFac_, iAx_)

        Exit Sub
ErrorHandler:
        Exn = CDbl(StringTable.GetString(17996))

    End Sub

    ''' <summary>
    ''' Refreshes a single cached array and then values it through OptionPricer.ComputeAnnuityValue
    ''' instead of the evaluation module.
    ''' </summary>
    Public Sub ComputeRoundedActuarialValue(ByVal br As Integer, ByRef br_ As Integer, ByVal tlMort_ As MortalityModule.DecrementInput, ByVal t1_ As Integer, _
                                           ByVal tu_ As Integer, ByRef t_() As Double, _
                                            ByVal vlsLen_ As Long, ByVal tvls_() As GlobalState.Point2D, ByRef TermS_t As Double)

        On Error GoTo ErrorHandler
        If br_ <> br Then
            MortalityModule.ComputeSurvivalProbabilities(br, tlMort_, t1_, tu_, t_)
            br_ = br
        End If
        ' The same array and upper bound fill all four array slots of the pricer, and br fills its
        ' three matching slots. The 0.5 added means that if the result is later cut to a whole
        ' number, it rounds to the nearest: 12.6 becomes 13.1 and then 13.
        TermS_t = OptionPricer.ComputeAnnuityValue(t_, tu_, t_, tu_, t_, tu_, t_, tu_, StringTable.GetString(17990), StringTable.GetString(17990), vlsLen_, tvls_, 0, _
           0.0, 1, StringTable.GetString(18098), br, br, br, 999, 0) + 0.5
        Exit Sub
ErrorHandler:
        TermS_t = CDbl(StringTable.GetString(17996))

    End Sub

    ''' <summary>
    ''' Gives a cell a solid fill in a theme color. Style 2 uses theme color 3 and any other value
    ''' uses theme color 5.
    ''' </summary>
    Public Sub ApplyHighlightFill(ByVal Cell As Range, ByVal fillStyle As Integer)
        On Error GoTo ErrorHandler
        Select Case fillStyle
            Case 2
                With Cell.Interior
                    .Pattern = XlPattern.xlPatternSolid
                    .PatternColorIndex = XlColorIndex.xlColorIndexAutomatic
                    .ThemeColor = 3
                    ' A negative TintAndShade darkens the theme color slightly, by about 10
                    ' percent.
                    .TintAndShade = -0.0999786370433668
                    .PatternTintAndShade = 0
                End With
            Case Else
                With Cell.Interior
                    .Pattern = XlPattern.xlPatternSolid
                    .PatternColorIndex = XlColorIndex.xlColorIndexAutomatic
                    .ThemeColor = 5
                    ' A positive TintAndShade lightens the theme color by about 80 percent, giving
                    ' a pale fill.
                    .TintAndShade = 0.799981688894314
                    .PatternTintAndShade = 0
                End With
        End Select
        Exit Sub
ErrorHandler:
        If ExcelReport.ShowErrors Then
            MsgBox(StringTable.GetString(22258), vbCritical, StringTable.GetString(1182))
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns the number of running processes with the same name as this one, itself included, or
    ''' -1 if the lookup fails.
    ''' </summary>
    Public Function CountRunningInstances() As Integer
        '  Checks the number of app in memory (should be 1)
        On Error GoTo ErrorHandler
        CountRunningInstances = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length
        Exit Function
ErrorHandler:
        CountRunningInstances = -1
    End Function

    ''' <summary>
    ''' Counts running instances only when HasErrors and IsDraft are set, and warns when the count
    ''' exceeds ExcelReport.Total.
    ''' </summary>
    Public Sub CheckInstanceLimit()
        'checks if multiple instances of XLA are open
        If ExcelReport.HasErrors Then
            ' The count is stored in ExcelReport.FontSize and read back for the comparison. A
            ' failed count of -1 never exceeds a Total of zero or more.
            ExcelReport.FontSize = CountRunningInstances()
            If ExcelReport.IsDraft Then
                If ExcelReport.FontSize > ExcelReport.Total Then
                    MsgBox(StringTable.GetString(22290) & ExcelReport.Total & StringTable.GetString(22400), vbCritical, StringTable.GetString(1182))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills ExcelReport.CellValues with label and value pairs: 33 fixed rows followed by
    ''' ExcelReport.Quantity rows copied from ExcelReport.Grid. ExportWorkbookReport writes them out
    ''' when chInd is 7.
    ''' </summary>
    Public Sub BuildSummarySheetData()
        'makes array of special calculator functions
        Dim i As Integer
        ' ErrorCount is the row count. With a Quantity of 2 it is 35, and the Grid rows land at
        ' rows 33 and 34.
        ExcelReport.ErrorCount = 33 + ExcelReport.Quantity
        ' ReDim without Preserve throws away any earlier contents, so every call rebuilds the
        ' whole table. The bounds are 0 to ErrorCount - 1 for rows and 0 to 1 for the two columns.
        ReDim ExcelReport.CellValues(ExcelReport.ErrorCount - 1, 1)
        ExcelReport.CellValues(0, 0) = StringTable.GetString(22470)
        ExcelReport.CellValues(1, 0) = StringTable.GetString(22494)
        ExcelReport.CellValues(2, 0) = StringTable.GetString(22544)
        ExcelReport.CellValues(3, 0) = StringTable.GetString(22580)
        ExcelReport.CellValues(4, 0) = StringTable.GetString(22630)
        ExcelReport.CellValues(5, 0) = StringTable.GetString(22686)
        ExcelReport.CellValues(6, 0) = StringTable.GetString(22722)
        ExcelReport.CellValues(7, 0) = StringTable.GetString(22750)
        ExcelReport.CellValues(8, 0) = StringTable.GetString(22796)
        ExcelReport.CellValues(9, 0) = StringTable.GetString(22838)
        ExcelReport.CellValues(10, 0) = StringTable.GetString(22900)
        ExcelReport.CellValues(11, 0) = StringTable.GetString(22942)
        ExcelReport.CellValues(12, 0) = StringTable.GetString(22994)
        ExcelReport.CellValues(13, 0) = StringTable.GetString(23026)
        ExcelReport.CellValues(14, 0) = StringTable.GetString(23072)
        ExcelReport.CellValues(15, 0) = StringTable.GetString(23096)
        ExcelReport.CellValues(16, 0) = StringTable.GetString(23120)
        ExcelReport.CellValues(17, 0) = StringTable.GetString(23140)
        ExcelReport.CellValues(18, 0) = StringTable.GetString(23160)
        ExcelReport.CellValues(19, 0) = StringTable.GetString(23186)
        ExcelReport.CellValues(20, 0) = StringTable.GetString(23216)
        ExcelReport.CellValues(21, 0) = StringTable.GetString(23242)
        ExcelReport.CellValues(22, 0) = StringTable.GetString(23272)
        ExcelReport.CellValues(23, 0) = StringTable.GetString(23298)
        ExcelReport.CellValues(24, 0) = StringTable.GetString(23328)
        ExcelReport.CellValues(25, 0) = StringTable.GetString(23350)
        ExcelReport.CellValues(26, 0) = StringTable.GetString(23376)
        ExcelReport.CellValues(27, 0) = StringTable.GetString(23406)
        ExcelReport.CellValues(28, 0) = StringTable.GetString(23434)
        ExcelReport.CellValues(29, 0) = StringTable.GetString(23460)
        ExcelReport.CellValues(30, 0) = StringTable.GetString(23488)
        ExcelReport.CellValues(31, 0) = StringTable.GetString(23516)
        ExcelReport.CellValues(32, 0) = StringTable.GetString(23556)
        ExcelReport.CellValues(0, 1) = ExcelReport.IsPrinted
        ExcelReport.CellValues(1, 1) = ExcelReport.IsSaved
        ExcelReport.CellValues(2, 1) = ExcelReport.Revision
        ExcelReport.CellValues(3, 1) = ExcelReport.LastColumn
        ExcelReport.CellValues(4, 1) = ExcelReport.IsProtected
        ' Rows 5, 24, 25, 26 and 27 hold dates formatted with string-table entry 23578.
        ' ExportWorkbookReport formats sheet rows 6 and 25 to 28 to match, so moving these rows
        ' means changing that test as well.
        ExcelReport.CellValues(5, 1) = Format(ExcelReport.CreatedAt, StringTable.GetString(23578))
        ExcelReport.CellValues(6, 1) = ExcelReport.Author
        ExcelReport.CellValues(7, 1) = ExcelReport.IsHidden
        ExcelReport.CellValues(8, 1) = ExcelReport.Department
        ExcelReport.CellValues(9, 1) = ExcelReport.IsLocked
        ExcelReport.CellValues(10, 1) = ExcelReport.Margin
        ExcelReport.CellValues(11, 1) = ExcelReport.ShowGridlines
        ExcelReport.CellValues(12, 1) = ExcelReport.ZoomLevel
        ExcelReport.CellValues(13, 1) = ExcelReport.Priority
        ExcelReport.CellValues(14, 1) = ExcelReport.Region
        ExcelReport.CellValues(15, 1) = ExcelReport.Category
        ExcelReport.CellValues(16, 1) = ExcelReport.Description
        ExcelReport.CellValues(17, 1) = ExcelReport.Footer
        ExcelReport.CellValues(18, 1) = ExcelReport.Header
        ExcelReport.CellValues(19, 1) = ExcelReport.Total
        ExcelReport.CellValues(20, 1) = ExcelReport.IsDraft
        ExcelReport.CellValues(21, 1) = ExcelReport.ShowErrors
        ExcelReport.CellValues(22, 1) = ExcelReport.RetryCount
        ExcelReport.CellValues(23, 1) = ExcelReport.BatchSize
        ExcelReport.CellValues(24, 1) = Format(ExcelReport.StartDate, StringTable.GetString(23578))
        ExcelReport.CellValues(25, 1) = Format(ExcelReport.EndDate, StringTable.GetString(23578))
        ExcelReport.CellValues(26, 1) = Format(ExcelReport.LastModified, StringTable.GetString(23578))
        ExcelReport.CellValues(27, 1) = Format(ExcelReport.ExpiryDate, StringTable.GetString(23578))
        ExcelReport.CellValues(28, 1) = ExcelReport.IsEnabled
        ExcelReport.CellValues(29, 1) = ExcelReport.IsVisible
        ExcelReport.CellValues(30, 1) = ExcelReport.HasErrors
        ExcelReport.CellValues(31, 1) = ExcelReport.FileSize
        ExcelReport.CellValues(32, 1) = ExcelReport.IsComplete
        ' Grid is 0-based, so Grid row i - 1 goes to table row 33 + i - 1. With a Quantity of 0
        ' the loop is skipped and only the fixed rows remain.
        For i = 1 To ExcelReport.Quantity
            ExcelReport.CellValues(33 + i - 1, 0) = ExcelReport.Grid(i - 1, 0)
            ExcelReport.CellValues(33 + i - 1, 1) = ExcelReport.Grid(i - 1, 1)
        Next i
    End Sub
    Public Sub ShowWelcomeMessage()
        MsgBox(StringTable.GetString(23606), vbInformation, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Writes a report to the first sheet of a new workbook. When chInd is 6 it writes the Entries
    ''' table, and when chInd is 7 it writes the CellValues table. For both it puts a bold title in
    ''' A1 and a timestamp footer four rows below the last table row.
    ''' </summary>
    Public Sub ExportWorkbookReport(ByVal chInd As Integer)
        Dim wb As Workbook
        Dim ws As Worksheet
        Dim c As Long
        Dim rr As Integer
        Dim rFirst As Long

        Dim R As Range
        ' The new workbook is made the active one, so it stays in front for the user.
        wb = ExcelReport.ExcelApp.Workbooks.Add()
        wb.Activate()
        ws = wb.Worksheets(1)
        With ws
            Select Case chInd
                Case 6          'OPTIONAL: ChartMV(comparison of 2+ MVs)
                    rFirst = 3
                    .Cells(rFirst, 1) = StringTable.GetString(23874)
                    .Cells(rFirst, 2) = StringTable.GetString(23880)
                    .Cells(rFirst, 3) = StringTable.GetString(23892)
                    .Cells(rFirst, 4) = StringTable.GetString(23910)
                    .Cells(rFirst, 5) = StringTable.GetString(23930)
                    .Cells(rFirst, 6) = StringTable.GetString(23954)
                    .Cells(rFirst, 7) = StringTable.GetString(23978)
                    .Cells(rFirst, 8) = StringTable.GetString(24002)
                    .Range(.Cells(rFirst, 1), .Cells(rFirst, 8)).HorizontalAlignment = XlHAlign.xlHAlignCenter
                    ' Entries is read from index 1 to ExcelReport.StartRow, and each entry goes on
                    ' the row below the header in row 3.
                    For rr = 1 To ExcelReport.StartRow
                        .Cells(rFirst + rr, 1) = rr
                        .Cells(rFirst + rr, 2) = ExcelReport.Entries(rr).Label
                        .Cells(rFirst + rr, 3) = ExcelReport.Entries(rr).Kind
                        .Cells(rFirst + rr, 4) = ExcelReport.Entries(rr).Amount
                        .Cells(rFirst + rr, 5) = ExcelReport.Entries(rr).Basis
                        .Cells(rFirst + rr, 6) = ExcelReport.Entries(rr).Source
                        .Cells(rFirst + rr, 7) = ExcelReport.Entries(rr).Status
                        .Cells(rFirst + rr, 8) = ExcelReport.Entries(rr).Remark
                        .Cells(rFirst + rr, 4).NumberFormat = StringTable.GetString(24034)
                    Next rr
                    ' Column 1 holds only row numbers. Columns 2 to 8 are autofitted, then rounded
                    ' down and widened by 2, so a fitted width of 13.57 becomes 15.
                    .Columns(1).ColumnWidth = 4
                    c = 2
                    While c <= 8
                        R = .Columns(c)
                        With R
                            .EntireColumn.AutoFit()
                            .ColumnWidth = Int(.ColumnWidth) + 2
                        End With
                        c = c + 1
                    End While
                    ' rFirst moves to the last data row. With a StartRow of 10 that is row 13,
                    ' which puts the footer in row 17.
                    rFirst = 3 + ExcelReport.StartRow
                    .Cells(1, 1).Value = StringTable.GetString(24062)
                Case 7          'OPTIONAL: FunctionList
                    rFirst = 3
                    .Cells(rFirst, 1) = StringTable.GetString(23874)
                    .Cells(rFirst, 2) = StringTable.GetString(24106)
                    .Cells(rFirst, 3) = StringTable.GetString(18046)
                    .Range(.Cells(rFirst, 1), .Cells(rFirst, 3)).HorizontalAlignment = XlHAlign.xlHAlignCenter
                    ' Sheet row rFirst + rr shows CellValues row rr - 1, so sheet numbering starts
                    ' at 1 while the array starts at 0.
                    For rr = 1 To ExcelReport.ErrorCount
                        .Cells(rFirst + rr, 1) = rr
                        .Cells(rFirst + rr, 2) = ExcelReport.CellValues(rr - 1, 0)
                        .Cells(rFirst + rr, 3) = ExcelReport.CellValues(rr - 1, 1)
                        ' These sheet rows match the date rows 5 and 24 to 27 filled by
                        ' BuildSummarySheetData.
                        If rr = 6 Or 25 <= rr And rr <= 28 Then
                            .Cells(rFirst + rr, 3).NumberFormat = StringTable.GetString(23578)
                        End If
                    Next rr
                    .Range(.Cells(1 + rFirst, 3), .Cells(ExcelReport.ErrorCount + rFirst, 3)).HorizontalAlignment = XlHAlign.xlHAlignRight
                    .Columns(1).ColumnWidth = 4
                    c = 2
                    While c <= 3
                        R = .Columns(c)
                        With R
                            .EntireColumn.AutoFit()
                            .ColumnWidth = Int(.ColumnWidth) + 2
                        End With
                        c = c + 1
                    End While
                    rFirst = 3 + ExcelReport.ErrorCount
                    .Cells(1, 1).Value = StringTable.GetString(24116)
            End Select
            ' This runs for every chInd. Any value other than 6 or 7 writes no table, leaving
            ' rFirst at 0, so the sheet holds only the footer in row 4.
            .Cells(1, 1).Font.Bold = True

            rFirst = rFirst + 4
            .Cells(rFirst, 1).Value = StringTable.GetString(24168) & Format(Now, StringTable.GetString(24200))
            MsgBox(StringTable.GetString(24244), vbInformation, StringTable.GetString(1182))

        End With
    End Sub

    ''' <summary>
    ''' Runs two separate checks, so both messages can appear. One compares FileSize with BatchSize
    ''' when HasErrors is set, the other compares it with RetryCount when IsVisible is set, and each
    ''' shares a message prefix but has its own suffix.
    ''' </summary>
    Public Sub CheckExpiryWarnings()
        If ExcelReport.HasErrors Then
            If ExcelReport.FileSize <= ExcelReport.BatchSize Then
                MsgBox(StringTable.GetString(24340) & ExcelReport.FileSize & StringTable.GetString(24362), vbInformation, StringTable.GetString(1182))
            End If
        End If
        If ExcelReport.IsVisible Then
            If ExcelReport.FileSize <= ExcelReport.RetryCount Then
                MsgBox(StringTable.GetString(24340) & ExcelReport.FileSize & StringTable.GetString(24560), vbInformation, StringTable.GetString(1182))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets IsComplete according to whether Dir finds the file named by string-table entry 24754.
    ''' With vbNormal, Dir lists only files with no special attributes, such as hidden or system.
    ''' </summary>
    Public Sub CheckKeyFileExists()
        ' The reset stops a True left from an earlier call from surviving once the file is gone.
        ' IsEnabled, by contrast, is only ever set to True here and never cleared.
        ExcelReport.IsComplete = False
        If Len(Dir(StringTable.GetString(24754), vbNormal)) > 0 Then
            ExcelReport.IsComplete = True
            ExcelReport.IsEnabled = True
        End If
    End Sub

End Module
End Namespace
