' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' The project reaches a workbook through _Workbook only to activate it.
    Public MustInherit Class _Workbook
        Public MustOverride Sub Activate()
    End Class

    Public Class Workbook
        Inherits _Workbook

        Friend ReadOnly App As Application
        Friend ReadOnly SheetList As New List(Of Worksheet)
        Private ReadOnly mSheets As Sheets
        Private ReadOnly mNames As Names
        Friend ActiveSheetObj As Worksheet
        Private SheetCounter As Integer

        Friend Sub New(app As Application)
            Me.App = app
            mSheets = New Sheets(Me)
            mNames = New Names(Me)
            ActiveSheetObj = New Worksheet(Me, NextSheetName())
            SheetList.Add(ActiveSheetObj)
        End Sub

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

        Public Overrides Sub Activate()
            App.ActiveBook = Me
        End Sub

        ' "Sheet1", "Sheet2", ...
        Friend Function NextSheetName() As String
            SheetCounter += 1
            Return "Sheet" & SheetCounter
        End Function

        Friend Function FindSheet(name As String) As Worksheet
            Return SheetList.Find(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

    Public Class Sheets

        Private ReadOnly Book As Workbook

        Friend Sub New(book As Workbook)
            Me.Book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Book.SheetList.Count
            End Get
        End Property

        ' By 1-based position.
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return Book.SheetList(CInt(Index) - 1)
            End Get
        End Property

        ' Adds a sheet after After (the project always gives After); it becomes the active sheet.
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Object
            Dim ws As New Worksheet(Book, Book.NextSheetName())
            Book.SheetList.Insert(Book.SheetList.IndexOf(DirectCast(After, Worksheet)) + 1, ws)
            ws.Activate()
            Return ws
        End Function

    End Class

End Namespace
