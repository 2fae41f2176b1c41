' Loads rate curves and cash-flow point lists from Excel inputs, and offers annuity and discount
' factors plus simple bound checks. TryLoadCurve accepts a table name (a string or one cell), a
' two-column rate range, or a six-cell parameter block. For the block it pairs a base table with
' an improvement table, looking each up first in the shared Records, PrimaryHeaders or
' SecondaryHeaders collections and then as a workbook named range. It then trims trailing
' non-positive rates, shifts by the age offset and, for method 0, projects the result.
' TryLoadPoints builds a 1-based Point2D list whose last X is 999, and InsertPoint caps the X
' values so they add up to a total.
Imports TextTransforms.TextUtilities
Imports ExcelMortality.MortalityModule
Imports App.Runtime.GlobalState
Imports ActuarialWorkbook.ExcelReportWriter

Namespace SpreadsheetCurves
''' <summary>
''' The attribute names the provider that LicenseManager.Validate consults in the module's Sub New.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(LicenseHost.AppLicenseProvider))>
Module CurveSheetReader

    ''' <summary>
    ''' Returns True only by reaching Return True. Any failed check or runtime error jumps to L2 and
    ''' falls off the end, so the result is False, and the ByRef outputs may be partly filled.
    ''' Method stays -1 unless a parameter block was parsed.
    ''' </summary>
    Public Function TryLoadCurve(ByVal source As Object, ByVal shift As Integer, ByRef maxIndex As Integer, ByRef values As Double(), ByRef input As DecrementInput) As Boolean

        Dim ageHigh As Integer
        Dim colLow As Integer
        Dim colHigh As Integer
        On Error GoTo L2
        input.Method = -1
        Dim sourceType As String
        Dim tableIndex As Integer
        Dim rng As Excel.Range
        Dim cellValue As Object
        Dim cellText As String
        Dim i As Integer
        Dim baseName As String = ""
        Dim improvementName As String = ""

        rng = Nothing
        ' An age shift with a magnitude above 25 is rejected before any input is read.
        If Math.Abs(shift) > 25 Then GoTo L2
        ' TypeName gives the runtime type name, and upper-casing it lets the tests below match
        ' "String" and "Range" in any case.
        sourceType = UCase(TypeName(source))
        Dim sourceRange As Excel.Range
        Dim ageLow As Integer
        Dim yearSpan As Integer
        Dim rowKey As Integer
        Dim colKey As Integer
        Dim j As Integer
        Dim rowCount As Long
        Dim colCount As Long
        Dim mode As Integer
        Dim trimCount As Integer
        Dim rate As Double
        Dim grid(,) As Object

        If sourceType = "STRING" Then
            mode = 1
        ElseIf sourceType = "RANGE" Then
            rng = source
            rowCount = rng.Rows.Count
            colCount = rng.Columns.Count
            ' The shape picks the mode. A 1×1 cell is a table name, exactly two columns is a rate
            ' table, and six cells in one row or column is a parameter block. Any other shape
            ' fails. A 1×2 range matches the two-column test first.
            If rowCount = 1 And colCount = 1 Then
                mode = 1
            ElseIf colCount = 2 Then
                mode = 2
            ElseIf (rowCount = 6 And colCount = 1) Or (rowCount = 1 And colCount = 6) Then
                Dim isVertical As Boolean
                ' For a vertical block the k-th parameter is read from Cells(k, 1), and for a
                ' horizontal block from Cells(1, k).
                isVertical = (rowCount = 6 And colCount = 1)
                ' The parameter block holds, in order: method, base table name, improvement name,
                ' base year, projection year and rounding digits. Both years must lie from 1900 to
                ' 2300, with ProjYear no earlier than BaseYear.
                mode = 3
                sourceRange = source
                cellText = sourceRange.Cells(1, 1).Value
                If Not IsWholeNumber(cellText) Then GoTo L2
                ' Method 2 later uses an age-by-year matrix (RateMatrix), while methods 0 and 1
                ' use one rate per age (Rates).
                input.Method = CInt(cellText)
                If input.Method <> 0 And input.Method <> 1 And input.Method <> 2 Then GoTo L2

                If isVertical Then
                    cellText = sourceRange.Cells(2, 1).Value
                Else
                    cellText = sourceRange.Cells(1, 2).Value
                End If

                baseName = Trim(cellText)
                If Len(baseName) <= 0 Then GoTo L2

                If isVertical Then
                    cellText = sourceRange.Cells(3, 1).Value
                Else
                    cellText = sourceRange.Cells(1, 3).Value
                End If

                improvementName = Trim(cellText)
                If Len(improvementName) <= 0 Then GoTo L2
                If isVertical Then
                    cellText = sourceRange.Cells(4, 1).Value
                Else
                    cellText = sourceRange.Cells(1, 4).Value
                End If

                If Not IsWholeNumber(cellText) Then GoTo L2
                input.BaseYear = CInt(cellText)
                If input.BaseYear < 1900 Or input.BaseYear > 2300 Then GoTo L2

                If isVertical Then
                    cellText = sourceRange.Cells(5, 1).Value
                Else
                    cellText = sourceRange.Cells(1, 5).Value
                End If

                If Not IsWholeNumber(cellText) Then GoTo L2
                input.ProjYear = CInt(cellText)
                If input.ProjYear < 1900 Or input.ProjYear > 2300 Or input.ProjYear < input.BaseYear Then GoTo L2

                If isVertical Then
                    cellText = sourceRange.Cells(6, 1).Value
                Else
                    cellText = sourceRange.Cells(1, 6).Value
                End If

                If Not IsWholeNumber(cellText) Then GoTo L2
                input.RoundDigits = CInt(cellText)
                ' Values of 13 or more are accepted but turn off rounding further down.
                If input.RoundDigits < 3 Then GoTo L2

            Else
                GoTo L2
            End If

        Else
            GoTo L2
        End If

        If mode = 1 Then
            If sourceType = "STRING" Then
                cellText = CStr(source)
            Else
                rng = source
                cellText = rng.Cells(1, 1).Value
            End If

            ' FindTableIndex returns 0 when no name matches, which fails the load here.
            tableIndex = FindTableIndex(cellText)
            If tableIndex <= 0 Then GoTo L2
            ' Entries below MinAge keep their default value.
            i = Records(tableIndex).MinAge
            maxIndex = Records(tableIndex).MaxAge
            ' ReDim starts every entry at 0, so indexes 0 through maxIndex exist even when MinAge
            ' is above 0.
            ReDim values(maxIndex)
            For i = i To maxIndex
                values(i) = Records(tableIndex).Rates(i)
            Next i
        ElseIf mode = 2 Then
            rng = source
            ' The two-column range is passed to ReadRateTable along with maxIndex and values, and
            ' a False result fails the load.
            If Not ReadRateTable(rng, maxIndex, values, True) Then GoTo L2
        ElseIf mode = 3 Then
            sourceRange = source
            ' A name missing from Records is looked up as a named range in the workbook.
            ' Parent.Parent of the block's range is its workbook in the Excel object model.
            tableIndex = FindTableIndex(baseName)
            If tableIndex > 0 Then
                i = Records(tableIndex).MinAge
                input.MaxAge = Records(tableIndex).MaxAge
                maxIndex = input.MaxAge
                ReDim input.BaseProbabilities(maxIndex)
                For i = i To maxIndex
                    input.BaseProbabilities(i) = Records(tableIndex).Rates(i)
                Next i
            Else
                If Not TryGetNamedRange(sourceRange.Parent.Parent, baseName, rng) Then GoTo L2
                If Not ReadRateTable(rng, input.MaxAge, input.BaseProbabilities, True) Then GoTo L2
                maxIndex = input.MaxAge
            End If

            If input.Method = 2 Then
                ' Method 2 searches SecondaryHeaders, and the other methods search PrimaryHeaders.
                tableIndex = FindSecondaryHeaderIndex(improvementName)
            Else
                tableIndex = FindPrimaryHeaderIndex(improvementName)
            End If

            If tableIndex > 0 Then
                If input.Method = 2 Then
                    ageLow = SecondaryHeaders(tableIndex).MinAge
                    ageHigh = SecondaryHeaders(tableIndex).MaxAge
                    colLow = SecondaryHeaders(tableIndex).MinYear
                    colHigh = SecondaryHeaders(tableIndex).MaxYear
                    ' The matrix is sized from 0 so it can be indexed by real age and calendar
                    ' year. Rows below ageLow and columns below colLow stay zero.
                    ReDim input.RateMatrix(ageHigh, colHigh)
                    For i = ageLow To ageHigh
                        For j = colLow To colHigh
                            input.RateMatrix(i, j) = SecondaryHeaders(tableIndex).Matrix(i, j)
                        Next j
                    Next i
                    input.MinYear = colLow
                    input.MaxYear = colHigh

                Else
                    ageLow = PrimaryHeaders(tableIndex).MinAge
                    ageHigh = PrimaryHeaders(tableIndex).MaxAge
                    ReDim input.Rates(ageHigh)
                    For i = ageLow To ageHigh
                        input.Rates(i) = PrimaryHeaders(tableIndex).Rates(i)
                    Next i
                End If

            Else
                If Not TryGetNamedRange(sourceRange.Parent.Parent, improvementName, rng) Then GoTo L2
                If input.Method = 2 Then
                    rowCount = rng.Rows.Count
                    colCount = rng.Columns.Count
                    ' The sheet layout is years across row 1 from column 2 and ages down column 1
                    ' from row 2, with the top-left cell ignored. At least one data row and one
                    ' data column beyond the headers are needed.
                    If rowCount < 3 Or colCount < 3 Then GoTo L2
                    ' All cells are copied into grid once, and the later passes read the array
                    ' instead of the range.
                    ReDim grid(rowCount, colCount)
                    For i = 1 To rowCount
                        For j = 1 To colCount
                            grid(i, j) = rng.Cells(i, j).Value
                        Next j
                    Next i
                    ' The starting values lie just outside 0–200, so the first valid age replaces
                    ' both. The years do the same with 1899 and 2301 against 1900–2300.
                    ageHigh = -1
                    ageLow = 201
                    For i = 2 To rowCount
                        cellValue = grid(i, 1)
                        If Not IsNumeric(cellValue) Then GoTo L2
                        rowKey = cellValue
                        If rowKey < 0 Or rowKey > 200 Then GoTo L2
                        ageHigh = Max(ageHigh, rowKey)
                        ageLow = Min(ageLow, rowKey)
                    Next i
                    colHigh = 1899
                    colLow = 2301
                    For j = 2 To colCount
                        cellValue = grid(1, j)
                        If Not IsNumeric(cellValue) Then GoTo L2
                        colKey = cellValue
                        If colKey < 1900 Or colKey > 2300 Then GoTo L2
                        colHigh = Max(colHigh, colKey)
                        colLow = Min(colLow, colKey)
                    Next j
                    ' For example, ages 40–60 and years 2020–2025 give RateMatrix(60, 2025),
                    ' filled only at the listed pairs. A repeated age or year lets the later cell
                    ' overwrite the earlier one.
                    ReDim input.RateMatrix(ageHigh, colHigh)
                    For i = 2 To rowCount
                        For j = 2 To colCount
                            rowKey = grid(i, 1)
                            colKey = grid(1, j)
                            ' An empty data cell converts to 0, and text that is not numeric
                            ' raises a conversion error, which fails the load.
                            rate = grid(i, j)
                            input.RateMatrix(rowKey, colKey) = rate
                        Next j
                    Next i
                    ' MinYear holds the lowest year and MaxYear the highest year, and the
                    ' shift code reads the year bounds back from them.
                    input.MinYear = colLow
                    input.MaxYear = colHigh
                Else
                    ' The improvement vector's top age comes back in ageHigh, which the shift and
                    ' widening steps below depend on.
                    If Not ReadRateTable(rng, ageHigh, input.Rates, False) Then GoTo L2
                End If
            End If
        Else
            GoTo L2
        End If

        If mode = 3 Then
            ' Zero or negative probabilities at the top are dropped. For example, MaxAge 120 with
            ' ages 116–120 at 0 gives trimCount 5 and MaxAge 115.
            trimCount = 0
            For i = input.MaxAge To 0 Step -1
                If input.BaseProbabilities(i) <= 0 Then
                    trimCount = trimCount + 1
                Else
                    Exit For
                End If
            Next i
            If trimCount > 0 Then
                input.MaxAge = input.MaxAge - trimCount
                ReDim Preserve input.BaseProbabilities(input.MaxAge)
                maxIndex = input.MaxAge
            End If

            ' maxIndex is reloaded from input.MaxAge after ShiftSeries, so it follows whatever
            ' bound the shift leaves.
            ShiftSeries(input.BaseProbabilities, shift, input.MaxAge, True)
            maxIndex = input.MaxAge

            If input.Method = 2 Then
                ' For a positive shift, row i takes row i + shift, and the top shift rows repeat
                ' row ageHigh. The loop runs upward, so each source row is read before it is
                ' overwritten. For example, shift 2 with ageHigh 100 moves rows 2–100 into 0–98
                ' and copies row 100 into 99 and 100.
                If shift > 0 Then
                    For i = 0 To ageHigh - shift
                        For j = colLow To colHigh
                            input.RateMatrix(i, j) = input.RateMatrix(i + shift, j)
                        Next j
                    Next i

                    For i = ageHigh - shift + 1 To ageHigh
                        For j = colLow To colHigh
                            input.RateMatrix(i, j) = input.RateMatrix(ageHigh, j)
                        Next j
                    Next i
                ElseIf shift < 0 Then
                    ' For a negative shift the matrix gains |shift| rows. It is copied to grid
                    ' first, because ReDim without Preserve clears it, and Preserve can change
                    ' only the last dimension. For example, shift -3 with ageHigh 100 gives
                    ' ageHigh 103: rows 3–103 take old rows 0–100, and rows 0–2 repeat old row 0.
                    colLow = input.MinYear
                    colHigh = input.MaxYear
                    ReDim grid(ageHigh, colHigh)
                    For i = 0 To ageHigh
                        For j = colLow To colHigh
                            grid(i, j) = input.RateMatrix(i, j)
                        Next j
                    Next i
                    ageHigh = ageHigh - shift
                    ReDim input.RateMatrix(ageHigh, colHigh)
                    For i = ageHigh To 0 - shift Step -1
                        For j = colLow To colHigh
                            input.RateMatrix(i, j) = grid(i + shift, j)
                        Next j
                    Next i
                    For i = 0 - shift - 1 To 0 Step -1
                        For j = colLow To colHigh
                            input.RateMatrix(i, j) = grid(0, j)
                        Next j
                    Next i
                End If
            Else
                ' Methods 0 and 1 shift the rate vector with the same offset, bounded by ageHigh.
                ShiftSeries(input.Rates, shift, ageHigh, False)
            End If

            ' When the base curve reaches past the improvement table, the table is widened to
            ' MaxAge, and the new ages get zero improvement. The matrix goes through grid for the
            ' same first-dimension reason as above, while the vector can use ReDim Preserve.
            If input.MaxAge > ageHigh Then
                If input.Method = 2 Then
                    colLow = input.MinYear
                    colHigh = input.MaxYear
                    ReDim grid(ageHigh, colHigh)
                    For i = 0 To ageHigh
                        For j = colLow To colHigh
                            grid(i, j) = input.RateMatrix(i, j)
                        Next j
                    Next i
                    rowKey = ageHigh
                    ageHigh = input.MaxAge
                    ReDim input.RateMatrix(ageHigh, colHigh)
                    For i = 0 To rowKey
                        For j = colLow To colHigh
                            input.RateMatrix(i, j) = grid(i, j)
                        Next j
                    Next i
                Else
                    ageHigh = input.MaxAge
                    ReDim Preserve input.Rates(ageHigh)
                End If
            End If

            ' Only method 0 fills values here. For methods 1 and 2 the combined data are returned
            ' in input, and values is left as passed in.
            If input.Method = 0 Then
                yearSpan = input.ProjYear - input.BaseYear
                ReDim values(maxIndex)
                For i = 0 To maxIndex
                    If input.BaseProbabilities(i) >= 1 Then
                        values(i) = input.BaseProbabilities(i)
                    Else
                        ' This applies improvement over ProjYear - BaseYear years. For example, q
                        ' 0.01, rate 0.02, BaseYear 2020 and ProjYear 2030 give 0.01 * 0.98^10 =
                        ' 0.0081707. Probabilities of 1 or more are kept as they are.
                        values(i) = input.BaseProbabilities(i) * (1 - input.Rates(i)) ^ yearSpan
                    End If
                Next i
                ' For example, RoundDigits 6 turns 0.008170728 into 0.008171.
                If input.RoundDigits < 13 Then
                    For i = 0 To maxIndex
                        values(i) = Math.Round(values(i), input.RoundDigits)
                    Next i
                End If
            End If

        Else
            ' Single tables and two-column ranges are trimmed and shifted directly in values, and
            ' input holds only Method -1.
            trimCount = 0
            For i = maxIndex To 0 Step -1
                If values(i) <= 0 Then
                    trimCount = trimCount + 1
                Else
                    Exit For
                End If
            Next i
            If trimCount > 0 Then
                maxIndex = maxIndex - trimCount
                ReDim Preserve values(maxIndex)
            End If
            ShiftSeries(values, shift, maxIndex, True)
        End If
        Return True
L2:
    End Function


    ''' <summary>
    ''' Case-insensitive linear search of Records from 1 to RecordCount. The first match wins, and
    ''' no match or an error gives the default 0.
    ''' </summary>
    Public Function FindTableIndex(ByVal name As String) As Integer
        On Error GoTo L0
        Dim i As Integer
        For i = 1 To RecordCount
            If UCase(name) = UCase(Records(i).Name) Then
                Return i
            End If
        Next i

L0:
    End Function


    ''' <summary>
    ''' Kind 0 is one value. Kinds 1 and 2 are two-column ranges of X, Y rows, and kind 2 also
    ''' rejects any negative X. Points run from 1 to count. negativeIndex is the only row allowed a
    ''' negative X, and it is not reset for kind 0.
    ''' </summary>
    Public Function TryLoadPoints(ByVal kind As Integer, ByVal source As Object, ByRef points() As Point2D, ByRef count As Long, ByRef negativeIndex As Integer) As Boolean
        On Error GoTo L2
        Dim sourceType As String
        Dim i As Integer
        Dim data(,) As Double = Nothing

        If kind = 0 Or kind = 1 Or kind = 2 Then
        Else
            GoTo L2
        End If

        sourceType = UCase(TypeName(source))
        Dim rng As Excel.Range
        If sourceType = "RANGE" Then rng = source

        If kind = 0 Then
            count = 1
            ' An INVTERM object or a single row or column range is accepted. Only the range's
            ' first cell is read, and count stays 1.
            If sourceType = "INVTERM" Then
            ElseIf sourceType = "RANGE" Then
                rng = source
                If rng.Rows.Count <> 1 And rng.Columns.Count <> 1 Then GoTo L2
            Else
                GoTo L2
            End If

        Else
            If sourceType <> "RANGE" Then GoTo L2
            rng = source
            If rng.Columns.Count <> 2 Then GoTo L2
            count = rng.Rows.Count
            ReDim data(count, 2)
            For i = 1 To count
                data(i, 1) = rng.Cells(i, 1).Value
                data(i, 2) = rng.Cells(i, 2).Value
            Next i
            negativeIndex = 0
            For i = 1 To count
                If Not IsNumeric(data(i, 1)) Or Not IsNumeric(data(i, 2)) Then GoTo L2
                If data(i, 1) < 0 Then
                    ' A second negative X anywhere fails the load.
                    If negativeIndex > 0 Then GoTo L2
                    negativeIndex = i
                End If
            Next i
            If kind = 2 And negativeIndex > 0 Then GoTo L2
        End If

        If kind = 0 Then
            ReDim points(count)
            If sourceType = "RANGE" Then
                rng = source
                For i = 1 To count
                    ' Kind-0 points get X = 999, the same value written into the last point below.
                    points(i).X = 999
                    points(i).Y = rng.Cells(1, 1).Value
                Next i
            Else
                For i = 1 To count
                    points(i).X = 999
                    points(i).Y = source
                Next i
            End If
        Else
            ReDim points(count)
            For i = 1 To count
                points(i).X = data(i, 1)
                points(i).Y = data(i, 2)
            Next i
        End If

        ' The last point's X is overwritten with 999 whatever the source row held.
        points(count).X = 999
        Return True
L2:
    End Function


    ''' <summary>
    ''' Copies points 1 to count, sets the point at position to X = 999, then caps X values so their
    ''' running sum never exceeds total. If position equals count, a point with X 999 and the
    ''' previous Y is appended first. For example, X = 5, 10, 999 with total 12 and position 3 gives
    ''' 5, 7, 0, 999. A position of 0 or less returns a plain copy. A position past count raises an
    ''' index error, and the handler returns one point with X 999 and Y 0.
    ''' </summary>
    Public Sub InsertPoint(ByVal source() As Point2D, ByVal count As Long, ByVal position As Integer, ByVal total As Double, ByRef result() As Point2D, ByRef resultCount As Long)

        On Error GoTo L0
        resultCount = count
        ReDim result(resultCount)
        Dim i As Integer
        Dim used As Double
        Dim current As Double
        For i = 1 To resultCount
            result(i) = source(i)
        Next i
        If position <= 0 Then Exit Sub

        If position = resultCount Then
            resultCount = resultCount + 1
            ReDim Preserve result(resultCount)
            result(resultCount).X = 999
            result(resultCount).Y = result(resultCount - 1).Y
        End If

        result(position).X = 999
        used = 0
        For i = 1 To position
            current = result(i).X
            result(i).X = Min(current, total - used)
            used = used + result(i).X
        Next i
        Exit Sub

L0:
        resultCount = 1
        ReDim result(resultCount)
        result(1).Y = 0
        result(1).X = 999
    End Sub


    ''' <summary>
    ''' The rounded count of periods is n = term × frequency. The per-period discount is v = 1 / (1
    ''' + j/m), where j = m((1+i)^(1/m) − 1) and m is the frequency. The result is (1 − v^n) divided
    ''' by d = m(1 − (1+i)^(−1/m)) for "BEGIN" in any case, and by j otherwise. For example, term
    ''' 10, rate 0.05 and frequency 1 give 7.72173, or 8.10782 with "BEGIN". A zero rate returns n /
    ''' m.
    ''' </summary>
    Public Function CalculateAnnuityFactor(ByVal term As Double, ByVal rate As Double, ByVal frequency As Integer, ByVal timing As String) As Double

        On Error GoTo L0
        Dim periods As Double
        Dim nominalRate As Double
        Dim discountRate As Double
        Dim divisor As Double
        periods = RoundToPlaces(term * frequency, "? ???????", 0)
        If rate = 0 Then
            Return periods / frequency
        End If

        nominalRate = frequency * ((1 + rate) ^ (1 / frequency) - 1)
        discountRate = frequency * (1 - (1 + rate) ^ (-1 / frequency))
        If UCase(timing) = "BEGIN" Then
            divisor = discountRate
        Else
            divisor = nominalRate
        End If
        Return (1 - (1 / (1 + nominalRate / frequency)) ^ periods) / divisor
L0:
        Return "Error in program version 1.7.20"
    End Function


    ''' <summary>
    ''' Returns v^n with the same j and rounding as the annuity factor. Because (1 + j/m)^m = 1 + i,
    ''' term 10 at 5% gives 0.613913 at any frequency when term × frequency is whole.
    ''' </summary>
    Public Function CalculateDiscountFactor(ByVal term As Double, ByVal rate As Double, ByVal frequency As Integer) As Double

        On Error GoTo L0
        Dim periods As Double
        Dim nominalRate As Double
        periods = RoundToPlaces(term * frequency, "? ???????", 0)
        nominalRate = frequency * ((1 + rate) ^ (1 / frequency) - 1)
        Return (1 / (1 + nominalRate / frequency)) ^ periods
L0:
        Return "Error in program version 1.7.20"
    End Function


    ''' <summary>
    ''' The predicates below each compare one value with fixed bounds, and none has side effects.
    ''' </summary>
    Public Function IsAtLeastOne(ByVal value As Integer) As Boolean
        Return value >= 1
    End Function


    Public Function IsInRange(ByVal value As Integer, ByVal low As Integer, ByVal high As Integer) As Boolean
        Return low <= value And value <= high
    End Function


    Public Function IsNonNegativeValue(ByVal value As Double) As Boolean
        Return value >= 0
    End Function


    Public Function IsNonNegativeAmount(ByVal value As Double) As Boolean
        Return value >= 0
    End Function


    Public Function IsValidStartAge(ByVal value As Double) As Boolean
        Return value >= 0
    End Function


    Public Function IsNonNegativeCount(ByVal value As Integer) As Boolean
        Return value >= 0
    End Function


    Public Function IsWithinMaxTerm(ByVal value As Integer) As Boolean
        ' Accepts 0 through 200 inclusive.
        Return 0 <= value And value <= 200
    End Function


    ''' <summary>
    ''' The comparison is case-insensitive, because both sides of each test are upper-cased.
    ''' </summary>
    Public Function IsPaymentTimingName(ByVal value As String) As Boolean
        Return UCase(value) = "BEGIN" Or UCase(value) = "? ???????"
    End Function


    Public Function IsNonNegativeSpread(ByVal value As Double) As Boolean
        Return value >= 0
    End Function


    Public Function IsNonNegativeIndex(ByVal value As Integer) As Boolean
        Return value >= 0
    End Function


    Public Function IsNonNegativePeriod(ByVal value As Integer) As Boolean
        Return value >= 0
    End Function


    Public Function IsNonNegativeYield(ByVal value As Double) As Boolean
        Return value >= 0
    End Function


    ''' <summary>
    ''' A module's Sub New runs once before its first member is used. If the provider rejects the
    ''' module, Validate throws and no member of the module can be called.
    ''' </summary>
    Sub New()
        System.ComponentModel.LicenseManager.Validate(GetType(CurveSheetReader))
    End Sub

End Module
End Namespace
