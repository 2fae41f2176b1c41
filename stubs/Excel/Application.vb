' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Namespace Excel

    ' The application: workbooks, active state, calculation mode, clipboard and registered add-ins.
    Public MustInherit Class _Application

        Private ReadOnly mWorkbooks As Workbooks
        Private mCalculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Friend ActiveBook As Workbook
        Friend Clipboard As Range
        Friend ReadOnly Addins As New List(Of Object)

        Friend Sub New()
            mWorkbooks = New Workbooks(DirectCast(Me, Application))
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return DirectCast(Me, Application)
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return mWorkbooks
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return ActiveBook
            End Get
        End Property

        ' The active sheet of the active workbook (Nothing when no workbook is open).
        Public ReadOnly Property ActiveSheet As Object
            Get
                If ActiveBook Is Nothing Then Return Nothing
                Return ActiveBook.ActiveSheetObj
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                If ActiveBook Is Nothing Then Return Nothing
                Return ActiveBook.ActiveSheetObj.ActiveCellRange
            End Get
        End Property

        ' Starts as xlCalculationAutomatic. Going back to automatic recalculates, as Excel does.
        Public Property Calculation As XlCalculation
            Get
                Return mCalculation
            End Get
            Set(value As XlCalculation)
                Dim wasManual As Boolean = mCalculation <> XlCalculation.xlCalculationAutomatic
                mCalculation = value
                If wasManual AndAlso value = XlCalculation.xlCalculationAutomatic Then Calculate()
            End Set
        End Property

        ' The calling cell while a worksheet function runs (XlCalc sets it).
        Public Property Caller As Object

        ' Evaluates the add-in function formulas of every open workbook (see XlCalc).
        Public Sub Calculate()
            For Each book As Workbook In mWorkbooks.List.ToArray()
                For Each ws As Worksheet In book.SheetList.ToArray()
                    ws.CalculateArea(1, 1, MaxRows, MaxCols)
                Next
            Next
        End Sub

        ' Stand-in hook, not an Excel member: registers an automation add-in object whose public
        ' functions become worksheet functions for Calculate.
        Public Sub AddAutomationAddin(addin As Object)
            Addins.Add(addin)
        End Sub

    End Class

    ' A new application has no workbook open; Workbooks.Add makes one.
    Public Class Application
        Inherits _Application
    End Class

    Public Class Workbooks

        Private ReadOnly App As Application
        Friend ReadOnly List As New List(Of Workbook)

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        ' A new workbook with one sheet; it becomes the active workbook.
        Public Function Add() As Workbook
            Dim book As New Workbook(App)
            List.Add(book)
            book.Activate()
            Return book
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

    End Class

End Namespace
