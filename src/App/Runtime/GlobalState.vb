' Keeps the program's shared state in one module: structures for report options, a configuration
' entry, profile records and 2D points, plus public fields. Each module field has a single copy
' that any code in the project can read or change directly.
Namespace App.Runtime
Module GlobalState
    Structure ReportOptions
        Public Loaded As Boolean
        Public Standard As Integer
        Public StandardTable As String
        Public ExistingRange As Boolean
        Public RangeName As String
        Public NewRangeName As String
        Public ExistingQxRange As Boolean
        Public QxRangeName As String
        Public NewQxRangeName As String
        Public ProjType As Integer
        Public BaseStandard As Boolean
        Public BaseTable As String
        Public BaseRange As String
        Public MaleProj As Boolean
        Public MaleProjTable As String
        Public MaleProjRange As String
        Public ScaleStandard As Boolean
        Public ScaleTable As String
        Public ScaleRange As String
        Public BaseYear As Integer
        Public ProjYear As Integer
        Public Round As Integer
    End Structure


    Structure ConfigEntry
        Dim IntervalIndex As Integer
        Dim ExistRange As Boolean
        Dim ExistRangeName As String
        Dim NewRangeName As String
    End Structure

    ''' <summary>
    ''' Fields declared with Dim inside a Structure are Public, so every member here is as open as
    ''' the Public fields of ReportOptions.
    ''' </summary>
    Structure ProfileRecord
        Dim Name As String
        Dim Description As String
        Dim MinAge As Integer
        Dim MaxAge As Integer
        ''' <summary>
        ''' Copying a ProfileRecord copies only the array references, so both copies share the same
        ''' Rates and Matrix contents.
        ''' </summary>
        Dim Rates() As Double
        Dim Source As String
        Dim Start As Integer
        ''' <summary>
        ''' Brackets let the keyword End serve as a field name.
        ''' </summary>
        Dim [End] As Integer
        Dim MinYear As Integer
        Dim MaxYear As Integer

        ''' <summary>
        ''' Like Rates, Matrix is Nothing until code allocates it with ReDim.
        ''' </summary>
        Dim Matrix(,) As Double
    End Structure


    Structure Point2D
        Dim X As Double
        Dim Y As Double
    End Structure

    Public ProgramTitle As String
    Public InstallFolder As String
    Public Token As String
    ''' <summary>
    ''' Records starts as Nothing, so code must allocate it before indexing.
    ''' </summary>
    Public Records() As ProfileRecord
    Public RecordCount As Integer
    Public LastMessage As String
    Public LabelRowCount As Long
    Public AnchorRow As Long
    Public AnchorColumn As Long
    Public IsDirty As Boolean
    Public IsReady As Boolean
    ''' <summary>
    ''' ReportOptions is a value type, so copying Options into a local and editing that copy leaves
    ''' the global unchanged.
    ''' </summary>
    Public Options As ReportOptions
    Public Config As ConfigEntry
    Public InterestKind As Object
    Public InterestArgument As Object
    Public InterestFormat As String
    Public ExtraRowCount As Long
    Public ExtraColumnCount As Long
    Public IsPaused As Boolean
    Public SelectedTables() As Boolean
    Public SelectedTableCount As Int64
    Public UseNewWorkbook As Boolean
    Public IsCancelled As Boolean
    Public IsVerbose As Boolean
    ''' <summary>
    ''' The bound 15 gives sixteen elements, indexed 0 through 15, each starting as Nothing.
    ''' </summary>
    Public Lines(15) As String
    Public Host As String
    Public Mode As String
    Public IsBusy As Boolean
    Public IsOpen As Boolean
    Public IsLoaded As Boolean
End Module
End Namespace
