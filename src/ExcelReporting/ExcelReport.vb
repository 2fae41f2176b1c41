' Keeps the shared state for an Excel reporting feature: the Excel application, workbook, sheet
' and range references, record arrays, layout settings and many report options. Any other code
' reads and writes these fields directly. The module's constructor validates a license before any
' member is first used, so nothing here is reachable without a valid license.
Imports System.ComponentModel
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop

Namespace ExcelReporting
''' <summary>
''' LicenseManager.Validate asks the provider named here whether this type is licensed.
''' </summary>
<LicenseProvider(GetType(LicenseHost.AppLicenseProvider))>
Module ExcelReport

    ''' <summary>
    ''' A module's Sub New runs once, before the first access to any member. If Validate throws, the
    ''' type initializer fails, and every later use of the module raises
    ''' TypeInitializationException.
    ''' </summary>
    Sub New()
        LicenseManager.Validate(GetType(ExcelReport))
    End Sub

#Region "PUBLIC TYPES"
    ''' <summary>
    ''' Assigning a SheetRecord copies its Cells and Sheet references, not the worksheet or range
    ''' they point to.
    ''' </summary>
    Public Structure SheetRecord
        Public Label As String
        Public Cells As Excel.Range
        Public Sheet As Excel.Worksheet
        Public Caption As String
        Public Row As Integer
        Public Column As Integer
        Public Index As Integer
    End Structure

    Public Structure NameValuePair
        Public Name As String
        Public Value As String
    End Structure

    ''' <summary>
    ''' Age, JointAge, Term and StartYear are Single, so whole-number callers get widened values.
    ''' Rate is Double.
    ''' </summary>
    Public Structure LayoutSettings
        Public Age As Single
        Public JointAge As Single

        Public Term As Single
        Public StartYear As Single

        Public TableName As String
        Public JointTableName As String

        Public Rate As Double
        Public Rotation As Integer
    End Structure

    Public Structure ReportRow
        Public Name As String
        Public SavedOn As Date
        Public Label As String
        Public Kind As String
        Public Amount As String
        ''' <summary>
        ''' Basis, Source and Status are numeric, while Amount is kept as a String.
        ''' </summary>
        Public Basis As Double
        Public Source As Double
        Public Status As Double
        Public Remark As String
    End Structure

#End Region

#Region "Glob PUBLIC VAR"
    ''' <summary>
    ''' Module fields exist once per application domain, so every caller shares this one Excel
    ''' instance and the workbook references below.
    ''' </summary>
    Public ExcelApp As Excel.Application

    Public ReportWorkbook As Excel.Workbook
    Public ReportSheet As Excel.Worksheet

    Public SelectedRange As Excel.Range

    ''' <summary>
    ''' Nothing until ReDim, so check for Nothing before reading Length or indexing. The same holds
    ''' for HeaderNames, Entries, Grid and CellValues.
    ''' </summary>
    Public SheetRecords() As SheetRecord

    Public RowCount As Integer
    Public Layout As LayoutSettings
    Public FactorFormMode As Integer
    Public IsExporting As Boolean

    Public ExportChoice As Integer
    Public PageCount As Integer
    Public HeaderNames() As String
    Public HasHeader As Boolean
    Public IsCancelled As Boolean
    Public StartRow As Integer
    Public Entries() As ReportRow
    Public ListMode As Integer
    Public ReportTitle As String
    Public SourcePath As String
    Public OutputPath As String
    Public TemplatePath As String
    Public CustomerName As String
    Public AccountNumber As String
    Public Currency As String
    Public FontSize As Integer
    Public FontName As String
    Public Notes As String
    Public IsPrinted As Boolean
    Public IsSaved As Boolean
    Public Revision As Integer
    Public LastColumn As Integer
    Public IsProtected As Boolean
    Public CreatedAt As Date
    Public Author As String
    Public IsHidden As Boolean
    Public Department As String
    Public IsLocked As Boolean
    Public Margin As Integer
    Public ShowGridlines As Boolean
    Public ZoomLevel As Integer
    Public Priority As Integer
    Public Quantity As Integer
    ''' <summary>
    ''' ReDim Preserve on this two-dimensional array can resize only the last dimension, and the
    ''' same holds for CellValues.
    ''' </summary>
    Public Grid(,) As String
    Public Region As String
    Public Category As String
    Public Description As String
    Public Footer As String
    Public Header As String
    Public Total As Integer
    Public IsDraft As Boolean
    Public ShowErrors As Boolean
    Public RetryCount As Integer
    Public BatchSize As Integer
    Public StartDate As Date
    Public EndDate As Date
    Public LastModified As Date
    Public ExpiryDate As Date
    Public IsEnabled As Boolean
    Public IsVisible As Boolean
    Public HasErrors As Boolean
    Public FileSize As Long
    Public IsComplete As Boolean
    Public ErrorCount As Integer
    Public CellValues(,) As String

#End Region

End Module
End Namespace
