' Dialog that gathers an interest-rate choice, an interest range name and up to four mortality
' option sets, checks them and writes the results into shared GlobalState and MortalityModule
' fields before closing. The OK handler maps the list choice to Config.IntervalIndex and validates
' the existing or new range name against the report workbook. It then rebuilds
' MortalityModule.SheetNameEntries from that name and from the new range names of the four
' ReportOptionsList slots, and rejects or confirms duplicate names. Last, it derives
' ExtraRowCount, ExtraColumnCount and the Interest fields and sets IsDirty to True, while Cancel
' sets IsDirty to False. Each option button edits one slot through
' ExcelReportWriter.ShowMortalityForm and keeps the result only when GlobalState.IsReady is set.
Imports App.Runtime
Imports ExcelMortality
Imports ExcelReporting
Imports ActuarialWorkbook
Imports TextTransforms

Namespace DorsaVan
Public Class FrmIntAndMort

    ''' <summary>
    ''' Sets IsDirty to False to mark that nothing was accepted; BtnOk_Click sets it to True on
    ''' success.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As System.Object, _
                        ByVal e As System.EventArgs) _
            Handles BtnCancel.Click
        GlobalState.IsDirty = False
        Me.Close()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, _
                        ByVal e As System.EventArgs) _
        Handles BtnOk.Click
        ' A run-time error jumps to err_. That path shows a message only when
        ' ExcelReport.ShowErrors is set, and it leaves the form open with IsDirty unchanged.
        On Error GoTo err_

        ' SelectedIndex is zero-based, so IntervalIndex is one-based; the third item gives 3. With
        ' no selection, -1 gives 0, and the next line resets that to 1.
        GlobalState.Config.IntervalIndex = LbIntRate.SelectedIndex + 1
        With GlobalState.Config
            If (.IntervalIndex < 1 Or .IntervalIndex > LbIntRate.Items.Count) Then .IntervalIndex = 1
        End With

        Dim i As Integer
        Dim i1 As Integer
        Dim QxExtraColumns As Integer
        Dim RateExtraColumns As Integer
        Dim hasT3 As Boolean
        Dim TableName1 As String
        Dim mortType1 As Integer

        ' The shift comes after the range check, so while paused IntervalIndex can reach
        ' Items.Count + 1.
        If GlobalState.IsPaused Then GlobalState.Config.IntervalIndex += 1

        With GlobalState.Config
            .ExistRange = ObExistingRange.Checked

            ' SelectedItem is read only when ParameterNameCount is above zero; otherwise
            ' ExistRangeName keeps its earlier value.
            If (MortalityModule.ParameterNameCount > 0) Then
                .ExistRangeName = CType(CmbIntRangeName.SelectedItem, String)
            End If
            .NewRangeName = Trim(TbIntRangeName.Text)

            ' Index 1 needs no range name, so it skips validation. Each failure below exits with
            ' the form still open, but the Config fields set above stay changed.
            If (.IntervalIndex <> 1) Then
                If .ExistRange Then
                    If Len(.ExistRangeName) <= 0 Then
                        MsgBox(RangeNameHasBadMes, vbCritical, TitleErrMes)
                        Exit Sub
                    End If
                Else
                    If Len(.NewRangeName) <= 0 Then
                        MsgBox(IncRangeNameMsg, vbCritical, TitleErrMes)
                        Exit Sub
                    End If
                    If ExcelReportWriter.NameExists(.NewRangeName) Then
                        MsgBox(RngName & .NewRangeName & BadSymbMessage, vbCritical, TitleErrMes)
                        Exit Sub
                    End If
                    If Not ExcelReportWriter.ProbeSheetName(ExcelReport.ReportWorkbook, ExcelReport.ReportSheet, .NewRangeName) Then
                        MsgBox(RngName & .NewRangeName & NameMustBeMess, vbCritical, TitleErrMes)
                        Exit Sub
                    End If
                End If
            End If

        End With

        'Проверка повторяющихся имен в таблице и добавление в нее новых имен

        MortalityModule.SheetNameEntryCount = 0

        ' The list is rebuilt from scratch on every click. Entries are one-based, because ReDim
        ' Preserve to the count leaves element 0 unused. Index records each entry's source: 1 for
        ' the interest range, and 2 or 3 for an option's Standard value.
        Erase MortalityModule.SheetNameEntries

        ' Only a new interest range adds an entry; an existing range name is not checked here.
        If GlobalState.Config.IntervalIndex <> 1 And Not GlobalState.Config.ExistRange Then
            MortalityModule.SheetNameEntryCount += 1
            ReDim Preserve MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount)
            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).Index = 1
            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).Name = GlobalState.Config.NewRangeName
            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).IsWritten = False
            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).IsMarked = False
        End If

        ' A loaded slot adds NewRangeName when its Standard is 2 without ExistingRange, or
        ' NewQxRangeName when its Standard is 3 without ExistingQxRange. Any other Standard value
        ' adds nothing.
        For i = 1 To 4
            With MortalityModule.ReportOptionsList(i)

                If .Loaded Then

                    If .Standard = 2 Then
                        If Not .ExistingRange Then
                            MortalityModule.SheetNameEntryCount += 1
                            ReDim Preserve MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount)
                            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).Index = 2
                            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).Name = .NewRangeName
                            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).IsWritten = False
                            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).IsMarked = False
                        End If

                    ElseIf .Standard = 3 Then
                        If Not .ExistingQxRange Then
                            MortalityModule.SheetNameEntryCount += 1
                            ReDim Preserve MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount)
                            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).Index = 3
                            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).Name = .NewQxRangeName
                            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).IsWritten = False
                            MortalityModule.SheetNameEntries(MortalityModule.SheetNameEntryCount).IsMarked = False
                        End If

                    End If

                End If

            End With
        Next i

        'Проверка повторяющихся имен таблицы

        If MortalityModule.SheetNameEntryCount > 1 Then

            ' First pass: two names that match case-insensitively but have different Index values
            ' are a hard error. For example, an interest range "Rates" and a Standard 2 table
            ' "RATES" stop here.
            For i = 1 To MortalityModule.SheetNameEntryCount - 1
                mortType1 = MortalityModule.SheetNameEntries(i).Index
                TableName1 = UCase(MortalityModule.SheetNameEntries(i).Name)
                For i1 = i + 1 To MortalityModule.SheetNameEntryCount

                    If MortalityModule.SheetNameEntries(i1).Index <> mortType1 And UCase(MortalityModule.SheetNameEntries(i1).Name) = TableName1 Then
                        MsgBox(TableNameMustBeUn1 & MortalityModule.SheetNameEntries(i1).Name & TableNameMustBeUn2, vbCritical, TitleErrMes)
                        Exit Sub
                    End If

                Next i1
            Next i

            ' Second pass: two index-3 entries with the same name only warn. The AndAlso means
            ' IsNameMarked is called only after the first three tests pass.
            For i = 1 To MortalityModule.SheetNameEntryCount - 1
                mortType1 = MortalityModule.SheetNameEntries(i).Index
                TableName1 = UCase(MortalityModule.SheetNameEntries(i).Name)

                For i1 = i + 1 To MortalityModule.SheetNameEntryCount

                    If mortType1 = 3 And MortalityModule.SheetNameEntries(i1).Index = mortType1 And UCase(MortalityModule.SheetNameEntries(i1).Name) = TableName1 _
                        AndAlso Not MortalityModule.IsNameMarked(MortalityModule.SheetNameEntries(i1).Name) Then
                        ' Cancel leaves the form open and IsDirty unchanged. OK marks the name, so
                        ' later matches of it skip the prompt.
                        If MsgBox(TableNameMustBeUn1 & MortalityModule.SheetNameEntries(i1).Name & TableNameMustBeUn3 & TableNameMustBeUn4, vbOKCancel, TitleErrMes) = vbCancel Then
                            Exit Sub
                        End If
                        MortalityModule.MarkNameAsMarked(MortalityModule.SheetNameEntries(i1).Name)
                    End If
                Next i1
            Next i
        End If

        ' ExtraRowCount is 8 when any loaded type-3 option has ExistingQxRange False. A new range
        ' then adds 4, 5 or 3, plus 2, for index 2, 3 or 4. For example, with such a table and a
        ' new range at index 3, the total is 8 + 5 + 2 = 15.
        GlobalState.ExtraRowCount = 0

        QxExtraColumns = 0

        hasT3 = False

        ' QxExtraColumns counts loaded Standard 3 slots that need a new qx range; hasT3 records
        ' whether there is at least one.
        For i = 1 To 4
            If MortalityModule.ReportOptionsList(i).Loaded And _
               MortalityModule.ReportOptionsList(i).Standard = 3 _
                  And Not MortalityModule.ReportOptionsList(i).ExistingQxRange Then

                hasT3 = True
                QxExtraColumns += 1

            End If
        Next i

        If hasT3 Then GlobalState.ExtraRowCount = 8

        ' QxExtraColumns becomes -1 when no such table is loaded.
        QxExtraColumns -= 1

        ' These are the values for index 1: InterestArgument holds the number 0.045. For other
        ' indexes it is replaced by a range name string.
        RateExtraColumns = 0
        GlobalState.InterestKind = 0
        GlobalState.InterestArgument = 0.045
        GlobalState.InterestFormat = "!C2"

        If GlobalState.Config.IntervalIndex <> 1 Then
            GlobalState.InterestKind = 1

            ' InterestKind is 1 for index 2 or 3 and 2 for index 4.
            If GlobalState.Config.IntervalIndex = 4 Then GlobalState.InterestKind = 2

            GlobalState.InterestFormat = "!C6"
            If GlobalState.Config.ExistRange Then
                GlobalState.InterestArgument = GlobalState.Config.ExistRangeName
            Else
                ' Only a new rate range adds a column and the extra rows below; an existing range
                ' adds neither.
                RateExtraColumns = 1
                GlobalState.InterestArgument = GlobalState.Config.NewRangeName

                Select Case GlobalState.Config.IntervalIndex
                    Case 2
                        GlobalState.ExtraRowCount = GlobalState.ExtraRowCount + 4 + 2
                    Case 3
                        GlobalState.ExtraRowCount = GlobalState.ExtraRowCount + 5 + 2
                    Case 4
                        GlobalState.ExtraRowCount = GlobalState.ExtraRowCount + 3 + 2
                End Select
            End If
        End If

        ' Both counts feed TextUtilities.Max. QxExtraColumns is one less than the number of new
        ' type-3 tables, so two such tables give 1. RateExtraColumns is 1 only for a new rate
        ' range.
        GlobalState.ExtraColumnCount = CLng(TextUtilities.Max(QxExtraColumns, RateExtraColumns))

        ' Reached only after every check passes; the error path and early exits never set IsDirty
        ' to True.
        GlobalState.IsDirty = True
        Me.Close()
        Exit Sub
err_:
        If ExcelReport.ShowErrors Then MsgBox(ErrNameMes, vbCritical, TitleErrMes)
    End Sub

    Private Sub BtnPrmDef_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
            Handles BtnPrmDef.Click
        On Error GoTo Err
        ' ShowMortalityForm receives slot 1. The slot is replaced by GlobalState.Options, and the
        ' caption refreshed, only when IsReady is set afterwards.
        ExcelReportWriter.ShowMortalityForm(MortalityModule.ReportOptionsList(1))
        If GlobalState.IsReady Then
            MortalityModule.ReportOptionsList(1) = GlobalState.Options
            BtnPrmDef.Text = ExcelReportWriter.GetRateButtonText(GlobalState.Options)
        End If
        Exit Sub
Err:
        If ExcelReport.ShowErrors Then MsgBox(BtnPrmDefClickErrMes, vbCritical, TitleErrMes)
    End Sub

    Private Sub BtnPrmImm_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
            Handles BtnPrmImm.Click
        On Error GoTo Err
        ' Same pattern as BtnPrmDef_Click, for slot 2.
        ExcelReportWriter.ShowMortalityForm(MortalityModule.ReportOptionsList(2))
        If GlobalState.IsReady Then
            MortalityModule.ReportOptionsList(2) = GlobalState.Options
            BtnPrmImm.Text = ExcelReportWriter.GetRateButtonText(GlobalState.Options)
        End If
        Exit Sub
Err:
        If ExcelReport.ShowErrors Then MsgBox(BtnPrmImmClickErrMes, vbCritical, TitleErrMes)
    End Sub

    Private Sub BtnSecDef_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
            Handles BtnSecDef.Click
        On Error GoTo Err
        ' Same pattern, for slot 3.
        ExcelReportWriter.ShowMortalityForm(MortalityModule.ReportOptionsList(3))
        If GlobalState.IsReady Then
            MortalityModule.ReportOptionsList(3) = GlobalState.Options
            BtnSecDef.Text = ExcelReportWriter.GetRateButtonText(GlobalState.Options)
        End If
        Exit Sub
Err:
        If ExcelReport.ShowErrors Then MsgBox(BtnSecDefClickErrMes, vbCritical, TitleErrMes)
    End Sub

    Private Sub BtnSecImm_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles BtnSecImm.Click
        On Error GoTo Err
        ' Same pattern, for slot 4.
        ExcelReportWriter.ShowMortalityForm(MortalityModule.ReportOptionsList(4))
        If GlobalState.IsReady Then
            MortalityModule.ReportOptionsList(4) = GlobalState.Options
            BtnSecImm.Text = ExcelReportWriter.GetRateButtonText(GlobalState.Options)
        End If
        Exit Sub
Err:
        If ExcelReport.ShowErrors Then MsgBox(BtnSecImmClickErrMes, vbCritical, TitleErrMes)
    End Sub

    Private Sub CmbIntRangeName_SelectedIndexChanged( _
    ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
            Handles CmbIntRangeName.SelectedIndexChanged
        ' Choosing a name checks the existing-range option, which raises its CheckedChanged and so
        ' updates the widgets.
        ObExistingRange.Checked = True
    End Sub

    Private Sub LbIntRate_SelectedIndexChanged( _
    ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
            Handles LbIntRate.SelectedIndexChanged
        ' The frame appears for any item after the first, because index 1 needs no range name.
        ' While paused, the frame's visibility is left as it is.
        If (GlobalState.IsPaused = False) Then _
        FrameIntRange.Visible = (LbIntRate.SelectedIndex > 0)
    End Sub

    Private Sub ObExistingRange_CheckedChanged( _
    ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
            Handles ObExistingRange.CheckedChanged
        ShowIntRangeWidgets()
    End Sub

    Private Sub ObNewRange_CheckedChanged( _
    ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
            Handles ObNewRange.CheckedChanged
        ShowIntRangeWidgets()
    End Sub

    Private Sub ShowIntRangeWidgets()
        On Error GoTo Err
        ' The combo shows for an existing range, and the text box with its label for a new range;
        ' both CheckedChanged handlers call this.
        CmbIntRangeName.Visible = ObExistingRange.Checked
        TbIntRangeName.Visible = ObNewRange.Checked
        LblIntRangeName.Visible = ObNewRange.Checked
        Exit Sub
Err:
        If ExcelReport.ShowErrors Then MsgBox(ShowIntRangeWidgetsErrMes, vbCritical, TitleErrMes)
    End Sub

End Class
End Namespace
