Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports App.Runtime
Imports ExcelActuarial
Imports ExcelMortality
Imports ExcelReporting
Imports ResourceStrings

Namespace Reporting
''' <summary>
''' Start-up module. Both add-in classes run Initialize, BuildReportLines and LoadDataFiles(False)
''' when they load, and the admin panel's Reset runs Initialize and LoadDataFiles(False) again. So
''' each member rebuilds its own part of the state from scratch and catches its own errors.
''' </summary>
<LicenseProvider(GetType(LicenseHost.AppLicenseProvider))>
Module ReportModule

    ''' <summary>
    ''' Runs once, before the first use of any member of this module.
    ''' </summary>
    Sub New()
        LicenseManager.Validate(GetType(ReportModule))
    End Sub

    ''' <summary>
    ''' The data files are the *.csv files of this folder, under the install folder.
    ''' </summary>
    Private Const TABLES_FOLDER As String = "Tables"

    ''' <summary>
    ''' Texts of the admin panel (FrmTest), 0-based. Index 3 is the reset question, 4 the heading
    ''' of the paths list, 8, 9, 10 and 12 the error texts of its buttons, 11 the client information
    ''' (rebuilt by BuildReportLines) and 37 the message title. The other entries are not used.
    ''' </summary>
    Public SERVICE_MESSAGES_ARRAY() As String = New String() { _
        "", "", "", _
        "Reset the program state and reload the data files?", _
        "Program paths:", _
        "", "", "", _
        "The reset failed.", _
        "The paths could not be shown.", _
        "The data file list could not be shown.", _
        "No client information.", _
        "The state list could not be shown.", _
        "", "", "", "", "", "", "", "", "", "", "", "", _
        "", "", "", "", "", "", "", "", "", "", "", "", _
        "Administration"}

    ''' <summary>
    ''' Sets the program's identity, its folders, the error-message flag, this machine's hardware
    ''' id and the licence state. IsEnabled is not written here: the program's own key-file check
    ''' (CheckKeyFileExists) is its only setter, and by that check's design it is never cleared.
    ''' Token, Lines and the state dump are left to BuildReportLines, so a Reset keeps them.
    ''' </summary>
    Public Sub Initialize()
        Try
            ExcelReport.ShowErrors = False

            ' Name and version of this assembly.
            GlobalState.ProgramTitle = GetProgramIdentity()

            ' The add-in's assembly file. CodeBase is used rather than Location because the host may
            ' run a shadow copy of the assembly, and the data files are not copied with it.
            Dim assemblyFile As String = New Uri(GetType(ReportModule).Assembly.CodeBase).LocalPath

            ' The folder the add-in was installed in. The help file and the data files are looked up there.
            GlobalState.InstallFolder = Path.GetDirectoryName(assemblyFile)

            ' The paths the admin panel lists after the install folder: the data-file folder, the key
            ' file the licence check looks for, and the help file.
            ExcelReport.ReportTitle = Path.Combine(GlobalState.InstallFolder, TABLES_FOLDER)
            ExcelReport.SourcePath = StringTable.GetString(24754)
            Try
                ExcelReport.SourcePath = Path.GetFullPath(ExcelReport.SourcePath)
            Catch
            End Try
            ExcelReport.OutputPath = GlobalState.InstallFolder & StringTable.GetString(34234)

            ' Install date (the assembly file's time) and the time of this start.
            ExcelReport.CreatedAt = File.GetLastWriteTime(assemblyFile)
            ExcelReport.LastModified = Now

            ' Computed whether or not the product is licensed: the About box shows it for activation.
            ExcelReport.Author = GetHardwareId()

            ' Licence details start empty. No key is read here, so there is no licensee, no
            ' licence type, no copy limit and no expiry, and CheckExpiryWarnings shows nothing.
            ExcelReport.Region = ""
            ExcelReport.Notes = ""
            ExcelReport.HasErrors = False
            ExcelReport.IsDraft = False
            ExcelReport.IsVisible = False
            ExcelReport.Total = 0
            ExcelReport.FileSize = 0
            ExcelReport.BatchSize = 0
            ExcelReport.RetryCount = 0
            ExcelReport.ExpiryDate = Nothing

            ActuarialHelpers.CheckKeyFileExists()

        Catch ex As Exception
            If ExcelReport.ShowErrors Then MsgBox(ex.Message, MsgBoxStyle.Critical, GlobalState.ProgramTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Fills Token and Lines(1..15) from the state Initialize set, then builds the admin panel's
    ''' state dump. Lines(7) and Lines(8) are dates (install date and expiry date, empty when
    ''' there is none), written as yyyy-MM-dd.
    ''' </summary>
    Public Sub BuildReportLines()
        On Error GoTo ErrorHandler

        ReDim GlobalState.Lines(15)
        GlobalState.Token = ExcelReport.Author

        GlobalState.Lines(1) = GlobalState.ProgramTitle
        GlobalState.Lines(2) = ExcelReport.Region
        GlobalState.Lines(3) = ExcelReport.Notes
        GlobalState.Lines(4) = ExcelReport.Author
        GlobalState.Lines(5) = Environment.MachineName
        GlobalState.Lines(6) = GlobalState.InstallFolder
        GlobalState.Lines(7) = FormatLineDate(ExcelReport.CreatedAt)
        GlobalState.Lines(8) = FormatLineDate(ExcelReport.ExpiryDate)
        GlobalState.Lines(9) = CStr(ExcelReport.FileSize)
        GlobalState.Lines(10) = CStr(ExcelReport.Total)
        GlobalState.Lines(11) = CStr(ExcelReport.IsEnabled)
        GlobalState.Lines(12) = CStr(ExcelReport.IsComplete)
        GlobalState.Lines(13) = CStr(ExcelReport.HasErrors)
        GlobalState.Lines(14) = CStr(ExcelReport.IsDraft)
        GlobalState.Lines(15) = CStr(ExcelReport.IsVisible)

        SERVICE_MESSAGES_ARRAY(11) = "Licensee: " & ExcelReport.Region & vbCrLf & _
                                     "Registration: " & ExcelReport.Notes & vbCrLf & _
                                     "Hardware ID: " & ExcelReport.Author

        ActuarialHelpers.BuildSummarySheetData()

        Exit Sub

ErrorHandler:
        If ExcelReport.ShowErrors Then MsgBox(Err.Description, MsgBoxStyle.Critical, GlobalState.ProgramTitle)
    End Sub

    ''' <summary>
    ''' Loads the data files that ship with the program (install folder\Tables\*.csv) in file-name
    ''' order: qx tables into GlobalState.Records, one-dimensional improvement scales into
    ''' PrimaryHeaders and two-dimensional projection scales into SecondaryHeaders, all from index 1.
    ''' A malformed file, or one whose name is already loaded in its list, is skipped. Each loaded
    ''' file gets one ExcelReport.Entries entry (file name and time). Then the report options are
    ''' reset to the defaults of InitializeReportOptions. With verbose True, the counts and the
    ''' skipped files are shown in a message.
    ''' </summary>
    Public Sub LoadDataFiles(ByVal verbose As Boolean)
        On Error GoTo ErrorHandler

        Dim folder As String
        Dim files() As String
        Dim fileName As String
        Dim kind As Integer
        Dim record As GlobalState.ProfileRecord
        Dim list As List(Of GlobalState.ProfileRecord)
        Dim entry As ExcelReport.ReportRow
        Dim qxTables As New List(Of GlobalState.ProfileRecord)
        Dim scales As New List(Of GlobalState.ProfileRecord)
        Dim scales2d As New List(Of GlobalState.ProfileRecord)
        Dim entries As New List(Of ExcelReport.ReportRow)
        Dim skipped As String = ""
        Dim i As Integer

        ' Empty lists first, so an error below never leaves the previous load in place.
        GlobalState.RecordCount = 0
        ReDim GlobalState.Records(0)
        MortalityModule.PrimaryHeaderCount = 0
        ReDim MortalityModule.PrimaryHeaders(0)
        MortalityModule.SecondaryHeaderCount = 0
        ReDim MortalityModule.SecondaryHeaders(0)
        ExcelReport.StartRow = 0
        ReDim ExcelReport.Entries(0)

        folder = Path.Combine(GlobalState.InstallFolder, TABLES_FOLDER)
        If Directory.Exists(folder) Then
            files = Directory.GetFiles(folder, "*.csv")
        Else
            files = New String() {}
        End If
        Array.Sort(files, StringComparer.OrdinalIgnoreCase)

        For Each fileName In files
            ' "*.csv" also matches longer extensions such as ".csvx".
            If String.Compare(Path.GetExtension(fileName), ".csv", True) <> 0 Then Continue For
            list = Nothing
            If ReadTableFile(fileName, kind, record) Then list = If(kind = 1, qxTables, If(kind = 2, scales, scales2d))
            If list IsNot Nothing AndAlso Not ContainsName(list, record.Name) Then
                list.Add(record)
                entry = New ExcelReport.ReportRow
                entry.Name = Path.GetFileName(fileName)
                entry.Label = entry.Name
                entry.SavedOn = File.GetLastWriteTime(fileName)
                entries.Add(entry)
            Else
                skipped = skipped & vbCrLf & Path.GetFileName(fileName)
            End If
        Next fileName

        ' Element 0 stays unused in every list: the readers index them from 1 to their counts.
        GlobalState.Records = OneBased(qxTables)
        GlobalState.RecordCount = qxTables.Count
        MortalityModule.PrimaryHeaders = OneBased(scales)
        MortalityModule.PrimaryHeaderCount = scales.Count
        MortalityModule.SecondaryHeaders = OneBased(scales2d)
        MortalityModule.SecondaryHeaderCount = scales2d.Count

        ExcelReport.Entries = OneBased(entries)
        ExcelReport.StartRow = entries.Count

        ' The defaults read Records(1), so without a qx table the options are only cleared.
        For i = 0 To UBound(MortalityModule.ReportOptionsList)
            MortalityModule.ReportOptionsList(i) = New GlobalState.ReportOptions
            If GlobalState.RecordCount > 0 Then MortalityModule.InitializeReportOptions(MortalityModule.ReportOptionsList(i))
        Next i
        MortalityModule.CurrentReportOptions = New GlobalState.ReportOptions
        If GlobalState.RecordCount > 0 Then MortalityModule.InitializeReportOptions(MortalityModule.CurrentReportOptions)
        GlobalState.Options = MortalityModule.CurrentReportOptions

        If verbose Then
            MsgBox("qx tables: " & GlobalState.RecordCount & vbCrLf & _
                   "Improvement scales: " & MortalityModule.PrimaryHeaderCount & vbCrLf & _
                   "Projection scales: " & MortalityModule.SecondaryHeaderCount & _
                   If(Len(skipped) > 0, vbCrLf & vbCrLf & "Skipped:" & skipped, ""), _
                   MsgBoxStyle.Information, GlobalState.ProgramTitle)
        End If

        Exit Sub

ErrorHandler:
        If ExcelReport.ShowErrors Or verbose Then MsgBox(Err.Description, MsgBoxStyle.Critical, GlobalState.ProgramTitle)
    End Sub

    ''' <summary>
    ''' The product name (Product in App.vbproj) and the assembly version.
    ''' </summary>
    Private Function GetProgramIdentity() As String
        Dim asm As System.Reflection.Assembly = GetType(ReportModule).Assembly
        Dim product As System.Reflection.AssemblyProductAttribute = CType(Attribute.GetCustomAttribute(asm, GetType(System.Reflection.AssemblyProductAttribute)), System.Reflection.AssemblyProductAttribute)
        Return product.Product & " " & asm.GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' A hash of the machine name and the operating system's machine id (MachineGuid on
    ''' Windows, /etc/machine-id elsewhere). Shown as four groups of four hex digits.
    ''' </summary>
    Private Function GetHardwareId() As String
        Dim machineId As String = ""
        Dim facts As String
        Try
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                ' The 64-bit view, so 32-bit and 64-bit Excel read the same value.
                Using baseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                    Using key As Microsoft.Win32.RegistryKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\Cryptography")
                        If key IsNot Nothing Then machineId = CStr(key.GetValue("MachineGuid", ""))
                    End Using
                End Using
            ElseIf File.Exists("/etc/machine-id") Then
                machineId = File.ReadAllText("/etc/machine-id")
            End If
        Catch
        End Try
        facts = UCase(Environment.MachineName) & "|" & UCase(Trim(machineId))
        Dim hash() As Byte
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            hash = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(facts))
        End Using
        Dim id As String = ""
        For i As Integer = 0 To 7
            If i > 0 AndAlso i Mod 2 = 0 Then id = id & "-"
            id = id & hash(i).ToString("X2")
        Next i
        Return id
    End Function

    ''' <summary>
    ''' The items of list from index 1; element 0 stays empty.
    ''' </summary>
    Private Function OneBased(Of T)(ByVal list As List(Of T)) As T()
        Dim items(list.Count) As T
        list.CopyTo(items, 1)
        Return items
    End Function

    Private Function FormatLineDate(ByVal value As Date) As String
        If value = Nothing Then Return ""
        Return value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    Private Function ContainsName(ByVal list As List(Of GlobalState.ProfileRecord), ByVal name As String) As Boolean
        For Each item As GlobalState.ProfileRecord In list
            If UCase(item.Name) = UCase(name) Then Return True
        Next item
        Return False
    End Function

    ''' <summary>
    ''' Reads one data file. Format (separator ",", decimal point ".", lines starting with # and
    ''' blank lines ignored):
    '''   Kind,qx | scale | scale2d
    '''   Name,lookup name
    '''   Description,free text (may hold commas)
    '''   Age,Rate                      (qx and scale)
    '''   Age,2020,2021,...,2030        (scale2d: consecutive calendar years 1900..2300)
    ''' followed by one row per consecutive age (0..200): the age, then its rate(s). qx rates lie in
    ''' 0..1, scale rates in -1..1. kind is 1 (qx), 2 (scale) or 3 (scale2d). Any other content
    ''' makes the file malformed and the result False.
    ''' </summary>
    Private Function ReadTableFile(ByVal fileName As String, ByRef kind As Integer, ByRef record As GlobalState.ProfileRecord) As Boolean
        Try
            Dim kindText As String = ""
            Dim name As String = ""
            Dim description As String = ""
            Dim years As New List(Of Integer)
            Dim ages As New List(Of Integer)
            Dim rates As New List(Of Double())
            Dim inData As Boolean = False
            Dim rateLow As Double
            Dim i As Integer

            kind = 0
            For Each rawLine As String In File.ReadAllLines(fileName, System.Text.Encoding.UTF8)
                Dim text As String = rawLine.Trim()
                If text.Length = 0 OrElse text.StartsWith("#") Then Continue For
                If Not inData Then
                    Dim comma As Integer = text.IndexOf(","c)
                    If comma <= 0 Then Return False
                    Dim key As String = text.Substring(0, comma).Trim()
                    Dim value As String = text.Substring(comma + 1).Trim()
                    Select Case UCase(key)
                        Case "KIND"
                            kindText = LCase(value)
                        Case "NAME"
                            name = value
                        Case "DESCRIPTION"
                            description = value
                        Case "AGE"
                            Dim heads() As String = value.Split(","c)
                            Select Case kindText
                                Case "qx"
                                    kind = 1
                                Case "scale"
                                    kind = 2
                                Case "scale2d"
                                    kind = 3
                                Case Else
                                    Return False
                            End Select
                            rateLow = If(kind = 1, 0, -1)
                            If kind = 3 Then
                                For i = 0 To heads.Length - 1
                                    Dim year As Integer
                                    If Not Integer.TryParse(heads(i).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, year) Then Return False
                                    If year < 1900 Or year > 2300 Then Return False
                                    If years.Count > 0 AndAlso year <> years(years.Count - 1) + 1 Then Return False
                                    years.Add(year)
                                Next i
                            ElseIf heads.Length <> 1 Then
                                Return False
                            End If
                            inData = True
                        Case Else
                            Return False
                    End Select
                Else
                    Dim cells() As String = text.Split(","c)
                    Dim columns As Integer = If(kind = 3, years.Count, 1)
                    Dim age As Integer
                    Dim row() As Double = New Double(columns - 1) {}
                    If cells.Length <> columns + 1 Then Return False
                    If Not Integer.TryParse(cells(0).Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, age) Then Return False
                    If age < 0 Or age > 200 Then Return False
                    If ages.Count > 0 AndAlso age <> ages(ages.Count - 1) + 1 Then Return False
                    For i = 0 To columns - 1
                        If Not Double.TryParse(cells(i + 1).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, row(i)) Then Return False
                        If row(i) < rateLow Or row(i) > 1 Then Return False
                    Next i
                    ages.Add(age)
                    rates.Add(row)
                End If
            Next rawLine

            If Not inData OrElse ages.Count = 0 OrElse Len(name) = 0 Then Return False

            record = New GlobalState.ProfileRecord
            record.Name = name
            record.Description = description
            record.Source = Path.GetFileName(fileName)
            record.MinAge = ages(0)
            record.MaxAge = ages(ages.Count - 1)
            If kind = 3 Then
                record.MinYear = years(0)
                record.MaxYear = years(years.Count - 1)
                ' Indexed by actual age and calendar year, as the readers index it.
                ReDim record.Matrix(record.MaxAge, record.MaxYear)
                For i = 0 To ages.Count - 1
                    For j As Integer = 0 To years.Count - 1
                        record.Matrix(ages(i), years(j)) = rates(i)(j)
                    Next j
                Next i
            Else
                ' Indexed by actual age; ages below MinAge stay 0.
                ReDim record.Rates(record.MaxAge)
                For i = 0 To ages.Count - 1
                    record.Rates(ages(i)) = rates(i)(0)
                Next i
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

End Module
End Namespace
