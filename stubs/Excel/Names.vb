' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Imports System.Text.RegularExpressions

Namespace Excel

    ' The defined names of a workbook, kept in alphabetical order as Excel lists them.
    Public Class Names
        Implements IEnumerable

        Private ReadOnly Book As Workbook
        Friend ReadOnly List As New List(Of Global.Excel.Name)
        Private Shared ReadOnly ValidName As New Regex("^[A-Za-z_\\][A-Za-z0-9_.\\]*$")

        Friend Sub New(book As Workbook)
            Me.Book = book
        End Sub

        ' Defines (or redefines) a name. RefersToR1C1 / RefersTo text such as "='Sheet1'!R4C3:R9C3",
        ' "=Sheet1!$C$4:$C$9" or a Range object. A reference without a sheet is on the workbook's
        ' active sheet; relative parts are taken from its active cell and stored as fixed cells.
        ' Other text (a constant or formula) is kept as text and has no RefersToRange.
        Public Function Add(Optional Name As Object = Nothing, Optional RefersTo As Object = Nothing, Optional Visible As Object = Nothing,
                            Optional MacroType As Object = Nothing, Optional ShortcutKey As Object = Nothing, Optional Category As Object = Nothing,
                            Optional NameLocal As Object = Nothing, Optional RefersToLocal As Object = Nothing, Optional CategoryLocal As Object = Nothing,
                            Optional RefersToR1C1 As Object = Nothing) As Global.Excel.Name
            Dim text As String = CStr(If(IsOmitted(Name), NameLocal, Name))
            Dim r, c As Integer, ra, ca As Boolean
            If text Is Nothing OrElse Not ValidName.IsMatch(text) OrElse ParseA1Cell(text, r, c, ra, ca) OrElse ParseRCCell(text, 1, 1, r, c, ra, ca) Then Throw Fail("Add method of Names class")
            Dim isR1C1 As Boolean = IsOmitted(RefersTo) AndAlso IsOmitted(RefersToLocal)
            Dim definition As Object = If(isR1C1, RefersToR1C1, If(IsOmitted(RefersTo), RefersToLocal, RefersTo))
            If IsOmitted(definition) Then Throw Fail("Add method of Names class")

            Dim item As New Global.Excel.Name(Me, text)
            item.Target = TryCast(definition, Range)
            If item.Target Is Nothing Then
                Dim formula As String = CStr(definition)
                If Not formula.StartsWith("=") Then formula = "=" & formula
                Dim ws As Worksheet = Book.ActiveSheetObj
                item.Target = ResolveRef(formula.Substring(1), isR1C1, ws, ws.ActiveCellRange.R1, ws.ActiveCellRange.C1)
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

        ' By 1-based position or by name (case-insensitive).
        Default Public ReadOnly Property Item(Index As Object) As Global.Excel.Name
            Get
                If TypeOf Index Is String Then
                    Dim found As Global.Excel.Name = Find(CStr(Index))
                    If found IsNot Nothing Then Return found
                ElseIf Not IsOmitted(Index) Then
                    Dim i As Integer = CInt(Index)
                    If i >= 1 AndAlso i <= List.Count Then Return List(i - 1)
                End If
                Throw Fail("Names.Item")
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

        Private ReadOnly Owner As Names
        Private ReadOnly mName As String
        Friend Target As Range   ' the referred range, or Nothing
        Friend Text As String    ' the definition as given, when it is not a range

        Friend Sub New(owner As Names, name As String)
            Me.Owner = owner
            mName = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        ' "=Sheet1!$C$4:$C$9"
        Public ReadOnly Property RefersTo As Object
            Get
                If Target Is Nothing Then Return Text
                Return "=" & SheetRef(Target.Sheet.Name) & "!" & A1Address(Target.R1, Target.C1, Target.R2, Target.C2, True, True)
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

        Public Sub Delete()
            Owner.List.Remove(Me)
        End Sub

    End Class

End Namespace
