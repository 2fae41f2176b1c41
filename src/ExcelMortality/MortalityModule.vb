' Keeps the shared state for building mortality tables and their report blocks in an Excel
' workbook, and holds the helpers that work on it. Header lists and name lists are module-level
' arrays used from index 1 up to their counts, and case-insensitive lookups search them.
' ShiftSeries, ReadRateTable and ComputeSurvivalProbabilities move, load and project numeric
' series in place through ByRef arrays. BuildMortalityReport checks that the three header counts
' are positive, then clears the target range and shows the input form. It then writes one
' parameter column through WriteOutputColumn, adds the row labels and fixes borders and widths.
' SheetNameEntries tracks which workbook names have already been written, so that no name is
' written twice.
Imports App.Runtime
Imports ExcelReporting
Imports ExcelReporting2
Imports ActuarialWorkbook
Imports ExcelActuarial
Imports ResourceStrings
Imports TextTransforms

Namespace ExcelMortality

    ''' <summary>
    ''' The attribute tells LicenseManager which provider to use when the shared constructor calls
    ''' Validate for this module.
    ''' </summary>
    <System.ComponentModel.LicenseProvider(GetType(LicenseHost.AppLicenseProvider))>
    Module MortalityModule

        ''' <summary>
        ''' Used from index 1 through PrimaryHeaderCount; index 0 is never searched, which lets 0
        ''' mean "not found" in the lookups.
        ''' </summary>
        Public PrimaryHeaders() As GlobalState.ProfileRecord
        Public PrimaryHeaderCount As Integer
        Public SecondaryHeaders() As GlobalState.ProfileRecord
        Public SecondaryHeaderCount As Integer
        ''' <summary>
        ''' Set to 1, 2 or 3 by the three table builders, just before each one calls the export with
        ''' its own header list.
        ''' </summary>
        Public TableKind As Integer
        ''' <summary>
        ''' Assigning an array copies only the reference, so ActiveHeaders shares its elements with
        ''' whichever list the last builder chose.
        ''' </summary>
        Public ActiveHeaders() As GlobalState.ProfileRecord
        Public ActiveHeaderCount As Integer
        Public IsInitialized As Boolean
        ''' <summary>
        ''' All four name arrays are scanned from index 1 up to their matching Long counts by the
        ''' Find and Contains functions.
        ''' </summary>
        Public ParameterNames() As String
        Public TableNames() As String
        Public RateNames() As String
        Public ScaleNames() As String
        Public ParameterNameCount As Long
        Public TableNameCount As Long
        Public RateNameCount As Long
        Public ScaleNameCount As Long
        Public ProjType As Integer
        Public BaseTableName As String
        Public BaseRange As String
        Public ScaleTable As String
        Public ScaleRange As String
        Public BaseYear As Integer
        Public ProjYear As Integer
        Public Round As Integer
        ''' <summary>
        ''' The shared constructor sizes this array as 0..4, five slots.
        ''' </summary>
        Public ReportOptionsList() As GlobalState.ReportOptions
        ''' <summary>
        ''' Passed to the form through GlobalState.Options and read back after the dialog closes;
        ''' WriteOutputColumn then updates it ByRef.
        ''' </summary>
        Public CurrentReportOptions As GlobalState.ReportOptions
        ''' <summary>
        ''' Counts the output columns WriteOutputColumn added to the right of the label column;
        ''' BuildMortalityReport resets it to 0 before each run.
        ''' </summary>
        Public OutputColumnCount As Integer
        Public OutputTitle As String
        Public SheetNameEntryCount As Integer
        ''' <summary>
        ''' Used from index 1 through SheetNameEntryCount; only names already listed here can have
        ''' their written or marked flags set.
        ''' </summary>
        Public SheetNameEntries() As SheetNameEntry
        ''' <summary>
        ''' Set only when WriteOutputColumn actually defines a name, and shown in the completion
        ''' message afterwards.
        ''' </summary>
        Public LastWrittenName As String

        ''' <summary>
        ''' A module's Sub New runs once, before any of its members is first used. If the licence
        ''' check throws, the module fails to initialise and later access to it fails as well.
        ''' </summary>
        Sub New()
            System.ComponentModel.LicenseManager.Validate(GetType(MortalityModule))
            ReDim ReportOptionsList(4)
        End Sub

        ''' <summary>
        ''' Compares names after UCase, so "abc" finds "ABC". It returns the first matching 1-based
        ''' index, or 0 when nothing matches or an error is raised, for example when
        ''' PrimaryHeaderCount is larger than the array.
        ''' </summary>
        Public Function FindPrimaryHeaderIndex(ByVal InputStr As String) As Integer

            On Error GoTo keyError

            Dim i As Integer

            For i = 1 To PrimaryHeaderCount
                If UCase(InputStr) = UCase(PrimaryHeaders(i).Name) Then
                    FindPrimaryHeaderIndex = i
                    Exit Function
                End If
            Next

            FindPrimaryHeaderIndex = 0
            Exit Function

keyError:

            FindPrimaryHeaderIndex = 0

        End Function


        ''' <summary>
        ''' Works the same way over SecondaryHeaders and SecondaryHeaderCount; 0 means no match or
        ''' an error.
        ''' </summary>
        Public Function FindSecondaryHeaderIndex(ByVal InputStr As String) As Integer

            On Error GoTo keyError

            Dim i As Integer

            For i = 1 To SecondaryHeaderCount
                If UCase(InputStr) = UCase(SecondaryHeaders(i).Name) Then
                    FindSecondaryHeaderIndex = i
                    Exit Function
                End If
            Next

            FindSecondaryHeaderIndex = 0
            Exit Function

keyError:

            FindSecondaryHeaderIndex = 0

        End Function


        ''' <summary>
        ''' Shifts vDbl(0..ivMaxPmd) in place. A positive iNumPer moves values toward index 0, and a
        ''' negative one moves them toward higher indices and grows the array. ivMaxPmd is ByRef and
        ''' is updated to match the new upper bound.
        ''' </summary>
        Public Sub ShiftSeries(ByRef vDbl() As Double, ByVal iNumPer As Integer, ByRef ivMaxPmd As Integer, ByVal iAddOne As Boolean)

            On Error GoTo ErrorHandler

            'iAddOne is for premium shift, for all other situations is
            'should be false.  if iAddOne is true, then we need to ensure
            'that vDbl(ivMaxPmd) is =1.
            'vDbl() is a one-d array.

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            If iAddOne = True Then
                ' Example: {0.2, 0.5} with ivMaxPmd 1 becomes {0.2, 0.5, 1} with ivMaxPmd 2, so
                ' the series ends at 1 before it is shifted.
                If vDbl(ivMaxPmd) < 1 Then
                    ivMaxPmd = ivMaxPmd + 1
                    ReDim Preserve vDbl(ivMaxPmd)
                    vDbl(ivMaxPmd) = 1
                End If
            End If

            If iNumPer > 0 Then

                ' With iNumPer = ivMaxPmd + 1 or more the copy loop is empty and every slot gets
                ' the last value.
                k = ivMaxPmd - iNumPer

                'just shift up and fill the end of the array with the last value
                For i = 0 To k
                    ' Example: {a,b,c,d,e} with ivMaxPmd 4 and iNumPer 2 gives k = 2. Copying
                    ' gives {c,d,e,d,e}, and the fill loop below makes it {c,d,e,e,e}.
                    vDbl(i) = vDbl(i + iNumPer)
                Next

                ' Max keeps the start at 0 when iNumPer exceeds ivMaxPmd + 1 and k + 1 would be
                ' negative.
                For i = TextUtilities.Max(k + 1, 0) To ivMaxPmd
                    vDbl(i) = vDbl(ivMaxPmd)
                Next

            ElseIf iNumPer < 0 Then

                ' Example: {a,b,c,d,e} with iNumPer -2 grows to seven slots with ivMaxPmd 6. The
                ' backward copy sets slots 6..2 to e,d,c,b,a, and the fill loop sets slots 1 and 0
                ' to a, giving {a,a,a,b,c,d,e}.
                ivMaxPmd = ivMaxPmd - iNumPer
                ReDim Preserve vDbl(ivMaxPmd)

                'things move down, fill from end

                k = -iNumPer

                ' Copying from the top down reads each source slot before anything overwrites it,
                ' because sources sit iNumPer places lower.
                For i = ivMaxPmd To k Step -1
                    vDbl(i) = vDbl(i + iNumPer)
                Next

                'fill lower part of array with the first value
                For i = k - 1 To 0 Step -1
                    ' vDbl(0) still holds the original first value here, because the copy loop
                    ' above stops at index k and never writes slot 0.
                    vDbl(i) = vDbl(0)
                Next

            End If

            If iAddOne = True Then

                'look for the point at which everything is = 1 in
                'vDbl, and set ivMaxPmd appropriately..
                Dim iFirstOne As Integer
                ' If no value reaches 1, iFirstOne stays at ivMaxPmd and the array is not trimmed.
                iFirstOne = ivMaxPmd

                For i = 0 To ivMaxPmd
                    If vDbl(i) >= 1 Then
                        iFirstOne = i
                        Exit For
                    End If
                Next

                ' Example: {0.2, 0.5, 1, 1} with ivMaxPmd 3 finds the first 1 at index 2 and trims
                ' to ivMaxPmd 2. Everything after the first value of 1 or more is dropped.
                If iFirstOne < ivMaxPmd Then
                    ivMaxPmd = iFirstOne
                    ReDim Preserve vDbl(ivMaxPmd)
                End If
            End If


            Exit Sub

' Changes already made to vDbl and ivMaxPmd stay in place, because both are ByRef and nothing
' rolls them back.
ErrorHandler:
            If ExcelReport.ShowErrors Then
                MsgBox(StringTable.GetString(24832), MsgBoxStyle.Critical, StringTable.GetString(1182))
            End If
        End Sub


        ''' <summary>
        ''' Fills vDblDthRts(0..MaxAge) with base probabilities reduced by one decrement per year.
        ''' The years run from BaseYear + 1 through ProjYear, plus the number of years by which index i
        ''' exceeds MinDeathYear. Only Methods 1 and 2 are handled; any other Method leaves
        ''' vDblDthRts as passed in.
        ''' </summary>
        Public Sub ComputeSurvivalProbabilities(ByVal MinDeathYear As Integer, ByVal YMT As DecrementInput, ByVal StartSurrYear As Integer, ByVal StartWDYear As Integer, ByRef vDblDthRts() As Double)

            On Error GoTo ErrorHandler

            Dim i As Integer

            Dim YearCount As Integer
            Dim RateYear As Integer
            Dim ThisYear As Integer
            Dim Factor As Double
            Dim qx As Double

            If YMT.Method = 1 Or YMT.Method = 2 Then

                ' ReDim without Preserve throws away whatever vDblDthRts held and starts at zeros,
                ' so the caller's array is replaced only for Methods 1 and 2.
                ReDim vDblDthRts(YMT.MaxAge)

                If YMT.Method = 1 Then
                    For i = 0 To YMT.MaxAge
                        ' A base value of 1 or more is copied as it is in both methods, so a
                        ' certain decrement is never reduced.
                        If YMT.BaseProbabilities(i) >= 1 Then
                            vDblDthRts(i) = YMT.BaseProbabilities(i)
                        Else
                            ' Example: ProjYear 10, BaseYear 4, MinDeathYear 5 and i = 7 give 6 + 2 =
                            ' 8 years. With base 0.5 and rate 0.1 the result is 0.5 × 0.9^8 ≈
                            ' 0.2152. One flat rate per index applies for all of those years.
                            ' A span below 0 (BaseYear past ProjYear) counts as no years, as in Method 2.
                            YearCount = TextUtilities.Max(0, (YMT.ProjYear - YMT.BaseYear) + TextUtilities.Max(0, i - MinDeathYear))
                            vDblDthRts(i) = YMT.BaseProbabilities(i) * ((1 - YMT.Rates(i)) ^ YearCount)
                        End If
                    Next
                Else

                    For i = 0 To YMT.MaxAge

                        If YMT.BaseProbabilities(i) >= 1 Then
                            vDblDthRts(i) = YMT.BaseProbabilities(i)
                        Else
                            Factor = 1
                            ' Covers the same span of years as Method 1, but each year takes its
                            ' own rate. If BaseYear + 1 exceeds the upper bound, the loop is empty
                            ' and the base value is kept.
                            For ThisYear = YMT.BaseYear + 1 To YMT.ProjYear + TextUtilities.Max(0, i - MinDeathYear)
                                ' Years before MinYear contribute no decrement.
                                If ThisYear < YMT.MinYear Then
                                    'set w/d to zero
                                    qx = 0
                                Else
                                    ' Years past MaxYear reuse column MaxYear, so RateMatrix needs
                                    ' columns only up to MaxYear. Example: BaseYear 4, ProjYear 6 and
                                    ' MinYear 6 multiply by 1 for year 5 and by 1 −
                                    ' RateMatrix(i, min(6, MaxYear)) for year 6.
                                    RateYear = TextUtilities.Min(ThisYear, YMT.MaxYear)
                                    qx = YMT.RateMatrix(i, RateYear)
                                End If
                                ' Example: rates 0.1 and 0.2 in two projected years give Factor =
                                ' 0.9 × 0.8 = 0.72, and a base of 0.5 then becomes 0.36.
                                Factor = Factor * (1 - qx)
                            Next

                            vDblDthRts(i) = YMT.BaseProbabilities(i) * Factor
                        End If
                    Next
                End If

                ' Leaving early here skips rounding but keeps the values computed above.
                If YMT.RoundDigits >= 13 Then
                    Exit Sub
                End If

                For i = 0 To YMT.MaxAge

                    ' Math.Round with a digit count rounds midpoints to even by default, so
                    ' 0.1234565 to 6 digits can give 0.123456. A negative RoundDigits raises an
                    ' error, which goes to the handler and leaves later entries unrounded.
                    vDblDthRts(i) = System.Math.Round(vDblDthRts(i), YMT.RoundDigits)

                Next

            End If

            Exit Sub

' The error message shows only when ExcelReport.ShowErrors is set; vDblDthRts keeps whatever had
' been written before the error.
ErrorHandler:
            If ExcelReport.ShowErrors Then
                MsgBox(StringTable.GetString(24864), MsgBoxStyle.Critical, StringTable.GetString(1182))
            End If
        End Sub


        ''' <summary>
        ''' The three builders share one shape. Each leaves early when reporting is disabled, then
        ''' sets TableKind and the active header list, and then calls the same export with its own
        ''' pair of string-table texts.
        ''' </summary>
        Public Sub BuildFirstTableReport(ByVal xlApp As Excel.Application, ByVal xlWB As Excel.Workbook, ByVal xlWS As Excel.Worksheet)

            If Not ExcelReport.IsEnabled Then
                ActuarialHelpers.ShowWelcomeMessage()
                Exit Sub
            Else
                ActuarialHelpers.CheckInstanceLimit()
            End If

            TableKind = 1

            ' This builder draws its headers from GlobalState.Records rather than from the
            ' module's own lists.
            ActiveHeaderCount = GlobalState.RecordCount
            ActiveHeaders = GlobalState.Records
            ReportWriter.ExportMortalityTables(xlApp, xlWB, xlWS, StringTable.GetString(24896), StringTable.GetString(24918))

        End Sub

        ''' <summary>
        ''' Makes PrimaryHeaders the active list under TableKind 2.
        ''' </summary>
        Public Sub BuildSecondTableReport(ByVal xlApp As Excel.Application, ByVal xlWB As Excel.Workbook, ByVal xlWS As Excel.Worksheet)

            If Not ExcelReport.IsEnabled Then
                ActuarialHelpers.ShowWelcomeMessage()
                Exit Sub
            Else
                ActuarialHelpers.CheckInstanceLimit()
            End If

            TableKind = 2

            ActiveHeaderCount = PrimaryHeaderCount
            ActiveHeaders = PrimaryHeaders
            ReportWriter.ExportMortalityTables(xlApp, xlWB, xlWS, StringTable.GetString(24986), StringTable.GetString(25000))

        End Sub

        ''' <summary>
        ''' Makes SecondaryHeaders the active list under TableKind 3, and passes the same first
        ''' string as the second builder.
        ''' </summary>
        Public Sub BuildThirdTableReport(ByVal xlApp As Excel.Application, ByVal xlWB As Excel.Workbook, ByVal xlWS As Excel.Worksheet)

            If Not ExcelReport.IsEnabled Then
                ActuarialHelpers.ShowWelcomeMessage()
                Exit Sub
            Else
                ActuarialHelpers.CheckInstanceLimit()
            End If

            TableKind = 3

            ActiveHeaderCount = SecondaryHeaderCount
            ActiveHeaders = SecondaryHeaders
            ReportWriter.ExportMortalityTables(xlApp, xlWB, xlWS, StringTable.GetString(24986), StringTable.GetString(25060))

        End Sub

        ''' <summary>
        ''' Returns True only when every row passes. Any early exit or error leaves the result
        ''' False, its default. Column 1 gives a whole year from 0 to 200, and column 2 gives the
        ''' value stored at that year.
        ''' </summary>
        Public Function ReadRateTable(ByVal InputRange As Excel.Range, ByRef MaxPdYear As Integer, ByRef vDbl() As Double, ByVal AddOne As Boolean) As Boolean

            'reads a two column range of years (0-200) and numeric values into vDbl().

            On Error GoTo ErrorHandler
            Dim i As Integer
            Dim ThisYear As Integer
            Dim ThisProb As Double

            Dim arData(,) As Double

            Dim NumRows As Integer

            ' A range with any column count other than 2 returns False before vDbl or MaxPdYear is
            ' touched.
            If InputRange.Columns.Count <> 2 Then
                Exit Function
            End If

            NumRows = InputRange.Rows.Count
            ' Rows are read into indices 1..NumRows, which matches the 1-based Cells(i, j) reads
            ' below.
            ReDim arData(NumRows, 2)

            'copy to temp array
            For i = 1 To NumRows
                ' arData is Double, so a cell that cannot be converted raises an error; the
                ' function then returns False with vDbl unchanged.
                arData(i, 1) = CallByName(InputRange.Cells(i, 1), StringTable.GetString(18046), CallType.Get)
                arData(i, 2) = CallByName(InputRange.Cells(i, 2), StringTable.GetString(18046), CallType.Get)
            Next

            ' Starting at -1 lets the Max below pick up a year of 0 as the top index.
            MaxPdYear = -1

            For i = 1 To NumRows

                ThisProb = arData(i, 1)

                If Not IsNumeric(ThisProb) Then
                    Exit Function
                End If

                ' Converting Double to Integer rounds to the nearest whole number, with halves
                ' going to even, so 2.5 reads as year 2 and 3.5 as year 4.
                ThisYear = ThisProb

                If ThisYear < 0 Or ThisYear > 200 Then
                    Exit Function
                End If

                MaxPdYear = TextUtilities.Max(MaxPdYear, ThisYear)


                ThisProb = arData(i, 2)
                If Not IsNumeric(ThisProb) Then
                    Exit Function
                End If

            Next

            'now copy to double array vDbl().. Size it = to MaxPdYear

            ReDim vDbl(MaxPdYear)

            ' Years not listed in the range stay 0, and when a year repeats, the later row's value
            ' wins.
            For i = 1 To NumRows
                ThisYear = arData(i, 1)
                ThisProb = arData(i, 2)
                vDbl(ThisYear) = ThisProb
            Next

            If AddOne = True Then

                Dim ii As Integer
                Dim FirstOne As Boolean

                FirstOne = False
                For ii = 0 To MaxPdYear
                    If vDbl(ii) > 0 Then
                        FirstOne = True
                        Exit For
                    End If
                Next

                ' Example: rows (0, 0) and (3, 0) with AddOne give {0, 0, 0, 1}. A series with no
                ' positive value is forced to end in 1.
                If FirstOne = False Then
                    vDbl(MaxPdYear) = 1
                End If

            End If


            ReadRateTable = True

            Exit Function

' The empty handler returns False. MaxPdYear and vDbl may already have been changed by then.
ErrorHandler:

        End Function


        ''' <summary>
        ''' Checks only the first column of each row; both bounds are inclusive. A multi-cell Value
        ''' comes back as a 1-based two-dimensional array. A one-cell range gives a single value
        ''' instead, the assignment fails, and the result is False.
        ''' </summary>
        Public Function IsIntegerColumnInRange(ByVal InputRange As Excel.Range, ByVal minYear As Long, ByVal MaxYear As Long) As Boolean

            'checks that inputrange rows hold whole numbers from minYear to MaxYear.

            On Error GoTo ErrorHandler

            Dim i As Long
            Dim ThisYear As Long

            Dim arData(,) As Object

            Dim NumRows As Long

            NumRows = InputRange.Rows.Count
            ReDim arData(NumRows, 1)
            'copy to temp array
            arData = InputRange.Value
            'now validate the vals
            For i = 1 To NumRows
                ' Example: with bounds 1900 to 2100, 2020 passes, while 2020.5 fails here and 2200
                ' fails the range test.
                If Not IsWholeNumber(arData(i, 1)) Then
                    Exit Function
                End If
                ThisYear = arData(i, 1)
                If ThisYear < minYear Or ThisYear > MaxYear Then
                    Exit Function
                End If
            Next

            IsIntegerColumnInRange = True
            Exit Function
ErrorHandler:
        End Function


        ''' <summary>
        ''' Works like the column check but reads only row 1 across every column of the range.
        ''' </summary>
        Public Function IsIntegerRowInRange(ByVal InputRange As Excel.Range, ByVal minYear As Long, ByVal MaxYear As Long) As Boolean

            'checks that inputrange cols hold whole numbers from minYear to MaxYear.

            On Error GoTo ErrorHandler

            Dim i As Long
            Dim ThisYear As Long

            Dim arData(,) As Object

            Dim NumCols As Long

            NumCols = InputRange.Columns.Count
            ReDim arData(1, NumCols)

            arData = InputRange.Value
            'now validate the vals
            For i = 1 To NumCols
                If Not IsWholeNumber(arData(1, i)) Then
                    Exit Function
                End If
                ThisYear = arData(1, i)
                If ThisYear < minYear Or ThisYear > MaxYear Then
                    Exit Function
                End If

            Next

            IsIntegerRowInRange = True

            Exit Function

ErrorHandler:
        End Function


        ''' <summary>
        ''' Every cell of the range must be numeric and lie within minValue..MaxValue inclusive; the
        ''' first failing cell returns False.
        ''' </summary>
        Public Function AreNumbersInRange(ByVal InputRange As Excel.Range, ByVal minValue As Double, ByVal MaxValue As Double) As Boolean

            'checks that inputrange is data and in range

            On Error GoTo ErrorHandler

            Dim i As Long
            Dim j As Long
            Dim ThisValue As Double

            Dim arData(,) As Object

            Dim NumRows As Long
            Dim NumCols As Long

            NumRows = InputRange.Rows.Count
            NumCols = InputRange.Columns.Count

            ReDim arData(NumRows, NumCols)

            arData = InputRange.Value
            'now validate the vals

            For i = 1 To NumRows
                For j = 1 To NumCols

                    If Not IsNumeric(arData(i, j)) Then
                        Exit Function
                    End If

                    ThisValue = arData(i, j)

                    If ThisValue < minValue Or ThisValue > MaxValue Then
                        Exit Function
                    End If

                Next
            Next

            AreNumbersInRange = True

            Exit Function

ErrorHandler:
        End Function


        ''' <summary>
        ''' Compares the value with its Int (floor). Zero is taken as whole without dividing,
        ''' because Int(0) would divide by zero.
        ''' </summary>
        Public Function IsWholeNumber(ByVal InValue As Object) As Boolean

            'ONLY allows integer values

            'checks that val is numeric and mod(val,1)=0

            On Error GoTo ErrorHandler

            IsWholeNumber = True

            If IsNumeric(InValue) Then
                If InValue <> 0 Then
                    ' Examples: 3 / 3 = 1, so it is whole; 2.5 / 2 = 1.25, so it is not; -2.5 / -3
                    ' ≈ 0.83, so it is not. For 0.5, Int gives 0, and either the quotient is not 1
                    ' or the division raises an error; both return False.
                    If InValue / Int(InValue) <> 1 Then
                        IsWholeNumber = False
                    End If
                End If
            Else
                IsWholeNumber = False
            End If

            Exit Function

ErrorHandler:
            IsWholeNumber = False

        End Function

        ''' <summary>
        ''' True when any of the three counts is zero or less; BuildMortalityReport stops with a
        ''' message in that case.
        ''' </summary>
        Public Function HasInvalidParameters() As Boolean

            HasInvalidParameters = (GlobalState.RecordCount <= 0) Or (PrimaryHeaderCount <= 0) Or (SecondaryHeaderCount <= 0)

        End Function


        ''' <summary>
        ''' Same case-insensitive, 1-based search as the header lookups, over TableNames; it returns
        ''' 0 when there is no match.
        ''' </summary>
        Public Function FindTableNameIndex(ByVal InputStr As String) As Integer

            On Error GoTo keyError

            Dim i As Integer

            For i = 1 To TableNameCount
                If UCase(InputStr) = UCase(TableNames(i)) Then
                    FindTableNameIndex = i
                    Exit Function
                End If
            Next

            FindTableNameIndex = 0
            Exit Function

keyError:

            FindTableNameIndex = 0

        End Function


        ''' <summary>
        ''' Searches RateNames up to RateNameCount; it returns 0 when there is no match or an error
        ''' is raised.
        ''' </summary>
        Public Function FindRateNameIndex(ByVal InputStr As String) As Integer

            On Error GoTo keyError

            Dim i As Integer

            For i = 1 To RateNameCount
                If UCase(InputStr) = UCase(RateNames(i)) Then
                    FindRateNameIndex = i
                    Exit Function
                End If
            Next

            FindRateNameIndex = 0
            Exit Function

keyError:

            FindRateNameIndex = 0

        End Function


        ''' <summary>
        ''' Searches ScaleNames up to ScaleNameCount; it returns 0 when there is no match or an
        ''' error is raised.
        ''' </summary>
        Public Function FindScaleNameIndex(ByVal InputStr As String) As Integer

            On Error GoTo keyError

            Dim i As Integer

            For i = 1 To ScaleNameCount
                If UCase(InputStr) = UCase(ScaleNames(i)) Then
                    FindScaleNameIndex = i
                    Exit Function
                End If
            Next

            FindScaleNameIndex = 0
            Exit Function

keyError:

            FindScaleNameIndex = 0

        End Function

        ''' <summary>
        ''' Resets ThisPolicy in place to defaults drawn from the first entry of each header list.
        ''' Standard 1 here means WriteOutputColumn writes nothing until Standard is set to 3.
        ''' </summary>
        Public Sub InitializeReportOptions(ByRef ThisPolicy As GlobalState.ReportOptions)

            On Error GoTo ErrorHandler

            'Initialize key values used to drive process so
            'errant values are not attempted.

            ThisPolicy.Loaded = True

            ThisPolicy.Standard = 1
            ThisPolicy.StandardTable = GlobalState.Records(1).Name
            ThisPolicy.ExistingRange = False
            ThisPolicy.RangeName = ""
            ThisPolicy.NewRangeName = ""
            ThisPolicy.ExistingQxRange = False
            ThisPolicy.QxRangeName = ""
            ThisPolicy.NewQxRangeName = ""
            ThisPolicy.ProjType = 1
            ThisPolicy.BaseStandard = True

            ' With no records loaded, the base table falls back to an empty name; the primary and
            ' secondary header defaults below are handled the same way.
            If GlobalState.RecordCount > 0 Then
                ThisPolicy.BaseTable = GlobalState.Records(1).Name
            Else
                ThisPolicy.BaseTable = ""
            End If
            ThisPolicy.BaseRange = ""

            ThisPolicy.MaleProj = True

            If PrimaryHeaderCount > 0 Then
                ThisPolicy.MaleProjTable = PrimaryHeaders(1).Name
            Else
                ThisPolicy.MaleProjTable = ""
            End If

            ThisPolicy.MaleProjRange = ""
            ThisPolicy.ScaleStandard = True
            If SecondaryHeaderCount > 0 Then
                ThisPolicy.ScaleTable = SecondaryHeaders(1).Name
            Else
                ThisPolicy.ScaleTable = ""
            End If

            ThisPolicy.ScaleRange = ""
            ThisPolicy.BaseYear = 0
            ' ProjYear defaults to the current calendar year from the system clock.
            ThisPolicy.ProjYear = Year(Now)
            ' Round defaults to 6 digits; WriteOutputColumn writes this value into the last
            ' parameter row.
            ThisPolicy.Round = 6

            Exit Sub

' Fields set before the error keep their new values, because ThisPolicy is ByRef.
ErrorHandler:
            If ExcelReport.ShowErrors Then
                MsgBox(StringTable.GetString(25126), MsgBoxStyle.Critical, StringTable.GetString(1182))
            End If
        End Sub

        ''' <summary>
        ''' Returns True on the first case-insensitive match in ParameterNames; it returns False
        ''' when there is no match or an error is raised.
        ''' </summary>
        Public Function ContainsParameterName(ByVal InputStr As String) As Boolean

            On Error GoTo keyError

            Dim i As Long

            For i = 1 To ParameterNameCount
                If UCase(InputStr) = UCase(ParameterNames(i)) Then
                    ContainsParameterName = True
                    Exit Function
                End If
            Next

            ContainsParameterName = False
            Exit Function

keyError:

            ContainsParameterName = False
        End Function

        ''' <summary>
        ''' Same test as ContainsParameterName, over TableNames.
        ''' </summary>
        Public Function ContainsTableName(ByVal InputStr As String) As Boolean

            On Error GoTo keyError

            Dim i As Long

            For i = 1 To TableNameCount
                If UCase(InputStr) = UCase(TableNames(i)) Then
                    ContainsTableName = True
                    Exit Function
                End If
            Next i

            ContainsTableName = False
            Exit Function

keyError:

            ContainsTableName = False
        End Function

        ''' <summary>
        ''' Same test as ContainsParameterName, over RateNames.
        ''' </summary>
        Public Function ContainsRateName(ByVal InputStr As String) As Boolean

            On Error GoTo keyError

            Dim i As Long

            For i = 1 To RateNameCount
                If UCase(InputStr) = UCase(RateNames(i)) Then
                    ContainsRateName = True
                    Exit Function
                End If
            Next

            ContainsRateName = False
            Exit Function

keyError:

            ContainsRateName = False
        End Function

        ''' <summary>
        ''' Same test as ContainsParameterName, over ScaleNames.
        ''' </summary>
        Public Function ContainsScaleName(ByVal InputStr As String) As Boolean

            On Error GoTo keyError

            Dim i As Long

            For i = 1 To ScaleNameCount
                If UCase(InputStr) = UCase(ScaleNames(i)) Then
                    ContainsScaleName = True
                    Exit Function
                End If
            Next

            ContainsScaleName = False
            Exit Function

keyError:

            ContainsScaleName = False
        End Function


        ''' <summary>
        ''' Runs the whole report flow in order: check state, validate and clear the target, show
        ''' the form, write the column and labels, then fix borders and widths. Each guard that
        ''' fails stops the flow before anything is written to the sheet.
        ''' </summary>
        Public Sub BuildMortalityReport(ByVal xlWB As Excel.Workbook, ByVal xlWS As Excel.Worksheet, ByVal xlRange As Excel.Range)

            On Error GoTo ErrorHandler

            If Not ExcelReport.IsEnabled Then
                ActuarialHelpers.ShowWelcomeMessage()
                Exit Sub
            Else
                ActuarialHelpers.CheckInstanceLimit()
            End If

            ' These shared ExcelReport fields are set before the validation calls below run.
            ExcelReport.ReportWorkbook = xlWB
            ExcelReport.ReportSheet = xlWS
            ExcelReport.SelectedRange = xlRange

            If HasInvalidParameters() Then
                ExcelReportWriter.ShowNotLoadedMessage()
                Exit Sub
            End If

            ' LabelRowCount + 1 = 7 rows and 2 columns match the block written below: offsets 0–6
            ' down, plus the label column and one output column.
            GlobalState.LabelRowCount = 6
            If Not ExcelReportWriter.ValidateAndClearRange(xlRange, GlobalState.LabelRowCount + 1, 2) Then
                Exit Sub
            End If

            ExcelReportWriter.LoadNamedRanges(xlWB, xlWS)

            ' Clearing NewQxRangeName before the form opens stops a name left over from an earlier
            ' run from being used again.
            CurrentReportOptions.NewQxRangeName = ""
            GlobalState.Options = CurrentReportOptions

            Dim iCol As Integer
            Dim OldWidth As Double
            Dim NewWidth As Double
            Dim ColNum As Long
            Dim TopCell As Excel.Range
            Dim BottomCell As Excel.Range

            'call input form...
            Dim frm As New DorsaVan.FrmMortality

            frm.Text = StringTable.GetString(25158)
            frm.LblNewMortRangeMsg.Visible = False
            frm.ObStd.Visible = False
            frm.ObCus.Visible = False
            frm.ObPrj.Visible = False
            frm.ObPrj.Checked = False
            frm.ObPrj.Checked = True
            frm.LblComposeProjQx.Visible = True
            frm.LblComposeProjQx.Top = 12
            ' Subtracting the label width from the frame width and halving the difference centres
            ' the label in FrameTableType; the second label sits 12 units below the first.
            frm.LblComposeProjQx.Left = (frm.FrameTableType.Width - frm.LblComposeProjQx.Width) / 2
            frm.LblComposeProjQx2.Visible = True
            frm.LblComposeProjQx2.Top = frm.LblComposeProjQx.Top + frm.LblComposeProjQx.Height + 12
            frm.LblComposeProjQx2.Left = (frm.FrameTableType.Width - frm.LblComposeProjQx2.Width) / 2
            frm.ObExistingRange.Enabled = False
            frm.ObExistingRange.Visible = False
            frm.ObNewRange.Checked = True
            ' ShowDialog is modal, so the lines below run only after the form closes.
            frm.ShowDialog()
            frm.Dispose()
            frm = Nothing

            ' The flow goes on only when GlobalState.IsReady is True after the dialog; otherwise
            ' the cleared range is left empty.
            If Not GlobalState.IsReady Then
                Exit Sub
            End If

            CurrentReportOptions = GlobalState.Options

            ' Starting at 0 puts the first written column at offset 1, next to the label column at
            ' offset 0.
            OutputColumnCount = 0
            WriteOutputColumn(xlWB, xlWS, xlRange, CurrentReportOptions, OutputColumnCount)
            WriteRowLabels(xlRange)

            ' When nothing was written, OutputColumnCount stays 0 and the borders cover only the
            ' label column.
            ExcelReportWriter.ApplyOutlineBorders(xlWS, xlRange.Offset(1, 0), xlRange.Offset(6, OutputColumnCount))
            ExcelReportWriter.SetBorderWeight(xlWS, xlRange.Offset(0, 0), xlRange.Offset(6, OutputColumnCount), Excel.XlBorderWeight.xlThin)

            ' For the label column and the first output column, this reads the column property
            ' into OldWidth and autofits rows 0..6. It then takes the whole part of the new
            ' reading plus 2 and keeps the larger value. Example: 8.43 and an autofit of 12.7 give
            ' 14; 20 and 12.7 keep 20.
            For iCol = 1 To 2
                ColNum = xlRange.Offset(0, iCol - 1).Column
                OldWidth = CDbl(CallByName(xlWS.Columns(ColNum), StringTable.GetString(19130), CallType.Get))
                TopCell = xlRange.Offset(0, iCol - 1)
                BottomCell = xlRange.Offset(6, iCol - 1)
                xlWS.Range(TopCell, BottomCell).Columns.AutoFit()
                NewWidth = CDbl(Int(CallByName(xlWS.Columns(ColNum), StringTable.GetString(19130), CallType.Get)) + 2)
                CallByName(xlWS.Columns(ColNum), StringTable.GetString(19130), CallType.Let, TextUtilities.Max(OldWidth, NewWidth))
            Next

            ' No message is shown when the name had already been written, because
            ' OutputColumnCount then stays 0.
            If OutputColumnCount > 0 Then ShowCompletionMessage(LastWrittenName)

            Exit Sub

' Cells cleared or written before the error are left as they are.
ErrorHandler:
            If ExcelReport.ShowErrors Then
                MsgBox(StringTable.GetString(25236), MsgBoxStyle.Critical, StringTable.GetString(1182))
            End If
        End Sub

        ''' <summary>
        ''' Writes one parameter column to the right of the label column and defines a workbook name
        ''' over its six value cells. Runs only when Loaded is set, Standard = 3 and ExistingQxRange is
        ''' False. ExistingQxRange then acts as a done flag, so repeat calls with the same Lpt do nothing.
        ''' </summary>
        Public Sub WriteOutputColumn(ByVal xlWB As Excel.Workbook, ByVal xlWS As Excel.Worksheet, ByVal xlRange As Excel.Range, ByRef Lpt As GlobalState.ReportOptions, ByRef iColOffet As Integer)

            On Error GoTo ErrorHandler

            If Not Lpt.Loaded Then Exit Sub
            If Not Lpt.Standard = 3 Then Exit Sub
            If Lpt.ExistingQxRange Then Exit Sub

            Dim RangeName As String
            Dim ImprovementName As String
            Dim BaseName As String

            'set the range name

            RangeName = Lpt.NewQxRangeName

            ' A name already flagged as written gets no new column or name definition, but the
            ' option flags below are still updated.
            If Not IsNameWritten(RangeName) Then

                ' The offset is ByRef, so each column written moves the caller's count along by
                ' one.
                iColOffet = iColOffet + 1
                xlRange.Offset(0, iColOffet).Value = RangeName
                xlRange.Offset(0, iColOffet).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter

                ' BaseStandard picks the named base table; otherwise the BaseRange text is
                ' written.
                If Lpt.BaseStandard Then
                    BaseName = Lpt.BaseTable
                Else
                    BaseName = Lpt.BaseRange
                End If

                ' ProjType 2 takes the decrement from ScaleTable or ScaleRange; any other ProjType takes it
                ' from MaleProjTable or MaleProjRange.
                If Lpt.ProjType = 2 Then
                    If Lpt.ScaleStandard Then
                        ImprovementName = Lpt.ScaleTable
                    Else
                        ImprovementName = Lpt.ScaleRange
                    End If
                Else
                    If Lpt.MaleProj Then
                        ImprovementName = Lpt.MaleProjTable
                    Else
                        ImprovementName = Lpt.MaleProjRange
                    End If
                End If

                ' The six value rows follow the order of the labels in WriteRowLabels: projection
                ' type, base, improvement, base year, projection year, rounding.
                xlRange.Offset(1, iColOffet).Value = Lpt.ProjType
                xlRange.Offset(2, iColOffet).Value = BaseName
                xlRange.Offset(3, iColOffet).Value = ImprovementName
                xlRange.Offset(4, iColOffet).Value = Lpt.BaseYear
                xlRange.Offset(5, iColOffet).Value = Lpt.ProjYear
                xlRange.Offset(6, iColOffet).Value = Lpt.Round

                ExcelReportWriter.ApplyOutlineBorders(xlWS, xlRange.Offset(1, iColOffet), xlRange.Offset(6, iColOffet))
                ExcelReportWriter.FormatInputCells(xlWS, xlRange.Offset(1, iColOffet), xlRange.Offset(6, iColOffet))

                Dim ThisRow As Long
                Dim ThisCol As Long

                ' Example: with xlRange at row 3, column 2, and iColOffet 1, the name covers rows
                ' 4 to 9 of column 3.
                ThisRow = xlRange.Row
                ThisCol = xlRange.Column + iColOffet

                Dim sheetrange As String
                ' Joins string-table pieces with the sheet name and the row and column numbers of
                ' the six value cells into an R1C1 reference for Names.Add.
                sheetrange = StringTable.GetString(18350) & xlWS.Name & StringTable.GetString(18358) & (ThisRow + 1) & StringTable.GetString(18368) & ThisCol & StringTable.GetString(18374) & (ThisRow + 6) & StringTable.GetString(18368) & ThisCol

                xlWB.Names.Add(RangeName, RefersToR1C1:=sheetrange)

                ' LastWrittenName and the written flag are set only after the name has been added,
                ' so a failed Add leaves both unchanged.
                LastWrittenName = RangeName

                MarkNameWritten(RangeName)

            End If

            ' NewQxRangeName is moved to QxRangeName and cleared, so the name is used once per pass.
            Lpt.ExistingQxRange = True
            Lpt.QxRangeName = RangeName
            Lpt.NewQxRangeName = ""

            Exit Sub

ErrorHandler:
            If ExcelReport.ShowErrors Then
                MsgBox(StringTable.GetString(25268), MsgBoxStyle.Critical, StringTable.GetString(1182))
            End If
        End Sub

        ''' <summary>
        ''' Writes six labels down the first column at offsets 1..6 and leaves offset 0 for the
        ''' header row.
        ''' </summary>
        Public Sub WriteRowLabels(ByVal xlRange As Excel.Range)

            On Error GoTo ErrorHandler

            With xlRange
                .Offset(1, 0).Value = StringTable.GetString(25300)
                .Offset(2, 0).Value = StringTable.GetString(25334)
                .Offset(3, 0).Value = StringTable.GetString(13014)
                .Offset(4, 0).Value = StringTable.GetString(25358)
                .Offset(5, 0).Value = StringTable.GetString(25398)
                .Offset(6, 0).Value = StringTable.GetString(25456)
            End With

            Exit Sub
ErrorHandler:
            If ExcelReport.ShowErrors Then
                MsgBox(StringTable.GetString(25522), MsgBoxStyle.Critical, StringTable.GetString(1182))
            End If
        End Sub

        ''' <summary>
        ''' Returns the IsWritten flag of the first case-insensitive match. A name not in
        ''' SheetNameEntries returns False, so WriteOutputColumn will write it.
        ''' </summary>
        Public Function IsNameWritten(ByVal TheName As String) As Boolean

            On Error GoTo ErrorHandler

            Dim lc As Integer

            For lc = 1 To SheetNameEntryCount
                If UCase(SheetNameEntries(lc).Name) = UCase(TheName) Then
                    IsNameWritten = SheetNameEntries(lc).IsWritten
                    Exit Function
                End If
            Next


            'reaching this point means the name is missing, set to false
            ' and pass it back


            IsNameWritten = False

            Exit Function

ErrorHandler:
            IsNameWritten = False
        End Function

        ''' <summary>
        ''' Sets IsWritten only on an entry already listed; an absent name is not added, so
        ''' IsNameWritten keeps returning False for it.
        ''' </summary>
        Public Sub MarkNameWritten(ByVal TheName As String)

            On Error GoTo ErrorHandler

            Dim lc As Integer

            For lc = 1 To SheetNameEntryCount
                If UCase(SheetNameEntries(lc).Name) = UCase(TheName) Then
                    SheetNameEntries(lc).IsWritten = True
                    Exit Sub
                End If
            Next


            Exit Sub

ErrorHandler:
            If ExcelReport.ShowErrors Then
                MsgBox(StringTable.GetString(25554), MsgBoxStyle.Critical, StringTable.GetString(1182))
            End If
        End Sub

        ''' <summary>
        ''' Works like IsNameWritten but returns the separate IsMarked flag.
        ''' </summary>
        Public Function IsNameMarked(ByVal TheName As String) As Boolean

            On Error GoTo ErrorHandler

            Dim lc As Integer

            For lc = 1 To SheetNameEntryCount
                If UCase(SheetNameEntries(lc).Name) = UCase(TheName) Then
                    IsNameMarked = SheetNameEntries(lc).IsMarked
                    Exit Function
                End If
            Next


            'reaching this point means the name is missing, set to false
            ' and pass it back


            IsNameMarked = False

            Exit Function

ErrorHandler:
            IsNameMarked = False
        End Function

        ''' <summary>
        ''' Sets IsMarked on the first matching entry and does nothing when the name is not listed.
        ''' </summary>
        Public Sub MarkNameAsMarked(ByVal TheName As String)

            On Error GoTo ErrorHandler

            Dim lc As Integer

            For lc = 1 To SheetNameEntryCount
                If UCase(SheetNameEntries(lc).Name) = UCase(TheName) Then
                    SheetNameEntries(lc).IsMarked = True
                    Exit Sub
                End If
            Next


            Exit Sub

ErrorHandler:
            If ExcelReport.ShowErrors Then
                MsgBox(StringTable.GetString(25586), MsgBoxStyle.Critical, StringTable.GetString(1182))
            End If
        End Sub

        ''' <summary>
        ''' The name sits between two string-table texts in an information box.
        ''' </summary>
        Public Sub ShowCompletionMessage(ByVal TheName As String)
            MsgBox(StringTable.GetString(25618) & TheName & StringTable.GetString(25656), MsgBoxStyle.Information, StringTable.GetString(1182))
        End Sub

        ''' <summary>
        ''' One entry per workbook name, holding two separate flags that the lookup helpers read and
        ''' set by case-insensitive name.
        ''' </summary>
        Public Structure SheetNameEntry
            Dim Index As Integer
            Dim Name As String 'range name
            ''' <summary>
            ''' Set by MarkNameWritten after WriteOutputColumn defines the name, and read by
            ''' IsNameWritten.
            ''' </summary>
            Dim IsWritten As Boolean
            ''' <summary>
            ''' Set by MarkNameAsMarked and read by IsNameMarked, independently of IsWritten.
            ''' </summary>
            Dim IsMarked As Boolean
        End Structure

        ''' <summary>
        ''' BaseProbabilities and Rates are indexed 0..MaxAge. Rates is used only by Method 1;
        ''' MinYear, MaxYear and RateMatrix(age, year) only by Method 2. A RoundDigits of 13 or
        ''' more disables rounding.
        ''' </summary>
        Public Structure DecrementInput
            ''' <summary>
            ''' ComputeSurvivalProbabilities acts only on 1 and 2; any other value leaves its output
            ''' array untouched.
            ''' </summary>
            Dim Method As Integer
            Dim BaseYear As Integer
            Dim ProjYear As Integer
            Dim BaseProbabilities() As Double
            ''' <summary>
            ''' The upper bound of the output array. BaseProbabilities, Rates and the rows of
            ''' RateMatrix must reach it, or the index error is sent to the error handler.
            ''' </summary>
            Dim MaxAge As Integer
            Dim Rates() As Double
            Dim MinYear As Integer
            Dim MaxYear As Integer
            Dim RoundDigits As Integer
            Dim RateMatrix(,) As Double
        End Structure
    End Module
End Namespace
