' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' The defined names of a workbook, kept in alphabetical order as Excel lists them.
    Public Class Names
        Implements IEnumerable

        Private ReadOnly Book As Workbook
        Friend ReadOnly List As New List(Of Global.Excel.Name)

        Friend Sub New(book As Workbook)
            Me.Book = book
        End Sub

        ' Defines (or redefines) a name: RefersTo a Range object, or RefersToR1C1 text such as
        ' "='Sheet1'!R4C3:R9C3" (a reference without a sheet is on the workbook's active sheet,
        ' relative parts are taken from its active cell). Other text is kept as text and has no
        ' RefersToRange. A name that is not a plain name, or that reads as a cell, is refused.
        Public Function Add(Name As Object, Optional RefersTo As Object = Nothing, Optional RefersToR1C1 As Object = Nothing) As Global.Excel.Name
            Dim text As String = CStr(Name)
            If text Is Nothing OrElse Not IsPlainName(text) Then Throw Fail("Add method of Names class")
            Dim item As New Global.Excel.Name(text)
            item.Target = TryCast(RefersTo, Range)
            If item.Target Is Nothing Then
                Dim formula As String = CStr(RefersToR1C1)
                If Not formula.StartsWith("=") Then formula = "=" & formula
                Dim ws As Worksheet = Book.ActiveSheetObj
                item.Target = ResolveRef(formula.Substring(1), True, ws, ws.ActiveCellRange.R1, ws.ActiveCellRange.C1)
                item.Text = formula
            End If
            Dim old As Global.Excel.Name = Find(text)
            If old IsNot Nothing Then List.Remove(old)
            List.Add(item)
            List.Sort(Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
            Return item
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ' By name (case-insensitive).
        Default Public ReadOnly Property Item(Index As Object) As Global.Excel.Name
            Get
                Dim found As Global.Excel.Name = Find(CStr(Index))
                If found Is Nothing Then Throw Fail("Names.Item")
                Return found
            End Get
        End Property

        Friend Function Find(text As String) As Global.Excel.Name
            Return List.Find(Function(n) String.Equals(n.Name, text, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function

    End Class

    Public Class Name

        Public ReadOnly Property Name As String
        Friend Target As Range   ' the referred range, or Nothing
        Friend Text As String    ' the definition as given, when it is not a range

        Friend Sub New(name As String)
            _Name = name
        End Sub

        ' "=Sheet1!$C$4:$C$9"
        Public ReadOnly Property RefersTo As Object
            Get
                If Target Is Nothing Then Return Text
                Return "=" & SheetRef(Target.Sheet.Name) & "!" & A1Address(Target.R1, Target.C1, Target.R2, Target.C2)
            End Get
        End Property

        ' "=Sheet1!R4C3:R9C3"
        Public ReadOnly Property RefersToR1C1 As Object
            Get
                If Target Is Nothing Then Return Text
                Return "=" & SheetRef(Target.Sheet.Name) & "!" & RCAddress(Target.R1, Target.C1, Target.R2, Target.C2)
            End Get
        End Property

        ' Throws, as Excel does, when the name does not refer to a range.
        Public ReadOnly Property RefersToRange As Range
            Get
                If Target Is Nothing Then Throw Fail("RefersToRange of Name class")
                Return Target
            End Get
        End Property

    End Class

End Namespace
