' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' What one cell holds: a constant value, or a formula (text as set, in A1 or R1C1 style) and
    ' its last calculated value.
    Friend Class CellData
        Public Value As Object
        Public Formula As String
        Public IsR1C1 As Boolean
    End Class

    ' One formatting assignment over a rectangle. Key Nothing means "all formats back to default".
    ' The last layer that covers a cell wins.
    Friend Class FormatLayer
        Public R1, C1, R2, C2 As Integer
        Public Key As String
        Public Value As Object
    End Class

    ' The project reaches a sheet through _Worksheet only to activate it.
    Public MustInherit Class _Worksheet
        Public MustOverride Sub Activate()
    End Class

    Public Class Worksheet
        Inherits _Worksheet

        Friend ReadOnly Book As Workbook
        Friend ReadOnly Store As New Dictionary(Of Long, CellData)
        Friend ReadOnly Layers As New List(Of FormatLayer)
        Friend ReadOnly Merges As New List(Of Integer())
        Private ReadOnly Widths As New Dictionary(Of Integer, Double)
        Private ReadOnly Heights As New Dictionary(Of Integer, Double)
        Private mProtectContents As Boolean
        Friend SelectionRange As Range
        Friend ActiveCellRange As Range

        Friend Sub New(book As Workbook, name As String)
            Me.Book = book
            Me.Name = name
            SelectionRange = New Range(Me, 1, 1, 1, 1)
            ActiveCellRange = SelectionRange
        End Sub

        ' ---- Public members ----

        ' "Sheet1", "Sheet2", ... unless renamed (the project renames a new sheet it made to a name
        ' no other sheet has).
        Public Property Name As String

        Public ReadOnly Property Parent As Object
            Get
                Return Book
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols, RangeKind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols, RangeKind.Columns)
            End Get
        End Property

        ' Cell1 / Cell2: Range objects or A1 text ("B2", "A1:B3", "$A$1", "Sheet1!A1"), or the name
        ' of a defined name of the workbook, on this sheet. The result spans both. Anything else
        ' (also a range of another sheet) throws.
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim a As Range = ToRange(Cell1)
                If IsOmitted(Cell2) Then Return a
                Dim b As Range = ToRange(Cell2)
                Return New Range(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2))
            End Get
        End Property

        ' The rectangle around all cells holding a value or formula (A1 when there are none).
        ' Formatting alone does not count here.
        Public ReadOnly Property UsedRange As Range
            Get
                If Store.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Dim r1 As Integer = MaxRows, c1 As Integer = MaxCols, r2 As Integer = 1, c2 As Integer = 1
                For Each k As Long In Store.Keys
                    r1 = Math.Min(r1, RowOf(k))
                    r2 = Math.Max(r2, RowOf(k))
                    c1 = Math.Min(c1, ColOf(k))
                    c2 = Math.Max(c2, ColOf(k))
                Next
                Return New Range(Me, r1, c1, r2, c2)
            End Get
        End Property

        Public Overrides Sub Activate()
            Book.Activate()
            Book.ActiveSheetObj = Me
        End Sub

        ' Pastes the range last copied (Range.Copy) at this sheet's selection, which then becomes the
        ' pasted area.
        Public Sub Paste()
            Dim source As Range = Book.App.Clipboard
            If source Is Nothing Then Throw Fail("Paste method of Worksheet class")
            SelectionRange = PasteFrom(source, SelectionRange)
        End Sub

        ' Contents (when omitted: True) makes ProtectContents True. After that, locked cells refuse
        ' new contents and the sheet refuses formatting. The password is not kept (no Unprotect).
        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing, Optional Scenarios As Object = Nothing)
            mProtectContents = IsOmitted(Contents) OrElse CBool(Contents)
        End Sub

        Public ReadOnly Property ProtectContents As Boolean
            Get
                Return mProtectContents
            End Get
        End Property

        ' Stored only (starts at 0); nothing here selects cells by hand.
        Public Property EnableSelection As XlEnableSelection

        ' ---- Storage used by Range ----

        Friend Shared Function Key(r As Integer, c As Integer) As Long
            Return CLng(r - 1) * MaxCols + (c - 1)
        End Function

        Friend Shared Function RowOf(k As Long) As Integer
            Return CInt(k \ MaxCols) + 1
        End Function

        Friend Shared Function ColOf(k As Long) As Integer
            Return CInt(k Mod MaxCols) + 1
        End Function

        Friend Function GetCell(r As Integer, c As Integer) As CellData
            Dim cell As CellData = Nothing
            Store.TryGetValue(Key(r, c), cell)
            Return cell
        End Function

        Friend Function GetValue(r As Integer, c As Integer) As Object
            Dim cell As CellData = GetCell(r, c)
            Return If(cell Is Nothing, Nothing, cell.Value)
        End Function

        Friend Function GetText(r As Integer, c As Integer) As String
            Return DisplayText(GetValue(r, c), CStr(GetFormat(r, c, "NumberFormat")))
        End Function

        ' Formula text in the requested style; a constant reads back as its text, an empty cell as "".
        Friend Function GetFormula(r As Integer, c As Integer, r1c1 As Boolean) As String
            Dim cell As CellData = GetCell(r, c)
            If cell Is Nothing Then Return ""
            If cell.Formula Is Nothing Then
                If TypeOf cell.Value Is Double Then Return CDbl(cell.Value).ToString("R", Globalization.CultureInfo.InvariantCulture)
                Return DisplayText(cell.Value, "General")
            End If
            If cell.IsR1C1 = r1c1 Then Return cell.Formula
            Return ConvertFormula(cell.Formula, r, c, r1c1)
        End Function

        ' Stores what was typed or assigned: "=..." text is a formula, anything else a constant.
        Friend Sub PutInput(r As Integer, c As Integer, v As Object, r1c1 As Boolean)
            Dim s As String = TryCast(v, String)
            If v Is Nothing OrElse (s IsNot Nothing AndAlso s.Length = 0) Then
                Store.Remove(Key(r, c))
                Return
            End If
            Dim cell As New CellData()
            If s IsNot Nothing AndAlso s.Length > 1 AndAlso s(0) = "="c Then
                cell.Formula = s
                cell.IsR1C1 = r1c1
            Else
                cell.Value = CellValue(v, True)
            End If
            PutCell(r, c, cell)
        End Sub

        ' A new formula has no value until it is calculated; in automatic mode that happens at once.
        Friend Sub PutCell(r As Integer, c As Integer, cell As CellData)
            Store(Key(r, c)) = cell
            If cell.Formula IsNot Nothing AndAlso Book.App.Calculation = XlCalculation.xlCalculationAutomatic Then EvaluateCell(Me, r, c)
        End Sub

        Friend Sub ClearContents(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            For Each k As Long In New List(Of Long)(Store.Keys)
                Dim r As Integer = RowOf(k), c As Integer = ColOf(k)
                If r >= r1 AndAlso r <= r2 AndAlso c >= c1 AndAlso c <= c2 Then Store.Remove(k)
            Next
        End Sub

        ' Evaluates the formula cells of an area, row by row.
        Friend Sub CalculateArea(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Dim keys As New List(Of Long)
            For Each kv As KeyValuePair(Of Long, CellData) In Store
                Dim r As Integer = RowOf(kv.Key), c As Integer = ColOf(kv.Key)
                If kv.Value.Formula IsNot Nothing AndAlso r >= r1 AndAlso r <= r2 AndAlso c >= c1 AndAlso c <= c2 Then keys.Add(kv.Key)
            Next
            keys.Sort()
            For Each k As Long In keys
                EvaluateCell(Me, RowOf(k), ColOf(k))
            Next
        End Sub

        ' Protection: locked cells refuse new contents; formatting is refused altogether.
        Friend Sub CheckContents(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            If Not mProtectContents Then Return
            For r As Integer = r1 To r2
                For c As Integer = c1 To c2
                    If CBool(GetFormat(r, c, "Locked")) Then Throw Fail("Changing a cell on a protected sheet")
                Next
            Next
        End Sub

        Friend Sub CheckFormatting()
            If mProtectContents Then Throw Fail("Formatting a protected sheet")
        End Sub

        Friend Function GetFormat(r As Integer, c As Integer, formatKey As String) As Object
            For i As Integer = Layers.Count - 1 To 0 Step -1
                Dim l As FormatLayer = Layers(i)
                If r >= l.R1 AndAlso r <= l.R2 AndAlso c >= l.C1 AndAlso c <= l.C2 Then
                    If l.Key Is Nothing Then Exit For
                    If l.Key = formatKey Then Return l.Value
                End If
            Next
            Return DefaultFormat(formatKey)
        End Function

        ' Defaults of the formats read here; the others are only set (Bold and Orientation read as
        ' Nothing give False and 0, as their defaults would).
        Private Shared Function DefaultFormat(formatKey As String) As Object
            Select Case formatKey
                Case "NumberFormat" : Return "General"
                Case "Locked" : Return True
            End Select
            Return Nothing
        End Function

        ' Adds a layer; earlier layers for the same key wholly inside the new one are dropped.
        Friend Sub AddLayer(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, formatKey As String, value As Object)
            Layers.RemoveAll(Function(l) (formatKey Is Nothing OrElse l.Key = formatKey) AndAlso l.R1 >= r1 AndAlso l.R2 <= r2 AndAlso l.C1 >= c1 AndAlso l.C2 <= c2)
            Layers.Add(New FormatLayer With {.R1 = r1, .C1 = c1, .R2 = r2, .C2 = c2, .Key = formatKey, .Value = value})
        End Sub

        Friend Sub ClearFormats(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            AddLayer(r1, c1, r2, c2, Nothing, Nothing)
            Merges.RemoveAll(Function(m) m(0) <= r2 AndAlso m(2) >= r1 AndAlso m(1) <= c2 AndAlso m(3) >= c1)
        End Sub

        ' Merging keeps the top-left value only; merging the same area again changes nothing.
        Friend Sub Merge(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            CheckFormatting()
            Merges.RemoveAll(Function(m) m(0) <= r2 AndAlso m(2) >= r1 AndAlso m(1) <= c2 AndAlso m(3) >= c1)
            If r1 = r2 AndAlso c1 = c2 Then Return
            Merges.Add(New Integer() {r1, c1, r2, c2})
            Dim topLeft As CellData = GetCell(r1, c1)
            ClearContents(r1, c1, r2, c2)
            If topLeft IsNot Nothing Then Store(Key(r1, c1)) = topLeft
        End Sub

        Friend Function InMerge(r As Integer, c As Integer) As Boolean
            Return Merges.Exists(Function(m) r >= m(0) AndAlso r <= m(2) AndAlso c >= m(1) AndAlso c <= m(3))
        End Function

        ' Column widths (standard 8.43, at most 255) and row heights in points (standard 15, at most
        ' 409.5): rows tells which.
        Friend Function Size(rows As Boolean, i As Integer) As Double
            Dim s As Double
            If If(rows, Heights, Widths).TryGetValue(i, s) Then Return s
            Return If(rows, 15, 8.43)
        End Function

        Private Shared Function MaxSize(rows As Boolean) As Double
            Return If(rows, 409.5, 255)
        End Function

        Friend Sub SetSize(rows As Boolean, i1 As Integer, i2 As Integer, s As Double)
            CheckFormatting()
            If s < 0 OrElse s > MaxSize(rows) Then Throw Fail(If(rows, "RowHeight", "ColumnWidth"))
            Dim sizes As Dictionary(Of Integer, Double) = If(rows, Heights, Widths)
            For i As Integer = i1 To i2
                sizes(i) = s
            Next
        End Sub

        ' AutoFit heuristic, for the columns c1..c2 (or the rows r1..r2) from the text of the cells in
        ' r1..r2, c1..c2. Width: one unit per character of the longest displayed line, 10% more when
        ' bold. Height: 15 points per line. Rotated text counts as 2 units wide and 5.25 points per
        ' character high (at least 15). Merged cells are skipped; a column or row with no text goes
        ' back to the standard size.
        Friend Sub Fit(rows As Boolean, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Dim fitted As New Dictionary(Of Integer, Double)
            For Each k As Long In Store.Keys
                Dim r As Integer = RowOf(k), c As Integer = ColOf(k)
                If r < r1 OrElse r > r2 OrElse c < c1 OrElse c > c2 OrElse InMerge(r, c) Then Continue For
                Dim text As String = GetText(r, c)
                If text.Length = 0 Then Continue For
                Dim lines() As String = text.Split(ChrW(10))
                Dim rotated As Boolean = Math.Abs(CDbl(GetFormat(r, c, "Orientation"))) = 90
                Dim s As Double = 0
                If rows Then
                    s = If(rotated, Math.Max(15, text.Length * 5.25), 15 * lines.Length)
                Else
                    For Each line As String In lines
                        s = Math.Max(s, line.Length)
                    Next
                    If CBool(GetFormat(r, c, "Bold")) Then s *= 1.1
                    If rotated Then s = 2
                    s = Math.Round(s, 2)
                End If
                Dim i As Integer = If(rows, r, c), old As Double
                If Not fitted.TryGetValue(i, old) OrElse s > old Then fitted(i) = s
            Next
            Dim sizes As Dictionary(Of Integer, Double) = If(rows, Heights, Widths)
            For i As Integer = If(rows, r1, c1) To If(rows, r2, c2)
                Dim s As Double
                If fitted.TryGetValue(i, s) Then
                    sizes(i) = Math.Min(MaxSize(rows), s)
                Else
                    sizes.Remove(i)
                End If
            Next
        End Sub

        ' Excel's paste rule, per direction: when the destination size is a multiple of the source
        ' size the source repeats, otherwise it is pasted once. So 1x4 into Nx1 fills Nx4. Formulas
        ' travel in R1C1 form (relative references shift), formats travel with the cells.
        Friend Function PasteFrom(source As Range, dest As Range) As Range
            Dim h As Integer = source.R2 - source.R1 + 1, w As Integer = source.C2 - source.C1 + 1
            Dim dh As Integer = dest.R2 - dest.R1 + 1, dw As Integer = dest.C2 - dest.C1 + 1
            If dh Mod h <> 0 Then dh = h
            If dw Mod w <> 0 Then dw = w
            Dim target As New Range(Me, dest.R1, dest.C1, dest.R1 + dh - 1, dest.C1 + dw - 1)
            CheckContents(target.R1, target.C1, target.R2, target.C2)
            CheckFormatting()

            ' Snapshot first: source and destination may overlap.
            Dim src As Worksheet = source.Sheet
            Dim cells(h - 1, w - 1) As CellData
            For i As Integer = 0 To h - 1
                For j As Integer = 0 To w - 1
                    Dim cell As CellData = src.GetCell(source.R1 + i, source.C1 + j)
                    If cell Is Nothing Then Continue For
                    cells(i, j) = New CellData With {.Value = cell.Value}
                    If cell.Formula IsNot Nothing Then
                        cells(i, j).Formula = src.GetFormula(source.R1 + i, source.C1 + j, True)
                        cells(i, j).IsR1C1 = True
                        cells(i, j).Value = Nothing
                    End If
                Next
            Next
            Dim layers As List(Of FormatLayer) = src.Layers.FindAll(Function(l) l.R1 <= source.R2 AndAlso l.R2 >= source.R1 AndAlso l.C1 <= source.C2 AndAlso l.C2 >= source.C1)

            ClearContents(target.R1, target.C1, target.R2, target.C2)
            AddLayer(target.R1, target.C1, target.R2, target.C2, Nothing, Nothing)
            For top As Integer = target.R1 To target.R2 Step h
                For left As Integer = target.C1 To target.C2 Step w
                    Dim dr As Integer = top - source.R1, dc As Integer = left - source.C1
                    For Each l As FormatLayer In layers
                        AddLayer(Math.Max(l.R1, source.R1) + dr, Math.Max(l.C1, source.C1) + dc, Math.Min(l.R2, source.R2) + dr, Math.Min(l.C2, source.C2) + dc, l.Key, l.Value)
                    Next
                    For i As Integer = 0 To h - 1
                        For j As Integer = 0 To w - 1
                            If cells(i, j) IsNot Nothing Then PutCell(top + i, left + j, New CellData With {.Value = cells(i, j).Value, .Formula = cells(i, j).Formula, .IsR1C1 = cells(i, j).IsR1C1})
                        Next
                    Next
                Next
            Next
            Return target
        End Function

        Private Function ToRange(cell As Object) As Range
            Dim r As Range = TryCast(cell, Range)
            Dim s As String = TryCast(cell, String)
            If s IsNot Nothing Then
                r = ResolveRef(s, False, Me, 1, 1)
                If r Is Nothing Then
                    Dim n As Global.Excel.Name = Book.Names.Find(s.Trim())
                    If n IsNot Nothing Then r = n.Target
                End If
            End If
            If r IsNot Nothing AndAlso r.Sheet Is Me Then Return r
            Throw Fail("Range method of Worksheet class")
        End Function

    End Class

End Namespace
