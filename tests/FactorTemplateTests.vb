Imports System.Globalization
Imports App.Runtime
Imports ExcelMortality
Imports ExcelReporting
Imports ResourceStrings
Imports SpreadsheetCurves

''' <summary>
''' Issue 7, the templates filled in through FrmFactor (life expectancy, discounted and accumulated
''' factors, the two commutation sheets) and the projected-qx block through FrmMortality: each is
''' clicked from the host on a new workbook with the anchor C3, its dialog filled as a user would,
''' and the cells read back. Labels, formats and formula texts are hidden strings: they read as ids.
''' </summary>
Public Class FactorTemplateTests

    Private Shared Function NewSheet() As Excel.Worksheet
        Session.ExcelApp.Workbooks.Add()
        Run("select C3")
        Return Sheet
    End Function

    Private Shared Function Click(ByVal id As String, ByVal ParamArray handlers() As Action(Of Form)) As List(Of String)
        Return Answer(Sub() Enabled(Sub() Run("click " & id)), handlers)
    End Function

    ' What a cell holds for a value written to it: text that reads as a number is stored as one.
    Private Shared Function Stored(ByVal value As Object) As Object
        Dim d As Double
        If TypeOf value Is String AndAlso Not Double.TryParse(CStr(value), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return value
        Return CDbl(value)
    End Function

    ' FrmFactor: the fields the mode shows are filled, then OK; a user who is refused gives up (Cancel).
    Private Shared Function Factor(ByVal rate As String, Optional ByVal table As String = "DV24M", Optional ByVal secAge As String = "62",
                                   Optional ByVal giveUp As Boolean = False) As Action(Of Form)
        Return Sub(f)
                   With CType(f, DorsaVan.FrmFactor)
                       .CmbPrmMort.SelectedIndex = .CmbPrmMort.Items.IndexOf(table)
                       If .CmbSecMort.Visible Then .CmbSecMort.SelectedIndex = .CmbSecMort.Items.IndexOf("DV24F")
                       If .TbIntRate.Visible Then .TbIntRate.Text = rate
                       If .TbPrmAge.Visible Then .TbPrmAge.Text = "65"
                       If .TbSecAge.Visible Then .TbSecAge.Text = secAge
                       If .TbToAge.Visible Then .TbToAge.Text = "75"
                       .BtnOK.PerformClick()
                       If giveUp Then .BtnCancel.PerformClick()
                   End With
               End Sub
    End Function

    ' FrmMortality (projection forced): a new 2-D projection of DV24M by DVPS24, 2024 to 2030, 8 digits.
    Private Shared Function Projection(ByVal name As String, Optional ByVal giveUp As Boolean = False, Optional ByVal baseYear As String = "2024") As Action(Of Form)
        Return Sub(f)
                   With CType(f, DorsaVan.FrmMortality)
                       .TbQxRangeName.Text = name
                       .Ob2Dimensional.Checked = True
                       .CmbBaseTable.SelectedItem = "DV24M"
                       .CmbScaleTable.SelectedItem = "DVPS24"
                       .TbBaseYear.Text = baseYear
                       .TbProjYear.Text = "2030"
                       .CmbRound.SelectedItem = "8"
                       .BtnOK.PerformClick()
                       If giveUp AndAlso .Visible Then .BtnCancel.PerformClick()
                   End With
               End Sub
    End Function

    ' Jobs 8 and 13-16. Values: T/J the primary/joint table, R the rate, A/B the ages, E the end age.
    ' LifeExpect's arguments are (table, shift, age, digits); the other four feed no Main.vb function.
    <Theory>
    <InlineData("LifeExpecTemplateClick", "21206", "21636 29412 21670 27854", "T 0 A 4", "20050 34832 34856")>
    <InlineData("DiscountedSingleTemplateClick", "31684", "21636 29412 8342 30542 21704 27854", "T 0 R A E 4", "20050 27184 31534")>
    <InlineData("DiscountedJointSurvivorTemplateClick", "32216", "8190 29820 8264 29894 8342 31778 31822 31870 27854", "T 0 J 0 R A B E 4", "20050 28034 31938")>
    <InlineData("AccumulatedSingleTemplateClick", "32498", "21636 29412 8342 30542 8564 27854", "T 0 R A E 4", "32308 27184 32336 F 32470")>
    <InlineData("AccumulatedJointSurvivorTemplateClick", "32894", "8190 29820 8264 29894 8342 31778 31822 32600 27854", "T 0 J 0 R A B E 4", "32308 28034 32672 F 32470")>
    Public Sub FactorTemplateWritesLabelsValuesAndFormula(ByVal id As String, ByVal title As String, ByVal labels As String, ByVal values As String, ByVal note As String)
        Dim ws As Excel.Worksheet = NewSheet()
        ExcelReport.Layout = New ExcelReport.LayoutSettings()
        Dim a As Excel.Range = ws.Range("C3")
        Dim labelIds() As String = labels.Split(" "c)
        Dim codes() As String = values.Split(" "c)
        Dim n As Integer = labelIds.Length
        a.Offset(n + 1, 0).Value = "old"
        a.Offset(n + 2, 0).Value = "kept"

        ' The old cell is in the area to clear, so the writer asks first.
        Assert.Equal(1, Click(id, Factor("5"), Reply(DialogResult.Yes)).Count)

        Assert.Equal(Stored(title), a.Value)
        Dim typed As New Dictionary(Of String, Object) From {{"T", "DV24M"}, {"J", "DV24F"}, {"R", 0.05}, {"A", 65.0}, {"B", 62.0}, {"E", 75.0}}
        For i As Integer = 0 To n - 1
            Assert.Equal(Stored(labelIds(i)), a.Offset(i + 1, 0).Value)
            Assert.Equal(If(typed.ContainsKey(codes(i)), typed(codes(i)), Stored(codes(i))), a.Offset(i + 1, 1).Value)
        Next
        ' The values are input cells, on the light theme fill.
        Assert.Equal(5, a.Offset(n, 1).Interior.ThemeColor)
        ' The result formula, from hidden strings (F: the number 13 in a hidden-string format).
        Dim formula As String = note.Replace(" ", "").Replace("F", Format(13, StringTable.GetString(18236)))
        Assert.Equal(Stored(formula), a.Offset(n + 1, 1).Value)
        ' Cleared: n + 2 rows by 2 columns; no name added.
        Assert.Null(a.Offset(n + 1, 0).Value)
        Assert.Equal("kept", a.Offset(n + 2, 0).Value)
        Assert.Equal(0, CType(ws.Parent, Excel.Workbook).Names.Count)
    End Sub

    ' Jobs 22-23: the age/qx table of the chosen shipped table and the commutation columns, whose
    ' R1C1 formulas are hidden strings (with the anchor's row 3 and column 3 in them), filled down.
    <Theory>
    <InlineData("CommutationğxSingleTemplateClick", 1)>
    <InlineData("CommutationğxInsTemplateClick", 2)>
    Public Sub CommutationSheetTabulatesTheTable(ByVal id As String, ByVal mode As Integer)
        Dim ws As Excel.Worksheet = NewSheet()
        ExcelReport.Layout = New ExcelReport.LayoutSettings()
        Dim a As Excel.Range = ws.Range("C3")
        a.Offset(1, 3).Value = "old"
        a.Offset(98, 0).Value = "kept"

        Assert.Equal(1, Click(id, Factor("5"), Reply(DialogResult.Yes)).Count)

        Dim table As GlobalState.ProfileRecord = GlobalState.Records(CurveSheetReader.FindTableIndex("DV24M"))
        Dim ages As Integer = table.MaxAge - table.MinAge + 1
        Dim title, heads As String, columns() As Object
        If mode = 1 Then
            title = "34032" : heads = "33568 33576 33584"
            columns = {"33630" & 7 & "18368" & 8 & "33642", "33686" & (ages + 9) & "33718", "33736" & 6 & "18368" & 8 & "33786" & 6 & "18368" & 8 & "33810"}
            Assert.Equal(New Object() {27580.0, 34098.0, 12.0, 33534.0}, New Object() {a.Offset(3, 0).Value, a.Offset(4, 0).Value, a.Offset(3, 5).Value, a.Offset(4, 5).Value})
        Else
            title = "34132" : heads = "33854 33862 33870"
            columns = {"33878", "33630" & 6 & "18368" & 8 & "33914", "33686" & (ages + 9) & "33718"}
            Assert.Equal(New Object() {34098.0, 33820.0}, New Object() {a.Offset(3, 0).Value, a.Offset(3, 5).Value})
        End If
        Assert.Equal(Stored(title), a.Value)
        Assert.Equal(New Object() {8342.0, 0.05}, New Object() {a.Offset(2, 0).Value, a.Offset(2, 5).Value})
        Dim head() As String = ("33516 DV24M 33526 " & heads).Split(" "c)
        For c As Integer = 0 To 5
            Assert.Equal(Stored(head(c)), a.Offset(6, c).Value)
        Next
        For k As Integer = 0 To ages - 1
            Assert.Equal(CDbl(table.MinAge + k), a.Offset(7 + k, 0).Value)
            Assert.Equal(table.Rates(table.MinAge + k), a.Offset(7 + k, 1).Value)
            Assert.Equal(If(k = 0, 10000000.0, 33966.0), a.Offset(7 + k, 2).Value)
            For c As Integer = 0 To 2
                Assert.Equal(Stored(columns(c)), a.Offset(7 + k, 3 + c).Value)
            Next
        Next
        ' Cleared: ages + 7 rows by 6 columns. The rate cell is left selected.
        Assert.Null(a.Offset(1, 3).Value)
        Assert.Equal("kept", a.Offset(98, 0).Value)
        Assert.Equal("$H$5", Session.ExcelApp.ActiveCell.Address())
    End Sub

    ' Job 18: the 6-cell block, its label column and workbook name; TryLoadCurve (mode 3) reads the
    ' block back, and LifeExpect computes on it.
    <Fact>
    Public Sub ProjectedQxBlockIsReadBackAsACurve()
        Dim ws As Excel.Worksheet = NewSheet()
        Dim a As Excel.Range = ws.Range("C3")
        a.Value = "old"
        a.Offset(7, 0).Value = "kept"

        ' The area is cleared before the dialog. No completion message: the column-width step after
        ' the block fails (CallByName with a hidden-string property name) and its handler is silent.
        Assert.Equal(1, Click("ProjQxRangecell", Reply(DialogResult.Yes), Projection("QxProjBlock")).Count)
        Assert.Null(a.Value)
        Assert.Equal("kept", a.Offset(7, 0).Value)

        Dim labels() As Double = {25300, 25334, 13014, 25358, 25398, 25456}
        Dim block() As Object = {2.0, "DV24M", "DVPS24", 2024.0, 2030.0, 8.0}
        Assert.Equal("QxProjBlock", a.Offset(0, 1).Value)
        For i As Integer = 0 To 5
            Assert.Equal(labels(i), a.Offset(i + 1, 0).Value)
            Assert.Equal(block(i), a.Offset(i + 1, 1).Value)
        Next
        ' The name's R1C1 reference is built from hidden strings around sheet, rows 4-9 and column 4.
        Dim name As Excel.Name = CType(ws.Parent, Excel.Workbook).Names("QxProjBlock")
        Assert.Equal("=18350" & ws.Name & "18358" & 4 & "18368" & 4 & "18374" & 9 & "18368" & 4, name.RefersToR1C1)

        Dim maxAge As Integer, values() As Double = Nothing, input As MortalityModule.DecrementInput
        Assert.True(CurveSheetReader.TryLoadCurve(ws.Range("D4:D9"), 0, maxAge, values, input))
        Dim table As GlobalState.ProfileRecord = GlobalState.Records(CurveSheetReader.FindTableIndex("DV24M"))
        ' The loader closes the table with a qx of 1 one age above its last.
        Assert.Equal({2, 2024, 2030, 8, table.MaxAge + 1}, {input.Method, input.BaseYear, input.ProjYear, input.RoundDigits, maxAge})
        Assert.Equal(table.Rates(65), input.BaseProbabilities(65))
        Assert.Equal(MortalityModule.SecondaryHeaders(MortalityModule.FindSecondaryHeaderIndex("DVPS24")).Matrix(65, 2025), input.RateMatrix(65, 2025))

        ' Given the block (by its cells: the name refers to no cells, see above), LifeExpect
        ' computes on the improved rates, so the expectation exceeds that of the base table.
        Dim projected As String = "", plain As String = ""
        Enabled(Sub()
                    projected = Run("F20 =LifeExpect(D4:D9,0,65,4)")
                    plain = Run("F21 =LifeExpect(""DV24M"",0,65,4)")
                End Sub)
        Assert.True(CDbl(projected) > CDbl(plain), projected & " vs " & plain)
    End Sub

    ' One harmless mistake per job, each checked by the code: nothing is written (the sheet stays as
    ' the test left it) and no name is added.
    <Theory>
    <InlineData("LifeExpecTemplateClick", "cancel", "")>
    <InlineData("DiscountedSingleTemplateClick", "rate", "interest rate")>
    <InlineData("DiscountedJointSurvivorTemplateClick", "age", "secondary age")>
    <InlineData("AccumulatedSingleTemplateClick", "protected", "unprotected worksheet")>
    <InlineData("AccumulatedJointSurvivorTemplateClick", "edge", "does not fit")>
    <InlineData("CommutationğxSingleTemplateClick", "keep", "Overwrite")>
    <InlineData("CommutationğxInsTemplateClick", "table", "primary mortality")>
    <InlineData("ProjQxRangecell", "name", "already used")>
    <InlineData("ProjQxRangecell", "year", "")>
    Public Sub AMistakeWritesNothing(ByVal id As String, ByVal mistake As String, ByVal says As String)
        Dim ws As Excel.Worksheet = NewSheet()
        Dim book As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
        Dim handlers As New List(Of Action(Of Form))
        Select Case mistake
            Case "cancel"
                handlers.Add(Sub(f) CType(f, DorsaVan.FrmFactor).BtnCancel.PerformClick())
            Case "rate"
                handlers.Add(Factor("five", giveUp:=True))
            Case "age"
                handlers.Add(Factor("5", secAge:="", giveUp:=True))
            Case "protected"
                ws.Protect()
            Case "edge"
                Run("select C1048570")
                handlers.Add(Factor("5"))
            Case "keep"
                ws.Range("D4").Value = "mine"
                handlers.Add(Factor("5"))
            Case "table"
                handlers.Add(Factor("5", table:="", giveUp:=True))
            Case "name"
                book.Names.Add("QxTaken", RefersTo:=ws.Range("H1"))
                handlers.Add(Projection("QxTaken", giveUp:=True))
            Case "year"
                ' A whole number too large for a year: the dialog stays open.
                handlers.Add(Projection("QxYear", giveUp:=True, baseYear:="99999999999"))
        End Select
        ' The message box that explains the refusal (the overwrite question is answered No).
        If says <> "" Then handlers.Add(Reply(DialogResult.No))
        Dim names As Integer = book.Names.Count

        Dim seen As List(Of String) = Click(id, handlers.ToArray())

        Assert.Equal(If(says = "", 0, 1), seen.Count)
        If says <> "" Then Assert.Contains(says, seen(0))
        Assert.Equal(If(mistake = "keep", "mine", ""), CStr(ws.UsedRange.Text))
        Assert.Equal(names, book.Names.Count)
    End Sub

End Class
