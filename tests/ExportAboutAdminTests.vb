Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports App.Runtime
Imports DorsaVan
Imports ExcelActuarial
Imports ExcelMortality
Imports ExcelReporting
Imports Reporting
Imports SpreadsheetCurves

''' <summary>
''' Issue 8 (table exports, About box, admin panel, help, website, start-up warnings) and the
''' issue-5 checks of the start-up module, driven from the host's ribbon.
''' </summary>
Public Class ExportAboutAdminTests

    ' ---- helpers ----

    ''' <summary>The data rows of a shipped table (the copy beside the assembly, where the loader reads it).</summary>
    Private Shared Function Shipped(ByVal file As String) As List(Of Double())
        ' Only lines that start with a digit are kept, so the Kind, Name, Description and Age
        ' header lines drop out. Empty lines are dropped by the length test before l(0) is read.
        ' Fields are parsed with the invariant culture, so "60,0.01,0.02" reads as {60, 0.01,
        ' 0.02} under any locale.
        Return IO.File.ReadAllLines(Path.Combine(GlobalState.InstallFolder, "Tables", file)) _
            .Where(Function(l) l.Length > 0 AndAlso Char.IsDigit(l(0))) _
            .Select(Function(l) l.Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()).ToList()
    End Function

    ''' <summary>File name, Kind and Name of each shipped table, in file-name order.</summary>
    Private Shared Function ShippedFiles() As List(Of String())
        ' Files are sorted case-insensitively so the order does not depend on the file system.
        ' Each entry is the file name followed by the second field of the first two non-comment
        ' lines that contain a comma. A file starting "Kind,qx" then "Name,DV24M" gives
        ' {"DV24M.csv", "qx", "DV24M"}, so t(1) is the Kind and t(2) the Name only when the Kind
        ' line comes first.
        Return Directory.GetFiles(Path.Combine(GlobalState.InstallFolder, "Tables"), "*.csv").OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase) _
            .Select(Function(f) {Path.GetFileName(f)}.Concat(IO.File.ReadAllLines(f).Where(Function(l) Not l.StartsWith("#") AndAlso l.Contains(",")) _
            .Take(2).Select(Function(l) l.Split(","c)(1).Trim())).ToArray()).ToList()
    End Function

    Private Shared Function Count(ByVal kind As String) As Integer
        ' The comparison is exact and case-sensitive, so a file whose Kind is written "QX" is not
        ' counted as "qx".
        Return ShippedFiles().Where(Function(t) t(1) = kind).Count()
    End Function

    Private Shared Function Cell(ByVal ws As Excel.Worksheet, ByVal r As Integer, ByVal c As Integer) As Object
        ' Reads a single cell's Value; an empty cell reads as Nothing, which the tests use to find
        ' where a written table ends.
        Return CType(ws.Cells(r, c), Excel.Range).Value
    End Function

    Private Shared Function NewBook() As Excel.Workbook
        ' The export tests take sheet and workbook counts after this call, so only what the ribbon
        ' command adds is measured. Selecting A1 fixes the selection before any button is clicked.
        Dim book As Excel.Workbook = Session.ExcelApp.Workbooks.Add()
        Run("select A1")
        Return book
    End Function

    ''' <summary>A right mouse button press on the control, as the user gives it.</summary>
    Private Shared Sub RightClick(ByVal c As Control)
        ' OnMouseDown is protected, so it is reached through reflection. The arguments are the
        ' right button, one click, at (2, 2), so the control's MouseDown handlers run as they
        ' would for a real press.
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0)})
    End Sub

    Private Shared Sub Pick(ByVal f As FrmStdMortality, ByVal name As String)
        Dim items = f.LbQxTables.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToList()
        ' Matching the name followed by a space keeps "DV24" from matching "DV24M". If no item
        ' matches, FindIndex gives -1 and the list is left with nothing selected.
        f.LbQxTables.SelectedIndex = items.FindIndex(Function(s) s.StartsWith(name & " "))
    End Sub

    ''' <summary>Mono shows VB's InputBox as a plain Form with one TextBox and OK as its AcceptButton.</summary>
    Private Shared Function Typed(ByVal word As String) As Action(Of Form)
        Return Sub(f)
                   ' Single throws when the form has no TextBox or more than one, so a changed
                   ' input form fails the test here instead of typing into the wrong box.
                   f.Controls.OfType(Of TextBox)().Single().Text = word
                   CType(f.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    ''' <summary>About, right-click on its empty label, the code word: the admin panel, handled by panel.</summary>
    Private Shared Function Admin(ByVal ParamArray panel() As Action(Of Form)) As List(Of String)
        ' The handlers are listed in the order the forms are expected to appear: the About box,
        ' the code-word prompt, then whatever the caller passes for the panel. The code word is
        ' typed with a space on each side.
        Dim handlers As New List(Of Action(Of Form)) From {
            New Action(Of Form)(Sub(f) RightClick(CType(f, FrmAbout).LblBackdoor)), Typed(" service ")}
        handlers.AddRange(panel)
        Return Answer(Sub() Run("click XlaAbout"), handlers.ToArray())
    End Function

    ''' <summary>Points the loader at a copy of the shipped tables plus the given files; reloads the shipped ones after.</summary>
    Private Shared Sub WithTables(ByVal extra As Dictionary(Of String, String), ByVal stepToRun As Action)
        ' The current folder is saved so the Finally block can put it back even when stepToRun
        ' throws.
        Dim installed As String = GlobalState.InstallFolder
        ' A fresh GUID in "N" form (32 hex digits, no dashes) gives each call its own folder, so
        ' runs never share files.
        Dim temp As String = Path.Combine(Path.GetTempPath(), "dv" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(temp, "Tables"))
        For Each f As String In Directory.GetFiles(Path.Combine(installed, "Tables"))
            IO.File.Copy(f, Path.Combine(temp, "Tables", Path.GetFileName(f)))
        Next
        ' WriteAllText replaces a file that already exists, so an extra entry named like a shipped
        ' table overrides it in the copy.
        For Each kv In extra
            IO.File.WriteAllText(Path.Combine(temp, "Tables", kv.Key), kv.Value)
        Next
        ' Changing the folder does not reload anything by itself, so stepToRun must call
        ' LoadDataFiles to see the extra files, as the callers do.
        GlobalState.InstallFolder = temp
        Try
            stepToRun()
        Finally
            GlobalState.InstallFolder = installed
            ' The reload runs after the folder is restored and before the copy is deleted. Later
            ' tests therefore see only the shipped tables again.
            ReportModule.LoadDataFiles(False)
            Directory.Delete(temp, True)
        End Try
    End Sub

    ' ---- table exports (QxCellTemplateClick, ScaleAACellClick, Scale2dTable) ----

    <Theory>
    <InlineData("QxCellTemplateClick", "DV24M", False)>
    <InlineData("ScaleAACellClick", "DVIS24", True)>
    Public Sub ChosenTableIsWrittenAsAgesAndRatesToANewSheetOrNewWorkbook(ByVal id As String, ByVal name As String, ByVal inNewBook As Boolean)
        Dim book As Excel.Workbook = NewBook()
        ' The count is taken after NewBook, so the assertions below measure only the workbook the
        ' export adds.
        Dim books As Integer = Session.ExcelApp.Workbooks.Count
        Enabled(Sub() Answer(Sub() Run("click " & id),
            Sub(f)
                With CType(f, FrmStdMortality)
                    Pick(CType(f, FrmStdMortality), name)
                    .ObNewBook.Checked = inNewBook
                    .ObActiveBook.Checked = Not inNewBook
                    .BtnOK.PerformClick()
                End With
            End Sub))
        Dim ws As Excel.Worksheet
        If inNewBook Then
            ' With a new workbook chosen, the book made by NewBook keeps its single sheet and the
            ' table goes to the new book's first sheet.
            Assert.Equal(books + 1, Session.ExcelApp.Workbooks.Count)
            Assert.Equal(1, book.Sheets.Count)
            ws = CType(Session.ExcelApp.ActiveWorkbook.Worksheets(1), Excel.Worksheet)
        Else
            ' With the active book chosen, no workbook is added and the table is written to a
            ' second sheet in the same book.
            Assert.Equal(books, Session.ExcelApp.Workbooks.Count)
            Assert.Equal(2, book.Sheets.Count)
            ws = CType(book.Sheets(2), Excel.Worksheet)
        End If
        ' Name over the table, on the darker theme fill, then from row 5 one age (column C) and
        ' rate (column D) a row.
        Assert.Equal(name, Cell(ws, 4, 2))
        Assert.Equal(3, ws.Cells(4, 2).Interior.ThemeColor)
        Dim rows = Shipped(name & ".csv")
        ' Each shipped row {age, rate} must appear in columns C and D, with row i of the file on
        ' sheet row 5 + i.
        For i As Integer = 0 To rows.Count - 1
            Assert.Equal(rows(i), {CDbl(Cell(ws, 5 + i, 3)), CDbl(Cell(ws, 5 + i, 4))})
        Next
        ' The cell below the last age must be empty, so the export writes no rows beyond the file.
        Assert.Null(Cell(ws, 5 + rows.Count, 3))
    End Sub

    <Fact>
    Public Sub ProjectionScalesAreStackedAsAgeByYearBlocks()
        Dim book As Excel.Workbook = NewBook()
        ' The added table has two years (2021, 2022) and two ages (60, 61), so the position of its
        ' values can be checked by hand.
        Dim second As String = "Kind,scale2d" & vbLf & "Name,DVPS99" & vbLf & "Description,Second" & vbLf &
                               "Age,2021,2022" & vbLf & "60,0.01,0.02" & vbLf & "61,0.03,0.04" & vbLf
        WithTables(New Dictionary(Of String, String) From {{"DVPS99.csv", second}},
            Sub()
                ' Tables are reloaded inside WithTables so that the form lists DVPS99 next to the
                ' shipped ones.
                ReportModule.LoadDataFiles(False)
                Enabled(Sub() Answer(Sub() Run("click Scale2dTable"),
                    Sub(f)
                        With CType(f, FrmStdMortality)
                            Pick(CType(f, FrmStdMortality), "DVPS24")
                            Pick(CType(f, FrmStdMortality), "DVPS99")
                            .ObActiveBook.Checked = True
                            .BtnOK.PerformClick()
                        End With
                    End Sub))
            End Sub)
        Dim ws As Excel.Worksheet = CType(book.Sheets(2), Excel.Worksheet)
        ' Block 1 from row 3: description, name, a blank row, the years, then one row per age.
        Dim rows = Shipped("DVPS24.csv")
        Assert.Equal("DVPS24", Cell(ws, 4, 2))
        ' Row 6 holds the years 2020 to 2030 in columns C to M, 11 in all.
        Assert.Equal(Enumerable.Range(2020, 11).Select(Function(y) CDbl(y)), Enumerable.Range(3, 11).Select(Function(c) CDbl(Cell(ws, 6, c))))
        For r As Integer = 7 To 6 + rows.Count
            Dim row As Integer = r
            ' Each age row holds the age in column B and then 11 rates, 12 values in all, equal to
            ' one shipped line.
            Assert.Equal(rows(r - 7), Enumerable.Range(2, 12).Select(Function(c) CDbl(Cell(ws, row, c))))
        Next
        ' Block 2 two blank rows lower.
        Dim top As Integer = 2 + rows.Count + 6
        Assert.Equal({"Second", "DVPS99"}, {Cell(ws, top + 1, 2), Cell(ws, top + 2, 2)})
        Assert.Equal({2021.0, 2022.0}, {CDbl(Cell(ws, top + 4, 3)), CDbl(Cell(ws, top + 4, 4))})
        ' The age-61 row (top + 6) is the second age row of the added block, after age 60 on top +
        ' 5. It has to hold 0.03 for 2021 and 0.04 for 2022.
        Assert.Equal({61.0, 0.03, 0.04}, {CDbl(Cell(ws, top + 6, 2)), CDbl(Cell(ws, top + 6, 3)), CDbl(Cell(ws, top + 6, 4))})
    End Sub

    <Fact>
    Public Sub ListWritesTheSummaryWorkbook()
        NewBook()
        Dim books As Integer = Session.ExcelApp.Workbooks.Count
        ' List needs no selection; it writes the summary into a new workbook.
        Enabled(Sub() Answer(Sub() Run("click QxCellTemplateClick"),
            Sub(f) CType(f, FrmStdMortality).BtnList.PerformClick()))
        Assert.Equal(books + 1, Session.ExcelApp.Workbooks.Count)
        Dim ws = CType(Session.ExcelApp.ActiveWorkbook.Worksheets(1), Excel.Worksheet)
        ' From row 5: #, name, description, ages, source without ".csv"; then, after a blank row, the data files.
        For i As Integer = 1 To GlobalState.RecordCount
            Dim row As Integer = 4 + i
            With GlobalState.Records(i)
                Assert.Equal(New Object() {CDbl(i), .Name, .Description, CDbl(.MinAge), CDbl(.MaxAge), Path.GetFileNameWithoutExtension(.Source)},
                             Enumerable.Range(1, 6).Select(Function(c) Cell(ws, row, c)))
            End With
        Next
        ' The file names start one row below the blank row that follows the records, in column B.
        ' ExcelReport.StartRow is used as the number of files, matching the count that the
        ' malformed-file test checks it against.
        Assert.Equal(ShippedFiles().Select(Function(t) CObj(t(0))),
                     Enumerable.Range(1, ExcelReport.StartRow).Select(Function(i) Cell(ws, 5 + GlobalState.RecordCount + i, 2)))
    End Sub

    <Fact>
    Public Sub OkWithNothingSelectedIsASelectionErrorAndRightClickShowsTheDetails()
        Dim book As Excel.Workbook = NewBook()
        Dim messages As List(Of String) = Nothing
        ' Two message boxes are answered: the selection error from OK and the details from the
        ' second right-click. The first right-click, made with nothing selected, is expected to
        ' show no message.
        Enabled(Sub() messages = Answer(Sub() Run("click ScaleAACellClick"),
            New Action(Of Form)(Sub(f)
                      With CType(f, FrmStdMortality)
                          .BtnOK.PerformClick()
                          RightClick(.LbQxTables)
                          .LbQxTables.SelectedIndex = 0
                          RightClick(.LbQxTables)
                          .BtnCancel.PerformClick()
                      End With
                  End Sub), Dismiss, Dismiss))
        Assert.Equal("Error|Selection Error", messages(0))
        With MortalityModule.PrimaryHeaders(1)
            ' The details message joins the name, description, age range and source of the first
            ' scale header, separated by the fixed numeric pieces shown.
            Assert.EndsWith("|" & .Name & "20272" & .Description & "21788" & .MinAge & "21862" & .MaxAge & "21886" & .Source, messages(1))
        End With
        ' Cancel after the errors writes nothing, so the book still has one sheet.
        Assert.Equal(1, book.Sheets.Count)
    End Sub

    ' ---- About (XlaAbout), licence sheet, admin panel ----

    <Fact>
    Public Sub AboutShowsNameLicenseeRegistrationAndHardwareIdAndCopyPutsTheIdOnTheClipboard()
        NewBook()
        Dim fields As String() = Nothing
        ' These two fields feed the licensee and registration labels. They are cleared in Finally
        ' so other tests see them empty.
        ExcelReport.Region = "Test Licensee"
        ExcelReport.Notes = "REG-0001"
        Try
            Dim messages = Answer(Sub() Run("click XlaAbout"),
                New Action(Of Form)(Sub(f)
                          With CType(f, FrmAbout)
                              fields = {.LblSoftwareName.Text, .LblClientName.Text, .LblRegNumber.Text, .LblHardwareID.Text}
                              .BtnCopyID.PerformClick()
                              .BtnOK.PerformClick()
                          End With
                      End Sub), Dismiss)
            Assert.Equal({"DorsaVan " & GetType(ReportModule).Assembly.GetName().Version.ToString(), "Test Licensee", "REG-0001", ExcelReport.Author}, fields)
            ' The hardware ID is four groups of four uppercase hex digits joined by dashes, such
            ' as 0A1B-2C3D-4E5F-6071.
            Assert.Matches("^[0-9A-F]{4}(-[0-9A-F]{4}){3}$", ExcelReport.Author)
            Assert.Equal({"DorsaVan|Hardware ID has been copied into the clipboard: " & ExcelReport.Author}, messages)
            Assert.Equal(ExcelReport.Author, Clipboard.GetText())
        Finally
            ExcelReport.Region = ""
            ExcelReport.Notes = ""
        End Try
    End Sub

    <Fact>
    Public Sub InfoListsTheLinesAndListBuildsTheProtectedLicenceSheet()
        NewBook()
        Dim shown As List(Of String) = Nothing
        Dim books As Integer = Session.ExcelApp.Workbooks.Count
        ' OK on the list only closes it: no sheet, and About stays open.
        Answer(Sub() Run("click XlaAbout"),
            New Action(Of Form)(Sub(f)
                      ' Info opens the list and OK on it closes it. The About handler then clicks
                      ' OK on the About box itself.
                      CType(f, FrmAbout).BtnInfo.PerformClick()
                      CType(f, FrmAbout).BtnOK.PerformClick()
                  End Sub),
            Sub(f) CType(f, FrmStdMortality).BtnCancel.PerformClick())
        Assert.Equal(books, Session.ExcelApp.Workbooks.Count)
        Answer(Sub() Run("click XlaAbout"),
            New Action(Of Form)(Sub(f) CType(f, FrmAbout).BtnInfo.PerformClick()),
            Sub(f)
                With CType(f, FrmStdMortality)
                    shown = .LbQxTables.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToList()
                    shown.Insert(0, .LblSelect.Text)
                    .BtnList.PerformClick()
                End With
            End Sub)
        ' The first entry is the label text (the token). It is followed by "Qx01: " to "Qx15: "
        ' with Lines(1) to Lines(15); the format "00" pads 1 to "01".
        Assert.Equal({GlobalState.Token}.Concat(Enumerable.Range(1, 15).Select(Function(i) "Qx" & i.ToString("00") & ": " & GlobalState.Lines(i))), shown)
        Assert.Equal(books + 1, Session.ExcelApp.Workbooks.Count)
        Dim ws = CType(Session.ExcelApp.ActiveWorkbook.Worksheets(1), Excel.Worksheet)
        Assert.Equal({GlobalState.ProgramTitle, GlobalState.Token}, {Cell(ws, 1, 1), Cell(ws, 7, 1)})
        ' Rows 9 to 23 of column B hold Lines(1) onward. Prefixing "" turns an empty cell's
        ' Nothing into "" so empty lines compare equal.
        Assert.Equal(GlobalState.Lines.Skip(1), Enumerable.Range(9, 15).Select(Function(r) CStr("" & Cell(ws, r, 2))))
        ' Cell A27 must hold a number of one to eight digits, and the sheet must end up protected.
        Assert.Matches("^\d{1,8}$", CStr(Cell(ws, 27, 1)))
        Assert.True(ws.ProtectContents)
    End Sub

    <Fact>
    Public Sub AWrongCodeWordOpensNothing()
        NewBook()
        ' A wrong word gets no panel and no message, so the list of messages stays empty.
        Assert.Empty(Answer(Sub() Run("click XlaAbout"),
            New Action(Of Form)(Sub(f) RightClick(CType(f, FrmAbout).LblBackdoor)), Typed("WRONG")))
    End Sub

    <Fact>
    Public Sub ResetAsksThenReinitialisesAndReloadsTheTables()
        NewBook()
        Dim loaded As Integer = GlobalState.RecordCount
        ' The value starts at -1 so a handler that never ran cannot pass for zero.
        Dim afterCancel As Integer = -1
        ExcelReport.ShowErrors = True
        ' The record count is cleared to zero, so only a real reload can bring it back to the
        ' loaded value.
        GlobalState.RecordCount = 0
        Try
            Dim messages = Admin(
                New Action(Of Form)(Sub(f)
                          ' The first Reset is answered Cancel, leaving the count at zero; the
                          ' second is answered OK and reinitialises and reloads. The same
                          ' confirmation text is shown both times.
                          CType(f, FrmTest).BtnReset.PerformClick()
                          afterCancel = GlobalState.RecordCount
                          CType(f, FrmTest).BtnReset.PerformClick()
                      End Sub), Reply(DialogResult.Cancel), Reply(DialogResult.OK))
            Assert.Equal(0, afterCancel)
            Assert.Equal(Enumerable.Repeat(GlobalState.ProgramTitle & "|" & ReportModule.SERVICE_MESSAGES_ARRAY(3), 2), messages)
            Assert.False(ExcelReport.ShowErrors)
            Assert.Equal(loaded, GlobalState.RecordCount)
        Finally
            ExcelReport.ShowErrors = False
            ' The shipped tables are reloaded only if the reset did not already reload them, for
            ' example when an assertion failed first.
            If GlobalState.RecordCount = 0 Then ReportModule.LoadDataFiles(False)
        End Try
    End Sub

    <Fact>
    Public Sub PathsShowTheInstallAndTablesFolders()
        NewBook()
        Dim messages = Admin(New Action(Of Form)(Sub(f) CType(f, FrmTest).BtnShowPaths.PerformClick()), Dismiss)
        ' The install folder is the assembly's own, not that of a shadow copy (the test runner makes one).
        Dim folder As String = Path.GetDirectoryName(New Uri(GetType(ReportModule).Assembly.CodeBase).LocalPath)
        Assert.Equal({"Administration|Program paths:" & vbCrLf & vbCrLf & folder & vbCrLf & Path.Combine(folder, "Tables") & vbCrLf &
                      ExcelReport.SourcePath & vbCrLf & folder & "34234"}, messages)
    End Sub

    <Theory>
    <InlineData("BtnMrdInfo", True)>
    <InlineData("BtnNrInfo", True)>
    <InlineData("BtnNrInfo", False)>
    Public Sub AdminListsShowAndPrintToANewWorkbook(ByVal button As String, ByVal print As Boolean)
        NewBook()
        ' The data files (export 6) or the state dump (export 7).
        Dim names As String() = If(button = "BtnMrdInfo",
            ShippedFiles().Select(Function(t) t(0)).ToArray(),
            Enumerable.Range(0, ExcelReport.ErrorCount).Select(Function(i) CStr(ExcelReport.CellValues(i, 0))).ToArray())
        Dim heading As String = Nothing, caption As String = Nothing
        Dim lines As List(Of String) = Nothing
        Dim books As Integer = Session.ExcelApp.Workbooks.Count
        Dim handlers As New List(Of Action(Of Form)) From {
            New Action(Of Form)(Sub(f)
                      Dim b As Button = CType(CType(f, FrmTest).Controls.Find(button, True)(0), Button)
                      ' The caption is the label whose Top lies strictly between the button's top
                      ' and bottom, the label on the same row. Single fails if there is none or
                      ' more than one.
                      caption = f.Controls.OfType(Of Label)().Single(Function(l) l.Top > b.Top AndAlso l.Top < b.Bottom).Text
                      b.PerformClick()
                  End Sub),
            New Action(Of Form)(Sub(f)
                      With CType(f, FrmList)
                          heading = .LblHeading.Text
                          lines = .LbInfo.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToList()
                          ' Printing raises one message, answered by the extra Dismiss added
                          ' below. Exit closes the list without writing anything.
                          If print Then .BtnList.PerformClick() Else .BtnExit.PerformClick()
                      End With
                  End Sub)}
        If print Then handlers.Add(Dismiss)
        Dim messages = Admin(handlers.ToArray())
        ' The caption beside the button names its list.
        Assert.Equal(If(button = "BtnMrdInfo", "Информация по смете", "Информация по НР"), caption)
        ' The heading ends with the count, as in " - 12; " for twelve names.
        Assert.EndsWith(" - " & names.Length & "; ", heading)
        ' Each line starts with its name up to the first space, so the names compared must contain
        ' no spaces.
        Assert.Equal(names, lines.Select(Function(l) l.Split(" "c)(0)))
        ' The seventh line of the state dump must end with the hardware ID.
        If button = "BtnNrInfo" Then Assert.EndsWith(ExcelReport.Author, lines(6))
        If Not print Then
            Assert.Equal(books, Session.ExcelApp.Workbooks.Count)
            Return
        End If
        Assert.Equal({"1182|24244"}, messages)
        Assert.Equal(books + 1, Session.ExcelApp.Workbooks.Count)
        Dim ws = CType(Session.ExcelApp.ActiveWorkbook.Worksheets(1), Excel.Worksheet)
        ' From row 4: number and name.
        Assert.Equal(Enumerable.Range(1, names.Length).Select(Function(i) CObj(CDbl(i))), Enumerable.Range(4, names.Length).Select(Function(r) Cell(ws, r, 1)))
        Assert.Equal(names, Enumerable.Range(4, names.Length).Select(Function(r) CStr(Cell(ws, r, 2))))
        Assert.Null(Cell(ws, 4 + names.Length, 1))
    End Sub

    ' ---- Help (XlaHelp) and Website (WebsiteLink) ----

    <Fact>
    Public Sub HelpTellsTheGuideIsMissing()
        NewBook()
        ' The file name is a hidden string: the guide looked for is <install folder>34234.
        Assert.False(IO.File.Exists(GlobalState.InstallFolder & "34234"))
        ' A single message is raised and answered by Dismiss; both its title and text are fixed
        ' numeric strings.
        Assert.Equal({"1182|34264"}, Answer(Sub() Run("click XlaHelp"), Dismiss))
    End Sub

    <Fact>
    Public Sub WebsiteStartFailsOnTheHiddenAddressAndTheHandlerSaysSo()
        NewBook()
        ' The address is a hidden string, "34960" here, so the start fails by rule.
        Assert.Equal({"DorsaVan|" & ci_strTooBusyErr}, Answer(Sub() Run("click WebsiteLink"), Dismiss))
    End Sub

    ' ---- start-up module (issue 5) and start-up warnings ----

    <Fact>
    Public Sub LoadFillsAllThreeKindsAndTheyAreFoundByName()
        NewBook()
        Dim files = ShippedFiles()
        ' Each loaded count must equal the number of shipped files of that Kind: qx to records,
        ' scale to primary headers, scale2d to secondary headers.
        Assert.Equal({Count("qx"), Count("scale"), Count("scale2d")},
                     {GlobalState.RecordCount, MortalityModule.PrimaryHeaderCount, MortalityModule.SecondaryHeaderCount})
        For Each t As String() In files
            ' The name is lowercased before lookup, so every uppercase table name must still be
            ' found.
            Dim name As String = LCase(t(2))
            Dim found As GlobalState.ProfileRecord
            Select Case t(1)
                Case "qx" : found = GlobalState.Records(CurveSheetReader.FindTableIndex(name))
                Case "scale" : found = MortalityModule.PrimaryHeaders(MortalityModule.FindPrimaryHeaderIndex(name))
                Case Else : found = MortalityModule.SecondaryHeaders(MortalityModule.FindSecondaryHeaderIndex(name))
            End Select
            Assert.Equal({t(0), t(2)}, {found.Source, found.Name})
        Next
        ' For each table the row for age 65 is taken. In the 2d table, index 1 is the 2020 column,
        ' so index 6 is the 2025 value that Get2dScale should return.
        Dim rows = {Shipped("DV24M.csv"), Shipped("DVIS24.csv"), Shipped("DVPS24.csv")}.Select(Function(r) r.First(Function(x) x(0) = 65)).ToArray()
        Enabled(Sub()
                    Run("B2 =GetMort(""DV24M"",65)")
                    Run("B3 =GetScale(""DVIS24"",65)")
                    Run("B4 =Get2dScale(""DVPS24"",65,2025)")
                End Sub)
        Assert.Equal({rows(0)(1), rows(1)(1), rows(2)(6)}, {CDbl(Sheet.Range("B2").Value), CDbl(Sheet.Range("B3").Value), CDbl(Sheet.Range("B4").Value)})
    End Sub

    <Fact>
    Public Sub AMalformedDataFileIsSkippedAndTheRestLoad()
        NewBook()
        ' The expected counts are those of the shipped files alone, so the malformed file must add
        ' nothing to any kind or to the file count.
        Dim expected As Integer() = {Count("qx"), Count("scale"), Count("scale2d"), ShippedFiles().Count}
        ' The rate "abc" does not parse as a number, which makes the whole file malformed.
        Dim bad As String = "Kind,qx" & vbLf & "Name,BAD" & vbLf & "Age,Rate" & vbLf & "20,abc" & vbLf
        WithTables(New Dictionary(Of String, String) From {{"DV00BAD.csv", bad}},
            Sub()
                ' Loading with True reports the skipped files in one message; the file name
                ' follows "Skipped:" and a line break.
                Dim messages = Answer(Sub() ReportModule.LoadDataFiles(True), Dismiss)
                Assert.EndsWith("Skipped:" & vbCrLf & "DV00BAD.csv", messages(0))
                Assert.Equal(expected, {GlobalState.RecordCount, MortalityModule.PrimaryHeaderCount, MortalityModule.SecondaryHeaderCount, ExcelReport.StartRow})
                ' A lookup that finds nothing returns 0, which is not a valid 1-based record
                ' index.
                Assert.Equal(0, CurveSheetReader.FindTableIndex("BAD"))
            End Sub)
    End Sub

    <Fact>
    Public Sub WithoutAKeyFileTheStartLeavesTheProductDisabledAndWarnsOfNothing()
        NewBook()
        ' The key file's path is a hidden string, so it resolves to the id.
        Assert.False(IO.File.Exists("24754"))
        ' The start-up steps are run in this order, and none may show a message when there is no
        ' key file.
        Assert.Empty(Answer(Sub()
                                ReportModule.Initialize()
                                ReportModule.BuildReportLines()
                                ReportModule.LoadDataFiles(False)
                                ActuarialHelpers.CheckExpiryWarnings()
                                ActuarialHelpers.CheckInstanceLimit()
                            End Sub))
        Assert.False(ExcelReport.IsEnabled)
        Assert.False(ExcelReport.IsComplete)
    End Sub

    <Theory>
    <InlineData(True, False, 30, "1182|243403024362")>
    <InlineData(True, False, 31, "")>
    <InlineData(False, True, 7, "1182|24340724560")>
    <InlineData(False, True, 8, "")>
    Public Sub ExpiryWarningsFollowTheLicenceTypeAndItsWindow(ByVal typeA As Boolean, ByVal typeB As Boolean, ByVal daysLeft As Long, ByVal expected As String)
        NewBook()
        ' Only one licence type is set for each case. BatchSize and RetryCount are set to 30 and
        ' 7, the two window sizes the cases test.
        ExcelReport.HasErrors = typeA
        ExcelReport.IsVisible = typeB
        ExcelReport.FileSize = daysLeft
        ExcelReport.BatchSize = 30
        ExcelReport.RetryCount = 7
        Try
            ' A warning is expected exactly at the window size (30 or 7 days left) and none one
            ' day outside it (31 or 8), so the boundary is inclusive.
            Dim messages = Answer(Sub() ActuarialHelpers.CheckExpiryWarnings(), If(expected = "", New Action(Of Form)() {}, {Dismiss}))
            Assert.Equal(If(expected = "", New String() {}, {expected}), messages)
        Finally
            ' Initialize puts the licence fields back so the values set here do not leak into
            ' later tests.
            ReportModule.Initialize()
        End Try
    End Sub

    <Fact>
    Public Sub InstanceLimitWarnsWhenMoreCopiesRunThanAllowed()
        NewBook()
        ExcelReport.HasErrors = True
        ExcelReport.IsDraft = True
        ' With the allowed count set to 0, any running copy exceeds it. The expected warning
        ' carries that count as the separate "0".
        ExcelReport.Total = 0
        Try
            Assert.Equal({"1182|22290" & "0" & "22400"}, Answer(Sub() ActuarialHelpers.CheckInstanceLimit(), Dismiss))
        Finally
            ReportModule.Initialize()
        End Try
    End Sub

End Class
