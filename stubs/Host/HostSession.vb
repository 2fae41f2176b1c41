' Stand-in host program: it does Excel's part for the add-in (loads it, edits cells, clicks the ribbon); it is not Excel.
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

''' <summary>
''' One Excel stand-in with the DorsaVan add-in loaded into it the way Excel loads it. Sub Main
''' drives it from standard input; tests can drive it in process.
''' </summary>
Public Class HostSession

    Private Const AddinModuleProgId As String = "DorsaVan.AddinModule"
    Private Const FunctionsProgId As String = "DorsaVan.Main"

    ''' <summary>The Excel stand-in.</summary>
    Public ReadOnly Property ExcelApp() As Excel.Application

    ''' <summary>The loaded DorsaVan.AddinModule (ribbon), or Nothing.</summary>
    Public ReadOnly Property AddinModule() As Object

    ''' <summary>The loaded DorsaVan.Main (worksheet functions), or Nothing.</summary>
    Public ReadOnly Property Functions() As Object

    Private _appAssembly As Assembly

    ''' <summary>
    ''' Creates Excel, loads both add-in classes by ProgId, connects them and registers the
    ''' worksheet functions. Returns one line per class: loaded, or why not.
    ''' </summary>
    Public Function Start() As String
        Dim report As New List(Of String)
        _ExcelApp = New Excel.Application()
        ' Excel started by a user opens a blank workbook.
        _ExcelApp.Workbooks.Add()

        ' Excel finds the classes by ProgId. Under mono, CreateObject looks for the ProgId among
        ' the loaded assemblies, so the add-in assembly (App.dll, beside this program) is loaded first.
        _appAssembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) a.GetName().Name = "App")
        If _appAssembly Is Nothing Then
            Dim appDll As String = Path.Combine(Path.GetDirectoryName(GetType(HostSession).Assembly.Location), "App.dll")
            Try
                _appAssembly = Assembly.LoadFrom(appDll)
            Catch ex As Exception
                report.Add("cannot load " & appDll & ": " & Describe(ex))
            End Try
        End If

        _AddinModule = LoadAddin(AddinModuleProgId, report)
        _Functions = LoadAddin(FunctionsProgId, report)

        If _AddinModule IsNot Nothing Then
            CType(_AddinModule, AddinExpress.MSO.ADXAddinModule).Connect(_ExcelApp)
        End If
        If _Functions IsNot Nothing Then
            CType(_Functions, AddinExpress.MSO.ADXExcelAddinModule).Connect(_ExcelApp)
            _ExcelApp.AddAutomationAddin(_Functions)
        End If
        Return String.Join(Environment.NewLine, report)
    End Function

    Private Function LoadAddin(ByVal progId As String, ByVal report As List(Of String)) As Object
        Try
            Dim addin As Object = CreateObject(progId)
            report.Add("loaded add-in class " & progId)
            Return addin
        Catch ex As Exception
            report.Add("cannot load add-in class " & progId & ": " & Reason(progId, ex))
            Return Nothing
        End Try
    End Function

    ' Mono's CreateObject says only "Cannot create ActiveX component." whatever went wrong. To tell
    ' why, find the class with that ProgId in App.dll and create it once more directly.
    Private Function Reason(ByVal progId As String, ByVal ex As Exception) As String
        If _appAssembly Is Nothing Then Return Describe(ex)
        For Each t As Type In _appAssembly.GetExportedTypes()
            Dim attr As ProgIdAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
            If attr IsNot Nothing AndAlso attr.Value = progId Then
                Try
                    Activator.CreateInstance(t)
                Catch inner As Exception
                    Return Describe(inner)
                End Try
                Return Describe(ex)
            End If
        Next
        Return "App.dll has no class with this ProgId (" & Describe(ex) & ")"
    End Function

    ' The message of an exception and of the exceptions inside it, on one line.
    Private Shared Function Describe(ByVal ex As Exception) As String
        Dim text As String = ex.Message
        Do While ex.InnerException IsNot Nothing
            ex = ex.InnerException
            text &= " / " & ex.Message
        Loop
        Return text.Replace(vbCr, "").Replace(vbLf, " ")
    End Function

    ''' <summary>
    ''' Runs one command: "A1 12.5", "A1 text", "B2 =Func(args)" (prints the result),
    ''' "select B2", "click Id", "show". Returns what to print ("" for nothing).
    ''' </summary>
    Public Function Execute(ByVal line As String) As String
        Dim text As String = line.Trim()
        If text = "" Then Return ""
        Dim space As Integer = text.IndexOf(" "c)
        Dim word As String = If(space < 0, text, text.Substring(0, space))
        Dim rest As String = If(space < 0, "", text.Substring(space + 1).Trim())
        Dim sheet As Object = ExcelApp.ActiveSheet

        Select Case word.ToLowerInvariant()
            Case "select"
                If IsCellName(rest) Then
                    sheet.Range(rest).Select()
                    Return ""
                End If
            Case "click"
                If AddinModule Is Nothing Then Return "no add-in module loaded"
                If CType(AddinModule, AddinExpress.MSO.ADXAddinModule).ClickControl(rest) Then Return ""
                Return "no ribbon button with Id " & rest
            Case "show"
                Return Show(sheet)
        End Select

        If IsCellName(word) AndAlso rest <> "" Then
            Dim cell As Object = sheet.Range(word)
            If rest.StartsWith("=") Then
                cell.Formula = rest
                cell.Calculate()
                Return CStr(cell.Text)
            End If
            Dim number As Double
            If Double.TryParse(rest, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                cell.Value = number
            Else
                cell.Value = rest
            End If
            Return ""
        End If

        Return "unknown command: " & text
    End Function

    ' The used cells of the sheet, one a line: address, formula, displayed text, number format.
    Private Shared Function Show(ByVal sheet As Object) As String
        Dim lines As New List(Of String)
        For Each cell As Object In sheet.UsedRange
            Dim formula As String = CStr(cell.Formula)
            If cell.Value Is Nothing AndAlso formula = "" Then Continue For
            If Not formula.StartsWith("=") Then formula = ""
            lines.Add(String.Join(vbTab, CStr(cell.Address()), formula, CStr(cell.Text), CStr(cell.NumberFormat)))
        Next
        Return String.Join(Environment.NewLine, lines)
    End Function

    Private Shared Function IsCellName(ByVal text As String) As Boolean
        Return Regex.IsMatch(text, "^[A-Za-z]{1,3}[0-9]+$")
    End Function

End Class
