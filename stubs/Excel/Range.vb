' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' What Item(n) and Count mean for a range: cells, rows or columns (as after .Cells, .Rows, .Columns).
    Friend Enum RangeKind
        Cells
        Rows
        Columns
    End Enum

    ' A rectangle of cells on a worksheet. Ranges are fixed once made. Property reads on a block
    ' (formats, Text) report the top-left cell.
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

        Private ReadOnly Property IsSingle As Boolean
            Get
                Return R1 = R2 AndAlso C1 = C2
            End Get
        End Property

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

        Public ReadOnly Property Offset(Optional RowOffset As Object = 0, Optional ColumnOffset As Object = 0) As Range
            Get
                Dim dr As Integer = If(IsOmitted(RowOffset), 0, CInt(RowOffset)), dc As Integer = If(IsOmitted(ColumnOffset), 0, CInt(ColumnOffset))
                Return New Range(Sheet, R1 + dr, C1 + dc, R2 + dr, C2 + dc)
            End Get
        End Property

        Public ReadOnly Property Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
            Get
                Dim h As Integer = If(IsOmitted(RowSize), R2 - R1 + 1, CInt(RowSize)), w As Integer = If(IsOmitted(ColumnSize), C2 - C1 + 1, CInt(ColumnSize))
                Return New Range(Sheet, R1, C1, R1 + h - 1, C1 + w - 1)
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

        ' "$B$2", "$B$2:$C$5" (absolute unless told otherwise).
        Public ReadOnly Property Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True) As String
            Get
                Return A1Address(R1, C1, R2, C2, IsOmitted(RowAbsolute) OrElse CBool(RowAbsolute), IsOmitted(ColumnAbsolute) OrElse CBool(ColumnAbsolute))
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return Sheet
            End Get
        End Property

        ' Cells row by row (or rows / columns on a Rows / Columns range).
        Public Iterator Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Select Case Kind
                Case RangeKind.Rows
                    For r As Integer = R1 To R2
                        Yield New Range(Sheet, r, C1, r, C2, RangeKind.Rows)
                    Next
                Case RangeKind.Columns
                    For c As Integer = C1 To C2
                        Yield New Range(Sheet, R1, c, R2, c, RangeKind.Columns)
                    Next
                Case Else
                    For r As Integer = R1 To R2
                        For c As Integer = C1 To C2
                            Yield Cell(r, c)
                        Next
                    Next
            End Select
        End Function

        ' ---- Contents ----

        ' One cell: the value (Nothing when empty, numbers as Double, errors as ErrorWrapper).
        ' Several cells: a 1-based Object(,). Setting: a scalar goes to every cell; a 2-D array (any
        ' lower bounds) fills the block from its first element, a one-row / one-column array repeats,
        ' cells beyond a larger array get #N/A. "=..." text is stored as an A1 formula.
        Public Property Value As Object
            Get
                If IsSingle Then Return Sheet.GetValue(R1, C1)
                Return Block(Function(r, c) Sheet.GetValue(r, c))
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

        ' A1 formula text as set. A formula set in R1C1 reads back with its references rewritten
        ' to A1; constants read back as their text.
        Public Property Formula As Object
            Get
                If IsSingle Then Return Sheet.GetFormula(R1, C1, False)
                Return Block(Function(r, c) Sheet.GetFormula(r, c, False))
            End Get
            Set(value As Object)
                Assign(value, False)
            End Set
        End Property

        ' R1C1 formula text as set (a formula set in A1 reads back rewritten to R1C1).
        Public Property FormulaR1C1 As Object
            Get
                If IsSingle Then Return Sheet.GetFormula(R1, C1, True)
                Return Block(Function(r, c) Sheet.GetFormula(r, c, True))
            End Get
            Set(value As Object)
                Assign(value, True)
            End Set
        End Property

        Private Function Block(read As Func(Of Integer, Integer, Object)) As Object(,)
            Dim a As Object(,) = DirectCast(Array.CreateInstance(GetType(Object), New Integer() {R2 - R1 + 1, C2 - C1 + 1}, New Integer() {1, 1}), Object(,))
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    a(r - R1 + 1, c - C1 + 1) = read(r, c)
                Next
            Next
            Return a
        End Function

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
            ElseIf s IsNot Nothing AndAlso s.Length > 1 AndAlso s(0) = "="c AndAlso Not r1c1 AndAlso Not IsSingle Then
                ' One A1 formula over a block is read relative to the top-left cell, as in Excel.
                Dim relative As String = ConvertFormula(s, R1, C1, True)
                For r As Integer = R1 To R2
                    For c As Integer = C1 To C2
                        Dim first As Boolean = r = R1 AndAlso c = C1
                        Sheet.PutInput(r, c, If(first, s, relative), Not first)
                    Next
                Next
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

        Public Sub ClearContents()
            Sheet.CheckContents(R1, C1, R2, C2)
            Sheet.ClearContents(R1, C1, R2, C2)
        End Sub

        ' Evaluates the formula cells of this range (see XlCalc).
        Public Sub Calculate()
            Sheet.CalculateArea(R1, C1, R2, C2)
        End Sub

        ' ---- Selection and clipboard ----

        ' Puts this range on the application clipboard, or copies it straight to Destination.
        Public Sub Copy(Optional Destination As Object = Nothing)
            If IsOmitted(Destination) Then
                Sheet.Book.App.Clipboard = Me
            Else
                Dim dest As Range = DirectCast(Destination, Range)
                dest.Sheet.PasteFrom(Me, dest)
            End If
        End Sub

        ' The sheet must be the active sheet (as in Excel).
        Public Sub [Select]()
            If Sheet.Book.App.ActiveSheet IsNot Sheet Then Throw Fail("Select method of Range class")
            Sheet.SelectionRange = Me
            Sheet.ActiveCellRange = Cell(R1, C1)
        End Sub

        ' Moves the active cell; inside the selection the selection stays, otherwise this range is selected.
        Public Sub Activate()
            If Sheet.Book.App.ActiveSheet IsNot Sheet Then Throw Fail("Activate method of Range class")
            Dim sel As Range = Sheet.SelectionRange
            If R1 < sel.R1 OrElse R1 > sel.R2 OrElse C1 < sel.C1 OrElse C1 > sel.C2 Then Sheet.SelectionRange = Me
            Sheet.ActiveCellRange = Cell(R1, C1)
        End Sub

        ' ---- Layout and formats ----

        Public Sub Merge()
            Sheet.Merge(R1, C1, R2, C2)
        End Sub

        ' On columns (ws.Columns(n), EntireColumn, rng.Columns) fits the widths to the text of the
        ' range's rows; on rows (EntireRow, rng.Rows) fits the heights. See _Worksheet.FitColumns.
        Public Sub AutoFit()
            Dim wholeColumns As Boolean = R1 = 1 AndAlso R2 = MaxRows, wholeRows As Boolean = C1 = 1 AndAlso C2 = MaxCols
            If Kind = RangeKind.Columns OrElse (Kind = RangeKind.Cells AndAlso wholeColumns) Then
                Sheet.CheckFormatting()
                Sheet.FitColumns(R1, C1, R2, C2)
            ElseIf Kind = RangeKind.Rows OrElse (Kind = RangeKind.Cells AndAlso wholeRows) Then
                Sheet.CheckFormatting()
                Sheet.FitRows(R1, C1, R2, C2)
            Else
                Throw Fail("AutoFit method of Range class")
            End If
        End Sub

        ' Width of the columns (standard 8.43); DBNull when they differ, as Excel gives Null.
        Public Property ColumnWidth As Object
            Get
                Dim w As Double = Sheet.ColWidth(C1)
                For c As Integer = C1 + 1 To C2
                    If Sheet.ColWidth(c) <> w Then Return DBNull.Value
                Next
                Return w
            End Get
            Set(value As Object)
                Sheet.SetColWidth(C1, C2, CDbl(value))
            End Set
        End Property

        ' Height of the rows in points (standard 15); DBNull when they differ.
        Public Property RowHeight As Object
            Get
                Dim h As Double = Sheet.RowHeight(R1)
                For r As Integer = R1 + 1 To R2
                    If Sheet.RowHeight(r) <> h Then Return DBNull.Value
                Next
                Return h
            End Get
            Set(value As Object)
                Sheet.SetRowHeight(R1, R2, CDbl(value))
            End Set
        End Property

        Friend Function GetFormat(formatKey As String) As Object
            Return Sheet.GetFormat(R1, C1, formatKey)
        End Function

        Friend Sub SetFormat(formatKey As String, value As Object)
            Sheet.CheckFormatting()
            Sheet.AddLayer(R1, C1, R2, C2, formatKey, value)
        End Sub

        Public Property NumberFormat As Object
            Get
                Return GetFormat("NumberFormat")
            End Get
            Set(value As Object)
                SetFormat("NumberFormat", CStr(value))
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return GetFormat("HorizontalAlignment")
            End Get
            Set(value As Object)
                SetFormat("HorizontalAlignment", CInt(value))
            End Set
        End Property

        Public Property VerticalAlignment As Object
            Get
                Return GetFormat("VerticalAlignment")
            End Get
            Set(value As Object)
                SetFormat("VerticalAlignment", CInt(value))
            End Set
        End Property

        Public Property Orientation As Object
            Get
                Return GetFormat("Orientation")
            End Get
            Set(value As Object)
                SetFormat("Orientation", CInt(value))
            End Set
        End Property

        ' Default True; matters only once the sheet is protected.
        Public Property Locked As Object
            Get
                Return GetFormat("Locked")
            End Get
            Set(value As Object)
                SetFormat("Locked", CBool(value))
            End Set
        End Property

        Public ReadOnly Property Font As RangeFont
            Get
                Return New RangeFont(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As RangeInterior
            Get
                Return New RangeInterior(Me)
            End Get
        End Property

        Public ReadOnly Property Borders As RangeBorders
            Get
                Return New RangeBorders(Me)
            End Get
        End Property

    End Class

End Namespace
