Namespace App.Runtime
''' <summary>
''' Module members are shared, so every caller reads and writes the same single copy.
''' </summary>
Module GlobalState
    Structure ReportOptions
        Public IsVisible As Boolean
        Public Width As Integer
        Public Header As String
        Public ShowHeader As Boolean
        Public Footer As String
        Public Caption As String
        Public IsSorted As Boolean
        Public Prefix As String
        Public Suffix As String
        Public Depth As Integer
        Public IsActive As Boolean
        Public Note As String
        Public Tag As String
        Public IsHidden As Boolean
        Public Summary As String
        Public Comment As String
        Public IsRequired As Boolean
        Public Description As String
        Public Format As String
        Public Columns As Integer
        Public Rows As Integer
        Public Padding As Integer
    End Structure


    Structure ConfigEntry
        ''' <summary>
        ''' Dim fields of a Structure are Public.
        ''' </summary>
        Dim Id As Integer
        Dim IsEnabled As Boolean
        Dim Title As String
        Dim Label As String
    End Structure

    Structure ProfileRecord
        Dim Name As String
        Dim Email As String
        Dim Code As Integer
        Dim Rank As Integer
        ''' <summary>
        ''' Copying a ProfileRecord copies only the array references, so both copies share the same
        ''' Samples and Matrix contents.
        ''' </summary>
        Dim Samples() As Double
        Dim Notes As String
        Dim Start As Integer
        ''' <summary>
        ''' Brackets let the keywords End and Step serve as field names.
        ''' </summary>
        Dim [End] As Integer
        Dim [Step] As Integer
        Dim Count As Integer

        Dim Matrix(,) As Double
    End Structure


    Structure Point2D
        Dim X As Double
        Dim Y As Double
    End Structure

    Public LastError As String
    Public UserName As String
    Public Token As String
    ''' <summary>
    ''' Nothing until sized with ReDim.
    ''' </summary>
    Public Records() As ProfileRecord
    Public RetryCount As Integer
    Public LastMessage As String
    Public StartTicks As Long
    Public ElapsedTicks As Long
    Public Deadline As Long
    Public IsDirty As Boolean
    Public IsReady As Boolean
    Public Options As ReportOptions
    Public Config As ConfigEntry
    Public CachedValue As Object
    Public PendingValue As Object
    Public BasePath As String
    Public BytesRead As Long
    Public BytesWritten As Long
    Public IsPaused As Boolean
    Public Flags() As Boolean
    Public LastUpdate As Int64
    Public IsInitialized As Boolean
    Public IsCancelled As Boolean
    Public IsVerbose As Boolean
    ''' <summary>
    ''' Declared with upper bound 15, so it holds 16 elements, indices 0 to 15.
    ''' </summary>
    Public Lines(15) As String
    Public Host As String
    Public Mode As String
    Public IsBusy As Boolean
    Public IsOpen As Boolean
    Public IsLoaded As Boolean
End Module
End Namespace
