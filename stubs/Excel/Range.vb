' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' What Item(n) and Count mean for a range: cells, rows or columns (as after .Cells, .Rows, .Columns).
    Friend Enum RangeKind
        Cells
        Rows
        Columns
    End Enum

    ' A rectangle of cells on a worksheet. Ranges are fixed once made. Property reads on a block
    ' (formats, Text, formulas) report the top-left cell.
    Public Class Range
        Implements IEnumerable

        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Friend ReadOnly Kind As RangeKind

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As RangeKind = RangeKind.Cells)
            If r1 < 1 OrElse c1 < 1 OrElse r2 > MaxRows OrElse c2 > MaxCols OrElse r1 > r2 OrElse c1 > c2 Then Throw Fail("Range outside the sheet")
            Me.Sheet = sheet
            Me.R1 = r1
            Me.C1 = c1
            Me.R2 = r2
            Me.C2 = c2
            Me.Kind = kind
        End Sub

        Private Function Cell(r As Integer, c As Integer) As Range
            Return New Range(Sheet, r, c, r, c)
        End Function

        ' ---- Shape ----

        ' (r, c): the cell at row r, column c counted from this range's top-left (so ws.Cells(r, c)
        ' is absolute). (n): the nth cell row by row, or the nth row / column on a Rows / Columns range.
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return ItemRange(RowIndex, ColumnIndex)
            End Get
            Set(value As Object)
                ItemRange(RowIndex, ColumnIndex).Value = value
            End Set
        End Property

        Private Function ItemRange(rowIndex As Object, columnIndex As Object) As Range
            Dim n As Integer = CInt(rowIndex)
            If Not IsOmitted(columnIndex) Then Return Cell(R1 + n - 1, C1 + CInt(columnIndex) - 1)
            Select Case Kind
                Case RangeKind.Rows
                    Return New Range(Sheet, R1 + n - 1, C1, R1 + n - 1, C2, RangeKind.Rows)
                Case RangeKind.Columns
                    Return New Range(Sheet, R1, C1 + n - 1, R2, C1 + n - 1, RangeKind.Columns)
                Case Else
                    Dim w As Integer = C2 - C1 + 1
                    Return Cell(R1 + (n - 1) \ w, C1 + (n - 1) Mod w)
            End Select
        End Function

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, RangeKind.Cells)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, RangeKind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, RangeKind.Columns)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(Sheet, 1, C1, MaxRows, C2, RangeKind.Columns)
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(Sheet, R1, 1, R2, MaxCols, RangeKind.Rows)
            End Get
        End Property

        ' Cells, rows or columns, by how the range was reached. (A whole sheet's cell count does not
        ' fit an Integer; that throws, as Count does in Excel.)
        Public ReadOnly Property Count As Integer
            Get
                Select Case Kind
                    Case RangeKind.Rows : Return R2 - R1 + 1
                    Case RangeKind.Columns : Return C2 - C1 + 1
                End Select
                Return CInt(CLng(R2 - R1 + 1) * (C2 - C1 + 1))
            End Get
        End Property

        Public ReadOnly Property Offset(RowOffset As Object, ColumnOffset As Object) As Range
            Get
                Return New Range(Sheet, R1 + CInt(RowOffset), C1 + CInt(ColumnOffset), R2 + CInt(RowOffset), C2 + CInt(ColumnOffset))
            End Get
        End Property

        Public ReadOnly Property Resize(RowSize As Object, ColumnSize As Object) As Range
            Get
                Return New Range(Sheet, R1, C1, R1 + CInt(RowSize) - 1, C1 + CInt(ColumnSize) - 1)
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return C1
            End Get
        End Property

        ' "$B$2", "$B$2:$C$5".
        Public ReadOnly Property Address As String
            Get
                Return A1Address(R1, C1, R2, C2)
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return Sheet
            End Get
        End Property

        ' Cells row by row.
        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    Yield Cell(r, c)
                Next
            Next
        End Function

        ' ---- Contents ----

        ' One cell: the value (Nothing when empty, numbers as Double, errors as ErrorWrapper).
        ' Several cells: a 1-based Object(,). Setting: a scalar goes to every cell; a 2-D array (any
        ' lower bounds) fills the block from its first element, a one-row / one-column array repeats,
        ' cells beyond a larger array get #N/A. "=..." text is stored as an A1 formula.
        Public Property Value As Object
            Get
                If R1 = R2 AndAlso C1 = C2 Then Return Sheet.GetValue(R1, C1)
                Dim a As Object(,) = DirectCast(Array.CreateInstance(GetType(Object), New Integer() {R2 - R1 + 1, C2 - C1 + 1}, New Integer() {1, 1}), Object(,))
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        a(r - R1 + 1, c - C1 + 1) = Sheet.GetValue(r, c)
                    Next
                Next
                Return a
            End Get
            Set(value As Object)
                Assign(value, False)
            End Set
        End Property

        ' Displayed text of the top-left cell (errors as #N/A, #VALUE!, ...).
        Public ReadOnly Property Text As Object
            Get
                Return Sheet.GetText(R1, C1)
            End Get
        End Property

        ' A1 formula text of the top-left cell as set. A formula set in R1C1 reads back with its
        ' references rewritten to A1; constants read back as their text.
        Public Property Formula As Object
            Get
                Return Sheet.GetFormula(R1, C1, False)
            End Get
            Set(value As Object)
                Assign(value, False)
            End Set
        End Property

        ' R1C1 formula text of the top-left cell as set (a formula set in A1 reads back rewritten to R1C1).
        Public Property FormulaR1C1 As Object
            Get
                Return Sheet.GetFormula(R1, C1, True)
            End Get
            Set(value As Object)
                Assign(value, True)
            End Set
        End Property

        Private Sub Assign(value As Object, r1c1 As Boolean)
            Sheet.CheckContents(R1, C1, R2, C2)
            Dim arr As Array = TryCast(value, Array)
            Dim s As String = TryCast(value, String)
            If arr IsNot Nothing AndAlso arr.Rank <= 2 Then
                Dim rows As Integer = If(arr.Rank = 1, 1, arr.GetLength(0)), cols As Integer = arr.GetLength(arr.Rank - 1)
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        Dim i As Integer = If(rows = 1, 0, r - R1), j As Integer = If(cols = 1, 0, c - C1)
                        Dim v As Object = New Runtime.InteropServices.ErrorWrapper(ErrNA)
                        If i < rows AndAlso j < cols Then
                            v = If(arr.Rank = 1, arr.GetValue(arr.GetLowerBound(0) + j), arr.GetValue(arr.GetLowerBound(0) + i, arr.GetLowerBound(1) + j))
                        End If
                        Sheet.PutInput(r, c, v, r1c1)
                    Next
                Next
            ElseIf value Is Nothing OrElse (s IsNot Nothing AndAlso s.Length = 0) Then
                Sheet.ClearContents(R1, C1, R2, C2)
            Else
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        Sheet.PutInput(r, c, value, r1c1)
                    Next
                Next
            End If
        End Sub

        ' Contents, formulas and formats (merges too).
        Public Sub Clear()
            Sheet.CheckContents(R1, C1, R2, C2)
            Sheet.CheckFormatting()
            Sheet.ClearContents(R1, C1, R2, C2)
            Sheet.ClearFormats(R1, C1, R2, C2)
        End Sub

        ' Evaluates the formula cells of this range (see XlCalc).
        Public Sub Calculate()
            Sheet.CalculateArea(R1, C1, R2, C2)
        End Sub

        ' ---- Selection and clipboard ----

        ' Puts this range on the application clipboard (see Worksheet.Paste).
        Public Sub Copy()
            Sheet.Book.App.Clipboard = Me
        End Sub

        ' The sheet must be the active sheet (as in Excel).
        Public Sub [Select]()
            If Sheet.Book.App.ActiveSheet IsNot Sheet Then Throw Fail("Select method of Range class")
            Sheet.SelectionRange = Me
            Sheet.ActiveCellRange = Cell(R1, C1)
        End Sub

        ' ---- Layout and formats ----

        Public Sub Merge()
            Sheet.Merge(R1, C1, R2, C2)
        End Sub

        ' On columns (ws.Columns(n), EntireColumn, rng.Columns) fits the widths to the text of the
        ' range's rows; on rows (EntireRow, rng.Rows) fits the heights. See Worksheet.Fit.
        Public Sub AutoFit()
            If Kind = RangeKind.Cells Then Throw Fail("AutoFit method of Range class")
            Sheet.CheckFormatting()
            Sheet.Fit(Kind = RangeKind.Rows, R1, C1, R2, C2)
        End Sub

        ' Width of the first column (standard 8.43).
        Public Property ColumnWidth As Object
            Get
                Return Sheet.Size(False, C1)
            End Get
            Set(value As Object)
                Sheet.SetSize(False, C1, C2, CDbl(value))
            End Set
        End Property

        ' Height of the first row in points (standard 15).
        Public Property RowHeight As Object
            Get
                Return Sheet.Size(True, R1)
            End Get
            Set(value As Object)
                Sheet.SetSize(True, R1, R2, CDbl(value))
            End Set
        End Property

        Friend Sub SetFormat(formatKey As String, value As Object)
            Sheet.CheckFormatting()
            Sheet.AddLayer(R1, C1, R2, C2, formatKey, value)
        End Sub

        Public Property NumberFormat As Object
            Get
                Return Sheet.GetFormat(R1, C1, "NumberFormat")
            End Get
            Set(value As Object)
                SetFormat("NumberFormat", CStr(value))
            End Set
        End Property

        ' The settings below are only set by the project; they are stored as formats (AutoFit reads
        ' Orientation, protection reads Locked: default True, it matters once the sheet is protected).
        Public WriteOnly Property HorizontalAlignment As Object
            Set(value As Object)
                SetFormat("HorizontalAlignment", CInt(value))
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As Object
            Set(value As Object)
                SetFormat("VerticalAlignment", CInt(value))
            End Set
        End Property

        Public WriteOnly Property Orientation As Object
            Set(value As Object)
                SetFormat("Orientation", CInt(value))
            End Set
        End Property

        Public WriteOnly Property Locked As Object
            Set(value As Object)
                SetFormat("Locked", CBool(value))
            End Set
        End Property

        Public ReadOnly Property Font As RangeFormat
            Get
                Return New RangeFormat(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As RangeFormat
            Get
                Return New RangeFormat(Me)
            End Get
        End Property

        Public ReadOnly Property Borders(Index As XlBordersIndex) As RangeFormat
            Get
                Return New RangeFormat(Me)
            End Get
        End Property

    End Class

End Namespace
