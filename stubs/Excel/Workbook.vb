' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    Public MustInherit Class _Workbook

        Friend ReadOnly App As Application
        Private ReadOnly mName As String
        Friend ReadOnly SheetList As New List(Of Worksheet)
        Private ReadOnly mSheets As Sheets
        Private ReadOnly mNames As Names
        Friend ActiveSheetObj As Worksheet
        Private SheetCounter As Integer

        Friend Sub New(app As Application, name As String)
            Me.App = app
            mName = name
            mSheets = New Sheets(DirectCast(Me, Workbook))
            mNames = New Names(DirectCast(Me, Workbook))
            ActiveSheetObj = New Worksheet(DirectCast(Me, Workbook), NextSheetName())
            SheetList.Add(ActiveSheetObj)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return mSheets
            End Get
        End Property

        ' Only worksheets exist here, so Sheets and Worksheets are the same collection.
        Public ReadOnly Property Sheets As Sheets
            Get
                Return mSheets
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return mNames
            End Get
        End Property

        ' Workbook structure protection is never switched on in this stand-in.
        Public ReadOnly Property ProtectStructure As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub Activate()
            App.ActiveBook = DirectCast(Me, Workbook)
        End Sub

        Friend Function NextSheetName() As String
            Do
                SheetCounter += 1
            Loop While FindSheet("Sheet" & SheetCounter) IsNot Nothing
            Return "Sheet" & SheetCounter
        End Function

        Friend Function FindSheet(name As String) As Worksheet
            Return SheetList.Find(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

    Public Class Workbook
        Inherits _Workbook

        Friend Sub New(app As Application, name As String)
            MyBase.New(app, name)
        End Sub

    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly Book As Workbook

        Friend Sub New(book As Workbook)
            Me.Book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Book.SheetList.Count
            End Get
        End Property

        ' By 1-based position or by sheet name.
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim found As Worksheet = Book.FindSheet(CStr(Index))
                    If found IsNot Nothing Then Return found
                Else
                    Dim i As Integer = CInt(Index)
                    If i >= 1 AndAlso i <= Book.SheetList.Count Then Return Book.SheetList(i - 1)
                End If
                Throw Fail("Sheets.Item")
            End Get
        End Property

        ' Adds a sheet before Before, after After, or (neither given) before the active sheet.
        ' The new sheet becomes the active sheet.
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Object
            Dim pos As Integer
            If Not IsOmitted(After) Then
                pos = Book.SheetList.IndexOf(TryCast(After, Worksheet)) + 1
                If pos = 0 Then Throw Fail("Add method of Sheets class")
            Else
                pos = Book.SheetList.IndexOf(If(IsOmitted(Before), Book.ActiveSheetObj, TryCast(Before, Worksheet)))
                If pos < 0 Then Throw Fail("Add method of Sheets class")
            End If
            Dim ws As New Worksheet(Book, Book.NextSheetName())
            Book.SheetList.Insert(pos, ws)
            ws.Activate()
            Return ws
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Book.SheetList.ToArray().GetEnumerator()
        End Function

    End Class

End Namespace
