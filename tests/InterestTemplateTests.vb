Imports System.Globalization
Imports System.Linq
Imports ActuarialWorkbook
Imports App.Runtime
Imports ExcelMortality
Imports ExcelReporting

''' <summary>
''' The templates written through FrmIntAndMort (factor templates and the interest-rate range) and
''' the four lump-sum templates, run from the host at C3 of a new workbook; then the rules of the
''' report-writer helpers they rest on. Labels, titles and function names are hidden-string ids.
''' </summary>
Public Class InterestTemplateTests

    ' Points of a new interest range for the list items 0 (single rate), 1 (select and ultimate),
    ' 2 (deferred with an immediate certain period) and 3 (segmented).
    Private Shared ReadOnly Points() As Integer = {0, 4, 5, 3}

    Private Shared Function NewBook(Optional ByVal anchor As String = "C3") As Excel.Worksheet
        Session.ExcelApp.Workbooks.Add()
        Run("select " & anchor)
        Return Sheet
    End Function

    Private Shared Function Text(ByVal v As Object) As String
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ' The n cells below C3 in column C + col, space-separated.
    Private Shared Function Down(ByVal col As Integer, ByVal n As Integer) As String
        Return String.Join(" ", Enumerable.Range(1, n).Select(Function(i) Text(Sheet.Range("C3").Offset(i, col).Value)))
    End Function

    ' A two-column interest range (years, rates) that LoadNamedRanges lists as an interest range.
    Private Shared Sub AddRateRange(ByVal name As String, ByVal firstCell As String)
        Dim cells As Excel.Range = Sheet.Range(firstCell).Resize(3, 2)
        cells.Value = New Object(,) {{5, 0.05}, {10, 0.04}, {999, 0.04}}
        Session.ExcelApp.ActiveWorkbook.Names.Add(name, cells)
    End Sub

    ' FrmIntAndMort: the interest item, then "new:Name" or "old:Name" for its range, then each
    ' named mortality button (each opens a FrmMortality, answered by the next Table handler), OK.
    Private Shared Function Dialog(ByVal item As Integer, ByVal range As String, ByVal ParamArray buttons() As String) As Action(Of Form)
        Return Dialog(item, range, "BtnOk", buttons)
    End Function

    Private Shared Function Dialog(ByVal item As Integer, ByVal range As String, ByVal last As String, ByVal buttons() As String) As Action(Of Form)
        Return Sub(f)
                   Dim d As DorsaVan.FrmIntAndMort = CType(f, DorsaVan.FrmIntAndMort)
                   d.LbIntRate.SelectedIndex = item
                   If range.StartsWith("new:") Then
                       d.ObNewRange.Checked = True
                       d.TbIntRangeName.Text = range.Substring(4)
                   ElseIf range.StartsWith("old:") Then
                       d.ObExistingRange.Checked = True
                       d.CmbIntRangeName.SelectedIndex = d.CmbIntRangeName.Items.IndexOf(range.Substring(4))
                   End If
                   For Each b As String In buttons.Concat(last.Split(" "c))
                       CType(d.Controls.Find(b, True)(0), Button).PerformClick()
                   Next
               End Sub
    End Function

    ' FrmMortality: a digit picks that standard table of the list; other text names a new table.
    Private Shared Function Table(ByVal choice As String) As Action(Of Form)
        Return Sub(f)
                   Dim m As DorsaVan.FrmMortality = CType(f, DorsaVan.FrmMortality)
                   If IsNumeric(choice) Then
                       m.ObStd.Checked = True
                       m.CmbStandard.SelectedIndex = CInt(choice)
                   Else
                       m.ObCus.Checked = True
                       m.ObNewRange.Checked = True
                       m.TbQxRangeName.Text = choice
                   End If
                   m.BtnOK.PerformClick()
               End Sub
    End Function

    ' Every filled cell of the active sheet and the workbook's names and sheets.
    Private Shared Function Snapshot() As String
        Dim book As Excel.Workbook = Session.ExcelApp.ActiveWorkbook
        Dim cells As New List(Of String)
        For Each c As Excel.Range In Sheet.UsedRange
            If c.Value IsNot Nothing Then cells.Add(c.Address() & "=" & Text(c.Value))
        Next
        Return String.Join(";", cells) & "|" & book.Names.Count & "|" & book.Sheets.Count
    End Function

    ' Puts "old" in the last row of the area the template clears and "keep" just below it, so the
    ' template asks before overwriting (answered Yes), then checks its label and value columns and
    ' the cleared area.
    Private Shared Sub CheckBlock(ByVal areaRows As Integer, ByVal title As String, ByVal labels As String, ByVal values As String, ByVal click As Action, ByVal ParamArray dialogs() As Action(Of Form))
        Dim n As Integer = labels.Split(" "c).Length
        Sheet.Range("C3").Offset(areaRows - 1, 0).Value = "old"
        Sheet.Range("C3").Offset(areaRows, 0).Value = "keep"
        Enabled(Sub() Answer(click, dialogs.Concat({Reply(DialogResult.Yes)}).ToArray()))
        Assert.Equal(title, Text(Sheet.Range("C3").Value))
        Assert.Equal(labels, Down(0, n))
        Assert.Equal(values, Down(1, n))
        Assert.Null(Sheet.Range("C3").Offset(areaRows - 1, 0).Value)
        Assert.Equal("keep", Text(Sheet.Range("C3").Offset(areaRows, 0).Value))
    End Sub

    ' The seven factor templates of FrmIntAndMort. tables: "Button=choice" for each mortality
    ' button (see Table). The result formula calls function id fn with the value cells, a new or
    ' existing name taking the place of its cell; the same arguments given to the worksheet
    ' function udf of Main.vb give a number. No udf where it cannot: a new table is read through
    ' CallByName with a hidden-string property name (ReadRateTable), and PVFacCertain refuses
    ' the template's payment timing, the hidden string 18092.
    <Theory>
    <InlineData("PVSingleTemplate", "27184", "27922", "27210 27262 27338 27392 27470 27522 27580 21670 27652 27702 27772 27854",
        "BtnPrmDef=1 BtnPrmImm=0", 0, "", "DV24M 0 DV24F 0 0 0.045 12 58 65 999 0 4", "PVFacSingle")>
    <InlineData("PVJointSurvivorTemplate", "28034", "28990", "28052 28120 28212 28284 28380 28450 28544 28618 27470 27522 27580 28716 28744 28782 28878 28928 27652 27702 27772 27854",
        "BtnPrmDef=0 BtnSecDef=1 BtnPrmImm=QxPI BtnSecImm=QxSI", 1, "new:IntJS", "DV24F 0 DV24M 0 QxPI 0 QxSI 0 1 IntJS 12 1 0.5 0 58 55 65 999 0 4", "")>
    <InlineData("PVCertainTemplateClick", "29110", "29286", "27470 27522 27580 29138 29202 27702 27854",
        "", 3, "new:IntSeg", "2 IntSeg 12 18092 5 20 4", "")>
    <InlineData("ConCertainTemplateClick", "29392", "29660", "21636 29412 27470 27522 27580 29470 29570 21670 27854",
        "BtnPrmImm=1", 0, "", "DV24M 0 0 0.045 12 0 5 58 4", "ConversionFactorCC")>
    <InlineData("ConJointSurvivorTemplateClick", "29800", "29972", "8190 29820 8264 29894 27470 27522 27580 28716 28744 29470 29570 28878 28928 27854",
        "BtnPrmImm=1 BtnSecImm=0", 2, "new:IntDef", "DV24M 0 DV24F 0 1 IntDef 12 1 0.5 0 0 58 55 4", "ConversionFactorJS")>
    <InlineData("ConLimitedInsTemplateClick", "30104", "30402", "21636 29412 27470 27522 27580 29470 29570 30124 30196 21670 30268 30324 27854",
        "BtnPrmImm=0", 0, "", "DV24F 0 0 0.045 12 0 0 1 62 58 1000 200 4", "ConversionFactorLI")>
    <InlineData("ActuarialEquivTemplateClick", "30522", "30588", "27210 27262 27338 27392 27470 27522 27580 30542 30570 27854",
        "BtnPrmDef=1 BtnPrmImm=0", 1, "old:IntOld", "DV24M 0 DV24F 0 1 IntOld 12 65 55 4", "ActEquiv")>
    Public Sub FactorTemplateWritesItsBlock(ByVal id As String, ByVal fn As String, ByVal title As String, ByVal labels As String,
                                           ByVal tables As String, ByVal item As Integer, ByVal range As String, ByVal values As String, ByVal udf As String)
        Dim ws As Excel.Worksheet = NewBook()
        If range.StartsWith("old:") Then AddRateRange(range.Substring(4), "H3")
        Dim choices() As String = tables.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim handlers As New List(Of Action(Of Form)) From {Dialog(item, range, choices.Select(Function(c) c.Split("="c)(0)).ToArray())}
        handlers.AddRange(choices.Select(Function(c) Table(c.Split("="c)(1))))
        Dim rangeName As String = If(range.StartsWith("new:"), range.Substring(4), "")
        Dim newPoints As Integer = If(rangeName = "", 0, Points(item))
        Dim n As Integer = labels.Split(" "c).Length
        CheckBlock(n + 2 + If(newPoints > 0, newPoints + 2, 0), title, labels, values, Sub() Run("click " & id), handlers.ToArray())

        ' Formula row: the names this test gave (new tables, the range) go in by name.
        Dim newTables() As String = choices.Select(Function(c) c.Split("="c)(1)).Where(Function(c) Not IsNumeric(c)).ToArray()
        Dim given As New List(Of String)(newTables)
        If range <> "" Then given.Add(range.Substring(4))
        Dim cellValues() As String = values.Split(" "c)
        Dim args As String = String.Join(",", Enumerable.Range(1, n).Select(Function(k) If(given.Contains(cellValues(k - 1)), cellValues(k - 1), "R[" & (k - n - 1) & "]C")))
        Dim result As Excel.Range = ws.Range("C3").Offset(n + 1, 1)
        Assert.Equal("=" & fn & "(" & args & ")", CStr(result.FormulaR1C1))

        ' New named ranges: the interest range below the result (its name above it, 999 as the last
        ' year) and the new tables on the Tables sheet.
        If newPoints > 0 Then
            Assert.Equal(rangeName, Text(ws.Range("C3").Offset(n + 3, 1).Value))
            Dim points As Excel.Range = ws.Range("C3").Offset(n + 4, 1).Resize(newPoints, 2)
            Assert.Equal(points.Address(), ws.Range(rangeName).Address())
            Assert.Equal("999", Text(points.Offset(newPoints - 1, 0).Resize(1, 1).Value))
        End If
        For Each name As String In newTables
            Assert.StartsWith("=Tables!", CStr(Session.ExcelApp.ActiveWorkbook.Names.Item(name).RefersTo))
        Next
        Assert.Same(ws, Sheet)

        If udf <> "" Then
            Enabled(Sub()
                        result.FormulaR1C1 = "=" & udf & "(" & args & ")"
                        result.Calculate()
                    End Sub)
            Assert.IsType(Of Double)(result.Value)
        End If
    End Sub

    ' The four lump-sum templates have no dialog; their result row is made of hidden strings only.
    ' The select-and-ultimate, deferred and segmented ones name their new interest range with a
    ' hidden-string id, which no workbook accepts as a name, so that range is not checked here.
    <Theory>
    <InlineData("LumpSumSingleSumTemplateClick", 0, "30854", "8342", "DV24F 0 0.045 58 65 0 4", "20050 27184 30680 999 30814")>
    <InlineData("LumpSumSelUltTemplateClick", 6, "30966", "31302", "DV24F 0 31214 58 65 0 4", "20050 27184 31346 31340 31418 999 30814")>
    <InlineData("LumpSumDefImmTemplateClick", 7, "31052", "31302", "DV24F 0 31240 58 65 0 4", "20050 27184 31346 31340 31418 999 30814")>
    <InlineData("LumpSumSegmentedTemplateClick", 5, "31144", "31302", "DV24F 0 31270 58 65 0 4", "20050 27184 31346 31334 31418 999 30814")>
    Public Sub LumpSumTemplateWritesItsBlock(ByVal id As String, ByVal extraRows As Integer, ByVal title As String, ByVal rateLabel As String, ByVal values As String, ByVal note As String)
        NewBook()
        CheckBlock(9 + extraRows, title, "21636 29412 " & rateLabel & " 21670 27652 27772 27854", values, Sub() Run("click " & id))
        Assert.Equal(Text(Double.Parse(note.Replace(" ", ""), CultureInfo.InvariantCulture)), Text(Sheet.Range("D11").Value))
    End Sub

    <Fact>
    Public Sub InterestRangeButtonWritesANamedRangeTheFormsOffer()
        Dim ws As Excel.Worksheet = NewBook()
        Dim messages As List(Of String) = Nothing
        ws.Range("C8").Value = "old"
        ws.Range("C9").Value = "keep"
        ' Without the single rate the list starts at select and ultimate: item 1 is the deferred range.
        Enabled(Sub() messages = Answer(Sub() Run("click InterestRangecell"), Dialog(1, "new:IntRng"), Reply(DialogResult.Yes), Dismiss))
        Assert.EndsWith("IntRng25656", messages(1))
        Assert.Equal("IntRng $D$4:$E$8 999 keep", String.Join(" ", {Text(ws.Range("D3").Value), ws.Range("IntRng").Address(), Text(ws.Range("D8").Value), Text(ws.Range("C9").Value)}))
        Assert.Null(ws.Range("C8").Value)
        ExcelReportWriter.LoadNamedRanges(Session.ExcelApp.ActiveWorkbook, ws)
        Assert.Equal(1, MortalityModule.ParameterNameCount)
        Assert.Equal("IntRng", MortalityModule.ParameterNames(1))
    End Sub

    ' One harmless mistake per job, checked by its code: nothing is written.
    <Theory>
    <InlineData("PVSingleTemplate", "C3", "cancel")>
    <InlineData("PVJointSurvivorTemplate", "C3", "protected")>
    <InlineData("PVCertainTemplateClick", "C1048570", "edge")>
    <InlineData("ConCertainTemplateClick", "C3", "empty")>
    <InlineData("ConJointSurvivorTemplateClick", "C3", "duplicate")>
    <InlineData("ConLimitedInsTemplateClick", "C3", "address")>
    <InlineData("ActuarialEquivTemplateClick", "C3", "no")>
    <InlineData("LumpSumSingleSumTemplateClick", "C3", "protected")>
    <InlineData("LumpSumSelUltTemplateClick", "XFC3", "edge")>
    <InlineData("LumpSumDefImmTemplateClick", "C3", "no")>
    <InlineData("LumpSumSegmentedTemplateClick", "C1048570", "edge")>
    <InlineData("InterestRangecell", "C3", "existing")>
    Public Sub MistakeWritesNothing(ByVal id As String, ByVal anchor As String, ByVal mistake As String)
        Dim ws As Excel.Worksheet = NewBook(anchor)
        Dim handlers As New List(Of Action(Of Form))
        Dim hasDialog As Boolean = Not id.StartsWith("LumpSum")
        Dim expected As String = ""
        Select Case mistake
            Case "cancel"
                handlers.Add(Sub(f) CType(f, DorsaVan.FrmIntAndMort).BtnCancel.PerformClick())
            Case "protected"
                ws.Protect()
                expected = Reporting.AddinMessages.ci_strAreWeGoodSheetErr
                handlers.Add(Dismiss)
            Case "edge", "no"
                If mistake = "no" Then ws.Range("C4").Value = "old"
                If hasDialog Then handlers.Add(Dialog(0, ""))
                handlers.Add(If(mistake = "no", Reply(DialogResult.No), Dismiss))
            Case "empty", "duplicate", "address"
                Dim name As String = If(mistake = "empty", "", If(mistake = "address", "AB12", "Dup"))
                If mistake = "duplicate" Then Session.ExcelApp.ActiveWorkbook.Names.Add("DUP", ws.Range("H1"))
                expected = If(mistake = "empty", ExcelReportWriter.IncRangeNameMsg, If(mistake = "address", ExcelReportWriter.NameMustBeMess, ExcelReportWriter.BadSymbMessage))
                ' The form refuses the name and stays open; the user then cancels.
                handlers.Add(Dialog(1, "new:" & name, "BtnOk BtnCancel", {}))
                handlers.Add(Dismiss)
            Case "existing"
                AddRateRange("IntOld", "H3")
                handlers.Add(Dialog(0, "old:IntOld"))
        End Select
        Dim before As String = Snapshot()
        Dim messages As List(Of String) = Nothing
        Enabled(Sub() messages = Answer(Sub() Run("click " & id), handlers.ToArray()))
        Assert.Equal(before, Snapshot())
        Assert.Contains(expected, String.Join(";", messages))
    End Sub

    ' ValidateAndClearRange takes an area that ends on the sheet's last row and column, and refuses
    ' (with a message) one that runs a row or a column further.
    <Theory>
    <InlineData(5, 5, True)>
    <InlineData(6, 5, False)>
    <InlineData(5, 6, False)>
    Public Sub ValidateAndClearRangeRefusesAnAreaOffTheSheet(ByVal rows As Integer, ByVal cols As Integer, ByVal fits As Boolean)
        Dim ws As Excel.Worksheet = NewBook()
        Dim ok As Boolean
        Dim messages As List(Of String) = Answer(Sub() ok = ExcelReportWriter.ValidateAndClearRange(ws.Range("XEZ1048572"), rows, cols), If(fits, New Action(Of Form)() {}, {Dismiss}))
        Assert.Equal(fits, ok)
    End Sub

    <Fact>
    Public Sub ValidateAndClearRangeClearsTheAreaItAccepts()
        Dim ws As Excel.Worksheet = NewBook()
        ws.Range("C3").Resize(3, 2).Value = 7
        ws.Range("D5").NumberFormat = "0.00"
        ws.Range("C6").Value = "keep"
        ws.Range("E3").Value = "keep"
        Dim ok As Boolean
        Answer(Sub() ok = ExcelReportWriter.ValidateAndClearRange(ws.Range("C3"), 3, 2), Reply(DialogResult.Yes))
        Assert.True(ok)
        Assert.Equal("C6=keep;E3=keep", String.Join(";", {"C6", "E3"}.Select(Function(a) a & "=" & Text(ws.Range(a).Value))))
        Assert.Null(ws.Range("D5").Value)
        Assert.Equal("General", CStr(ws.Range("D5").NumberFormat))
        Assert.Equal("3 3", GlobalState.AnchorRow & " " & GlobalState.AnchorColumn)
        Assert.False(ExcelReportWriter.ValidateAndClearRange(ws.Range("C3"), 0, 2))
    End Sub

    ' The result formula of a template whose value rows hold, in order: an existing projection
    ' block (prmDef), a standard table (secDef), a new custom table (prmImm), the interest range
    ' and a new projection block (secImm). With interest code 0 the interest cell is referenced.
    <Fact>
    Public Sub BuildResultFormulaPutsNamesForRangesAndReferencesForCells()
        Dim savedOptions() As GlobalState.ReportOptions = CType(MortalityModule.ReportOptionsList.Clone(), GlobalState.ReportOptions())
        Dim savedCode As Object = GlobalState.InterestKind
        Dim savedRate As Object = GlobalState.InterestArgument
        Try
            MortalityModule.ReportOptionsList(1) = New GlobalState.ReportOptions With {.Standard = 3, .ExistingQxRange = True, .QxRangeName = "ProjA"}
            MortalityModule.ReportOptionsList(3) = New GlobalState.ReportOptions With {.Standard = 1, .StandardTable = "DV24M"}
            MortalityModule.ReportOptionsList(2) = New GlobalState.ReportOptions With {.Standard = 2, .NewRangeName = "QxN"}
            MortalityModule.ReportOptionsList(4) = New GlobalState.ReportOptions With {.Standard = 3, .NewQxRangeName = "ProjN"}
            GlobalState.InterestKind = 2
            GlobalState.InterestArgument = "IntS"
            Assert.Equal("=F(ProjA,R[-4]C,QxN,IntS,ProjN)", ExcelReportWriter.BuildResultFormula("F", 5, 4, 1, 2, 3, 5))
            GlobalState.InterestKind = 0
            Assert.Equal("=F(ProjA,R[-4]C,QxN,R[-2]C,ProjN)", ExcelReportWriter.BuildResultFormula("F", 5, 4, 1, 2, 3, 5))
        Finally
            MortalityModule.ReportOptionsList = savedOptions
            GlobalState.InterestKind = savedCode
            GlobalState.InterestArgument = savedRate
        End Try
    End Sub

    ' A new range name must be neither a defined name (any case) nor text the sheet reads as cells.
    <Theory>
    <InlineData("Fresh", False, True)>
    <InlineData("rates", True, False)>
    <InlineData("AB12", False, False)>
    Public Sub NameExistsAndProbeSheetNameDecideANewRangeName(ByVal name As String, ByVal exists As Boolean, ByVal free As Boolean)
        Dim ws As Excel.Worksheet = NewBook()
        Dim savedBook As Excel.Workbook = ExcelReport.ReportWorkbook
        AddRateRange("RATES", "H3")
        ExcelReport.ReportWorkbook = Session.ExcelApp.ActiveWorkbook
        Try
            Assert.Equal(exists, ExcelReportWriter.NameExists(name))
            Assert.Equal(free, ExcelReportWriter.ProbeSheetName(ExcelReport.ReportWorkbook, ws, name))
        Finally
            ExcelReport.ReportWorkbook = savedBook
        End Try
    End Sub

    ' FrmMortality's list of existing names holds two-column tables for a custom table and
    ' projection blocks for a projection, whichever was chosen first.
    <Fact>
    Public Sub MortalityDialogListsTheExistingNamesOfTheChosenKind()
        Dim ws As Excel.Worksheet = NewBook()
        Dim book As Excel.Workbook = Session.ExcelApp.ActiveWorkbook
        ws.Range("K1").Resize(3, 2).Value = New Object(,) {{0, 0.01}, {1, 0.02}, {2, 0.03}}
        book.Names.Add("QxA", ws.Range("K1").Resize(3, 2))
        ws.Range("N1").Resize(6, 1).Value = New Object(,) {{1}, {"DV24F"}, {"DVIS24"}, {2020}, {2030}, {6}}
        book.Names.Add("ProjA", ws.Range("N1").Resize(6, 1))
        Dim lists As New List(Of String)
        Dim look As Action(Of Form) =
            Sub(f)
                Dim m As DorsaVan.FrmMortality = CType(f, DorsaVan.FrmMortality)
                For Each kind As RadioButton In {m.ObCus, m.ObPrj}
                    kind.Checked = True
                    m.ObExistingRange.Checked = True
                    lists.Add(String.Join(",", m.CmbQxRangeName.Items.Cast(Of Object)()))
                Next
                m.BtnCancel.PerformClick()
            End Sub
        Enabled(Sub() Answer(Sub() Run("click PVSingleTemplate"), Dialog(0, "", "BtnCancel", {"BtnPrmImm"}), look))
        Assert.Equal({"QxA", "ProjA"}, lists)
    End Sub

    <Fact>
    Public Sub LoadNamedRangesSortsNamesByKind()
        Dim ws As Excel.Worksheet = NewBook()
        Dim book As Excel.Workbook = Session.ExcelApp.ActiveWorkbook
        AddRateRange("IntA", "H1")
        ws.Range("K1").Resize(3, 2).Value = New Object(,) {{0, 0.01}, {1, 0.02}, {2, 0.03}}
        book.Names.Add("QxA", ws.Range("K1").Resize(3, 2))
        ws.Range("N1").Resize(6, 1).Value = New Object(,) {{1}, {"DV24F"}, {"DVIS24"}, {2020}, {2030}, {6}}
        book.Names.Add("ProjA", ws.Range("N1").Resize(6, 1))
        ws.Range("P1").Resize(3, 3).Value = New Object(,) {{"", 2020, 2021}, {0, 0.01, 0.01}, {1, 0.02, 0.02}}
        book.Names.Add("GridA", ws.Range("P1").Resize(3, 3))
        ws.Range("T1").Value = 1
        book.Names.Add("Lone", ws.Range("T1"))
        ExcelReportWriter.LoadNamedRanges(book, ws)
        Assert.Equal("IntA|QxA|ProjA|GridA", String.Join("|", {MortalityModule.ParameterNames(1), MortalityModule.TableNames(1), MortalityModule.RateNames(1), MortalityModule.ScaleNames(1)}))
        Assert.Equal("1 1 1 1", MortalityModule.ParameterNameCount & " " & MortalityModule.TableNameCount & " " & MortalityModule.RateNameCount & " " & MortalityModule.ScaleNameCount)
    End Sub

End Class
