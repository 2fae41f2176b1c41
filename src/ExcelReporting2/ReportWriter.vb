' Writes actuarial input blocks into an Excel worksheet and passes each one to
' ExcelReportWriter.BuildReportSheet with a result formula. It also exports mortality tables,
' builds a per-age calculation sheet and shows about and license details. Most report entry points
' follow one order: check ExcelReport.IsEnabled, call CheckInstanceLimit, store the workbook,
' sheet and anchor in ExcelReport, and check MortalityModule.HasInvalidParameters. They then show
' a form, stop unless GlobalState.IsDirty or ExcelReport.IsExporting is set, size and clear the
' target area, and write labels, values and number formats. Much of the state passes between the
' forms and this code through shared ExcelReport, GlobalState and MortalityModule members, so each
' value must be set before the call that reads it. Runtime errors jump to a handler that shows a
' message only when ExcelReport.ShowErrors is true.
Imports ActuarialWorkbook
Imports App.Runtime
Imports ExcelActuarial
Imports ExcelMortality
Imports ExcelReporting
Imports ResourceStrings
Imports SpreadsheetCurves
Imports TextTransforms

Namespace ExcelReporting2
  ''' <summary>
  ''' The attribute names the provider that LicenseManager.Validate consults for this module's type
  ''' in the constructor below.
  ''' </summary>
  <System.ComponentModel.LicenseProvider(GetType(LicenseHost.AppLicenseProvider))>
  Module ReportWriter

    ''' <summary>
    ''' In a Module, Sub New is the shared constructor, so it runs once before the first use of any
    ''' member. When Validate finds no valid license it throws, and the failure surfaces when the
    ''' module is first used, before any report routine starts.
    ''' </summary>
    Sub New()
      System.ComponentModel.LicenseManager.Validate(GetType(ReportWriter))
    End Sub

    ''' <summary>
    ''' Writes a 12-row input block holding two rate-table labels, from ReportOptionsList(1) and
    ''' (2), each followed by a 0, then the interest kind and argument and fixed starting values. It
    ''' then builds the result formula, arranges the rate sheets and builds the report sheet.
    ''' WriteReserveReport uses the same first seven labels and the same formula numbers.
    ''' </summary>
    Public Sub WritePresentValueReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      ' Any runtime error from here to Exit Sub, including one raised inside a called helper that
      ' does not handle it, jumps to ErrorHandler. Whatever was already written to the sheet
      ' stays.
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      ' OutputTitle is set before the form is shown and is passed again to BuildResultFormula, so
      ' both see the same title for this report.
      MortalityModule.OutputTitle = StringTable.GetString(27184)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      ' The report context is stored first, but this check comes before any form or sheet change.
      ' When it fails, the user only sees the not-loaded message and nothing is written.
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' The five flags follow one pattern across this module. The first four are true exactly when
      ' the block writes the label from ReportOptionsList(1), (3), (2) and (4), in that order. The
      ' fifth is true whenever the block writes the interest rows. Here lists 1 and 2 are used,
      ' giving True, False, True, False, True.
      ExcelReportWriter.ShowIntRateForm(workbook, worksheet, True, False, True, False, True, MortalityModule.OutputTitle)
      ' IsDirty is read only after the modal form closes. When it is False, the routine leaves
      ' without touching the sheet.
      If Not GlobalState.IsDirty Then Exit Sub
      ' LabelRowCount is the number of label/value rows written below, and it sets the height of the
      ' cleared area. It must change together with the three arrays. Here 12 rows give 12 + 2 +
      ' GlobalState.ExtraRowCount rows by 2 + GlobalState.ExtraColumnCount columns. With
      ' ExtraRowCount 5 and ExtraColumnCount 1 that is 19 rows by 3 columns.
      GlobalState.LabelRowCount = 12
      ' When ValidateAndClearRange returns False, nothing is written. No labels or formats are
      ' placed before this check passes.
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2 + GlobalState.ExtraRowCount, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ' Labels start one row below the anchor in its column. Values and number formats start one
      ' column to the right. The three arrays therefore pair up by position and must keep the same
      ' length and order. In every report, the entry that is GlobalState.InterestArgument in the value
      ' array has GlobalState.InterestFormat at the same position in the format array.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(27210), StringTable.GetString(27262), StringTable.GetString(27338), StringTable.GetString(27392),
        StringTable.GetString(27470), StringTable.GetString(27522), StringTable.GetString(27580), StringTable.GetString(21670),
        StringTable.GetString(27652), StringTable.GetString(27702), StringTable.GetString(27772), StringTable.GetString(27854)})
      ' Each GetRateLabel entry is followed by a 0, and that pair shares formats 11158 and 18236
      ' in the format array. Every block in this module ends with label 27854 paired with the
      ' value 4. The literal numbers are starting values the user can overwrite in the sheet.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(1)), 0, ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(2)), 0,
        GlobalState.InterestKind, GlobalState.InterestArgument, 12, 58, 65, 999L, 0, 4})
      ' The format array has one entry per value row, 12 here. InterestFormat sits at index 5, the
      ' same index as InterestArgument in the value array.
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(18236),
        StringTable.GetString(18236), GlobalState.InterestFormat, StringTable.GetString(18236), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(18236), StringTable.GetString(18236)})
      ' In every BuildResultFormula call here, the third number is the 1-based row of
      ' InterestArgument in the block. The next four are the 1-based rows of the labels from
      ' ReportOptionsList(1), (3), (2) and (4), or 0 when that list is not written. Here that
      ' gives 6, then 1, 0, 3, 0. A row moved in the arrays needs the matching number changed to
      ' keep that pairing.
      Dim resultFormula As String = ExcelReportWriter.BuildResultFormula(MortalityModule.OutputTitle, GlobalState.LabelRowCount, 6, 1, 0, 3, 0)
      ' Only the routines that use ShowIntRateForm call ArrangeRateSheets, always after the block
      ' is written and before BuildReportSheet.
      ExcelReportWriter.ArrangeRateSheets(workbook, worksheet)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(27922), resultFormula)
      Exit Sub
' Reached only through On Error. The normal path leaves by the Exit Sub above.
ErrorHandler:
      ' Every handler in this module uses string 1182 as the message-box caption. With ShowErrors
      ' off, the error ends the routine silently.
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(28002), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Writes a 20-row block with four rate-table labels, from ReportOptionsList 1, 3, 2 and 4 in
    ''' that order, so all four form flags are True. With ExtraRowCount 0 and ExtraColumnCount 0,
    ''' the checked area is 20 + 2 = 22 rows by 2 columns.
    ''' </summary>
    Public Sub WriteExtendedMortalityReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(28034)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ExcelReportWriter.ShowIntRateForm(workbook, worksheet, True, True, True, True, True, MortalityModule.OutputTitle)
      If Not GlobalState.IsDirty Then Exit Sub
      GlobalState.LabelRowCount = 20
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2 + GlobalState.ExtraRowCount, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(28052), StringTable.GetString(28120), StringTable.GetString(28212), StringTable.GetString(28284),
        StringTable.GetString(28380), StringTable.GetString(28450), StringTable.GetString(28544), StringTable.GetString(28618),
        StringTable.GetString(27470), StringTable.GetString(27522), StringTable.GetString(27580), StringTable.GetString(28716),
        StringTable.GetString(28744), StringTable.GetString(28782), StringTable.GetString(28878), StringTable.GetString(28928),
        StringTable.GetString(27652), StringTable.GetString(27702), StringTable.GetString(27772), StringTable.GetString(27854)})
      ' The labels sit at block rows 1, 3, 5 and 7, each followed by a 0. InterestArgument is at
      ' row 10, which gives the formula numbers 10, 1, 3, 5, 7 below.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(1)), 0, ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(3)), 0,
        ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(2)), 0, ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(4)), 0,
        GlobalState.InterestKind, GlobalState.InterestArgument, 12, 1, 0.5, 0, 58, 55, 65, 999L, 0, 4})
      ' Format 28982 is used only for the 0.5 value, here at index 12 and in
      ' WriteLifeInsuranceReport at index 8.
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(18236),
        StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(18236),
        StringTable.GetString(18236), GlobalState.InterestFormat, StringTable.GetString(18236), StringTable.GetString(18236),
        StringTable.GetString(28982), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(18236), StringTable.GetString(18236)})
      Dim resultFormula As String = ExcelReportWriter.BuildResultFormula(MortalityModule.OutputTitle, GlobalState.LabelRowCount, 10, 1, 3, 5, 7)
      ExcelReportWriter.ArrangeRateSheets(workbook, worksheet)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(28990), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(29078), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Unlike the other form-based reports, this one does not call HasInvalidParameters, and its
    ''' block has no rate-table labels. That is why the first four form flags and the last four
    ''' formula numbers are all off.
    ''' </summary>
    Public Sub WriteSummaryReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(29110)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      ' Only the fifth flag is True, matching a block that writes the interest rows and no
      ' rate-table labels.
      ExcelReportWriter.ShowIntRateForm(workbook, worksheet, False, False, False, False, True, MortalityModule.OutputTitle)
      If Not GlobalState.IsDirty Then Exit Sub
      ' With ExtraRowCount 3 and ExtraColumnCount 1, the area is 7 + 2 + 3 = 12 rows by 3 columns.
      GlobalState.LabelRowCount = 7
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2 + GlobalState.ExtraRowCount, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(27470), StringTable.GetString(27522), StringTable.GetString(27580), StringTable.GetString(29138),
        StringTable.GetString(29202), StringTable.GetString(27702), StringTable.GetString(27854)})
      ' The fourth value is a string from the string table rather than a number, and its format
      ' entry at the same index is 11158.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {GlobalState.InterestKind, GlobalState.InterestArgument, 12, StringTable.GetString(18092), 5, 20, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(18236), GlobalState.InterestFormat, StringTable.GetString(18236), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(11158), StringTable.GetString(18236)})
      ' InterestArgument is at block row 2, and no rate-table label is written, hence 2, 0, 0, 0,
      ' 0.
      Dim resultFormula As String = ExcelReportWriter.BuildResultFormula(MortalityModule.OutputTitle, GlobalState.LabelRowCount, 2, 0, 0, 0, 0)
      ExcelReportWriter.ArrangeRateSheets(workbook, worksheet)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(29286), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(29360), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Writes a 9-row block that starts with one rate-table label from ReportOptionsList(2).
    ''' WritePremiumReport uses the same first seven labels, and both pass the same formula numbers.
    ''' </summary>
    Public Sub WriteAnnuityReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(29392)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' Only list 2 and the interest rows are written, so only the third and fifth flags are True.
      ExcelReportWriter.ShowIntRateForm(workbook, worksheet, False, False, True, False, True, MortalityModule.OutputTitle)
      If Not GlobalState.IsDirty Then Exit Sub
      GlobalState.LabelRowCount = 9
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2 + GlobalState.ExtraRowCount, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(21636), StringTable.GetString(29412), StringTable.GetString(27470), StringTable.GetString(27522),
        StringTable.GetString(27580), StringTable.GetString(29470), StringTable.GetString(29570), StringTable.GetString(21670),
        StringTable.GetString(27854)})
      ' The rate label from list 2 is block row 1 and InterestArgument is row 4, which gives the
      ' formula numbers 4, 0, 0, 1, 0.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(2)), 0, GlobalState.InterestKind, GlobalState.InterestArgument, 12, 0, 5, 58, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(18236), GlobalState.InterestFormat,
        StringTable.GetString(18236), StringTable.GetString(18236), StringTable.GetString(18236), StringTable.GetString(11158),
        StringTable.GetString(18236)})
      Dim resultFormula As String = ExcelReportWriter.BuildResultFormula(MortalityModule.OutputTitle, GlobalState.LabelRowCount, 4, 0, 0, 1, 0)
      ExcelReportWriter.ArrangeRateSheets(workbook, worksheet)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(29660), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(29768), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Writes a 14-row block with rate-table labels from ReportOptionsList(2) and (4). It uses
    ''' label strings 8190 and 8264 where the other form reports use 27210 and 27338.
    ''' </summary>
    Public Sub WriteLifeInsuranceReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(29800)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' Lists 2 and 4 are written, so the third and fourth flags are True, together with the
      ' fifth.
      ExcelReportWriter.ShowIntRateForm(workbook, worksheet, False, False, True, True, True, MortalityModule.OutputTitle)
      If Not GlobalState.IsDirty Then Exit Sub
      GlobalState.LabelRowCount = 14
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2 + GlobalState.ExtraRowCount, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(8190), StringTable.GetString(29820), StringTable.GetString(8264), StringTable.GetString(29894),
        StringTable.GetString(27470), StringTable.GetString(27522), StringTable.GetString(27580), StringTable.GetString(28716),
        StringTable.GetString(28744), StringTable.GetString(29470), StringTable.GetString(29570), StringTable.GetString(28878),
        StringTable.GetString(28928), StringTable.GetString(27854)})
      ' The label from list 2 is row 1 and the one from list 4 is row 3, and InterestArgument is
      ' row 6. That gives 6, 0, 0, 1, 3 in the formula call.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(2)), 0, ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(4)), 0,
        GlobalState.InterestKind, GlobalState.InterestArgument, 12, 1, 0.5, 0, 0, 58, 55, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(18236),
        StringTable.GetString(18236), GlobalState.InterestFormat, StringTable.GetString(18236), StringTable.GetString(18236),
        StringTable.GetString(28982), StringTable.GetString(18236), StringTable.GetString(18236), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(18236)})
      Dim resultFormula As String = ExcelReportWriter.BuildResultFormula(MortalityModule.OutputTitle, GlobalState.LabelRowCount, 6, 0, 0, 1, 3)
      ExcelReportWriter.ArrangeRateSheets(workbook, worksheet)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(29972), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(30072), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Writes a 13-row block. With ExtraRowCount 2 and ExtraColumnCount 0, the checked area is 13 +
    ''' 2 + 2 = 17 rows by 2 columns.
    ''' </summary>
    Public Sub WritePremiumReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(30104)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ExcelReportWriter.ShowIntRateForm(workbook, worksheet, False, False, True, False, True, MortalityModule.OutputTitle)
      If Not GlobalState.IsDirty Then Exit Sub
      GlobalState.LabelRowCount = 13
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2 + GlobalState.ExtraRowCount, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(21636), StringTable.GetString(29412), StringTable.GetString(27470), StringTable.GetString(27522),
        StringTable.GetString(27580), StringTable.GetString(29470), StringTable.GetString(29570), StringTable.GetString(30124),
        StringTable.GetString(30196), StringTable.GetString(21670), StringTable.GetString(30268), StringTable.GetString(30324),
        StringTable.GetString(27854)})
      ' Thirteen values pair by index with the 13 labels above and the 13 formats below. The 1000
      ' and 200 at indexes 10 and 11 are the only values formatted with 30382.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(2)), 0, GlobalState.InterestKind, GlobalState.InterestArgument,
        12, 0, 0, 1, 62, 58, 1000, 200, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(18236), GlobalState.InterestFormat,
        StringTable.GetString(18236), StringTable.GetString(18236), StringTable.GetString(18236), StringTable.GetString(18236),
        StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(30382), StringTable.GetString(30382),
        StringTable.GetString(18236)})
      Dim resultFormula As String = ExcelReportWriter.BuildResultFormula(MortalityModule.OutputTitle, GlobalState.LabelRowCount, 4, 0, 0, 1, 0)
      ExcelReportWriter.ArrangeRateSheets(workbook, worksheet)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(30402), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(30490), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Same first seven labels, first seven values and formula numbers as WritePresentValueReport,
    ''' but with 10 rows. It ends with two age-style values, 65 and 55, before the closing 4.
    ''' </summary>
    Public Sub WriteReserveReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(30522)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' Lists 1 and 2 are written, so the flags match WritePresentValueReport.
      ExcelReportWriter.ShowIntRateForm(workbook, worksheet, True, False, True, False, True, MortalityModule.OutputTitle)
      If Not GlobalState.IsDirty Then Exit Sub
      GlobalState.LabelRowCount = 10
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2 + GlobalState.ExtraRowCount, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(27210), StringTable.GetString(27262), StringTable.GetString(27338), StringTable.GetString(27392),
        StringTable.GetString(27470), StringTable.GetString(27522), StringTable.GetString(27580), StringTable.GetString(30542),
        StringTable.GetString(30570), StringTable.GetString(27854)})
      ' The values 65 and 55 are formatted with 11158, the format used elsewhere for the age-like
      ' values 58 and 65.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(1)), 0, ExcelReportWriter.GetRateLabel(MortalityModule.ReportOptionsList(2)), 0,
        GlobalState.InterestKind, GlobalState.InterestArgument, 12, 65, 55, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(18236),
        StringTable.GetString(18236), GlobalState.InterestFormat, StringTable.GetString(18236), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(18236)})
      Dim resultFormula As String = ExcelReportWriter.BuildResultFormula(MortalityModule.OutputTitle, GlobalState.LabelRowCount, 6, 1, 0, 3, 0)
      ExcelReportWriter.ArrangeRateSheets(workbook, worksheet)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(30588), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(30648), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' No form runs here, so the cleared area has no extra rows or columns: LabelRowCount + 2 = 9 rows
    ''' by 2 columns. The first entry of GlobalState.Records supplies the table name.
    ''' </summary>
    Public Sub WriteSelectedTableReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      ' This routine uses the same title string as WritePresentValueReport, WriteReportSection,
      ' WriteRatesReport and WriteRatesByYearReport.
      MortalityModule.OutputTitle = StringTable.GetString(27184)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      GlobalState.LabelRowCount = 7
      ' No ExtraColumnCount is added here, so a value left by an earlier report does not widen
      ' this area.
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2, 2) Then Exit Sub
      ' IntervalIndex 1 is the value the rates reports also set. WriteReportSection has no case
      ' for 1, so only the variant entry points choose a base name there.
      GlobalState.Config.IntervalIndex = 1
      ' ExistRange is cleared before the block is written. The shown code never sets it True.
      GlobalState.Config.ExistRange = False
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(21636), StringTable.GetString(29412), StringTable.GetString(8342), StringTable.GetString(21670),
        StringTable.GetString(27652), StringTable.GetString(27772), StringTable.GetString(27854)})
      ' The table name comes from the first entry of GlobalState.Records, and the literal 0.045
      ' uses format 11144, which is shared with the rate cells of the rates reports.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {GlobalState.Records(1).Name, 0, 0.045, 58, 65, 0, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11144), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(18236)})
      ' The formula is plain concatenation, with 999 converted to text in the middle. It does not
      ' go through BuildResultFormula, and no ArrangeRateSheets call follows.
      Dim resultFormula As String = StringTable.GetString(20050) & MortalityModule.OutputTitle & StringTable.GetString(30680) & CStr(999L) & StringTable.GetString(30814)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(30854), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(30934), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Sets up WriteReportSection. IntervalIndex picks the base sheet name and page text there,
    ''' and ExtraRowCount adds rows to the cleared area: 7 + 2 + 6 = 15 rows by 3 columns. There is no
    ''' error handler here, so errors before the call reach the caller.
    ''' </summary>
    Public Sub WriteVariantTwoReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      ' No On Error handler is active here, so an error from the enabled check or the instance
      ' limit reaches the caller. WriteReportSection installs its own handler.
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      ' IntervalIndex and ExtraRowCount are set before the call because WriteReportSection reads
      ' both: the index chooses the base name and page text, and the count adds rows to the area.
      GlobalState.Config.IntervalIndex = 2
      GlobalState.ExtraRowCount = 6
      WriteReportSection(workbook, worksheet, anchor, StringTable.GetString(30966))
    End Sub

    ''' <summary>
    ''' Same setup as variant two with IntervalIndex 3 and 7 extra rows, so the area is 7 + 2 + 7 =
    ''' 16 rows by 3 columns.
    ''' </summary>
    Public Sub WriteVariantThreeReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      ' IntervalIndex 3 picks base name 31240 and, like 2, the non-4 page text.
      GlobalState.Config.IntervalIndex = 3
      GlobalState.ExtraRowCount = 7
      WriteReportSection(workbook, worksheet, anchor, StringTable.GetString(31052))
    End Sub

    ''' <summary>
    ''' Same as the variant-two setup, with 5 extra rows, giving 14 rows by 3 columns.
    ''' IntervalIndex 4 also selects the other page text.
    ''' </summary>
    Public Sub WriteVariantFourReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      GlobalState.Config.IntervalIndex = 4
      GlobalState.ExtraRowCount = 5
      WriteReportSection(workbook, worksheet, anchor, StringTable.GetString(31144))
    End Sub

    ''' <summary>
    ''' Shared body of the three variant reports. It does not check ExcelReport.IsEnabled or the
    ''' instance limit itself. Callers must do that and set IntervalIndex and ExtraRowCount first.
    ''' </summary>
    Public Sub WriteReportSection(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range, ByVal sheetTitle As String)
      ' The handler covers only this routine. The variant callers' own setup runs without one.
      On Error GoTo ErrorHandler
      ' The title is reset here, so a title left by an earlier report never reaches this formula.
      MortalityModule.OutputTitle = StringTable.GetString(27184)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      GlobalState.LabelRowCount = 7
      ' ExtraColumnCount is fixed at 1 here, giving a cleared width of 3 columns.
      GlobalState.ExtraColumnCount = 1
      ' With the fixed 1 extra column, the width is always 3 here, while the height follows the
      ' caller's ExtraRowCount.
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2 + GlobalState.ExtraRowCount, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ' ExistRange is cleared only after the area check passes, so a refused area leaves the
      ' earlier value in place.
      GlobalState.Config.ExistRange = False
      Dim textValue As String = ""
      ' There is no Case Else. Only 2, 3 and 4 assign a base name, and any other index leaves
      ' textValue as it was initialized.
      Select Case GlobalState.Config.IntervalIndex
        Case 2
          textValue = StringTable.GetString(31214)
        Case 3
          textValue = StringTable.GetString(31240)
        Case 4
          textValue = StringTable.GetString(31270)
      End Select
      Dim pageText As String
      Dim unusedName As String = ""
      ' unusedName is filled from the base name in textValue. The result is kept in
      ' Config.NewRangeName and written as the third value below.
      ExcelReportWriter.FindUnusedName(workbook, textValue, unusedName)
      ' The found name is kept in Config.NewRangeName and then read back for the value array, so
      ' both hold the same text.
      GlobalState.Config.NewRangeName = unusedName
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(21636), StringTable.GetString(29412), StringTable.GetString(31302), StringTable.GetString(21670),
        StringTable.GetString(27652), StringTable.GetString(27772), StringTable.GetString(27854)})
      ' The third value is the range name found above rather than a number, and its format at the
      ' same index is 11158.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {GlobalState.Records(1).Name, 0, GlobalState.Config.NewRangeName, 58, 65, 0, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(18236)})
      ' Index 4 gets its own page text, while indexes 2 and 3 share the other one.
      If GlobalState.Config.IntervalIndex = 4 Then
        pageText = StringTable.GetString(31334)
      Else
        pageText = StringTable.GetString(31340)
      End If
      ' textValue is reused for the result formula. The base name it held has already been consumed.
      textValue = StringTable.GetString(20050) & MortalityModule.OutputTitle & StringTable.GetString(31346) & pageText & StringTable.GetString(31418) & CStr(999L) & StringTable.GetString(30814)
      ' sheetTitle is the string the variant entry point passed in. It is the only per-variant
      ' input besides IntervalIndex and ExtraRowCount.
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, sheetTitle, textValue)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(31502), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Writes a 6-row block for one table, with values taken from ExcelReport.Layout after the
    ''' mortality factor form closes. No interest form runs and no ArrangeRateSheets call is made.
    ''' </summary>
    Public Sub WriteRatesReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(27184)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' FactorFormMode is set before the form is shown. Each entry point in this module uses its own
      ' value, from 1 to 7.
      ExcelReport.FactorFormMode = 2
      ' The values written below come from ExcelReport.Layout and are read only after this modal
      ' form returns.
      ActuarialHelpers.ShowMortalityFactorForm()
      ' IsExporting is read after the form closes. When it is False, nothing is cleared or
      ' written.
      If Not ExcelReport.IsExporting Then Exit Sub
      GlobalState.LabelRowCount = 6
      ' No extra rows or columns are added: 6 + 2 = 8 rows by 2 columns.
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2, 2) Then Exit Sub
      GlobalState.Config.IntervalIndex = 1
      GlobalState.Config.ExistRange = False
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(21636), StringTable.GetString(29412), StringTable.GetString(8342), StringTable.GetString(30542),
        StringTable.GetString(21704), StringTable.GetString(27854)})
      ' TableName is at index 0 and Rate at index 2, matching the text-style format 11158 and the
      ' rate format 11144 at the same indexes.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReport.Layout.TableName, 0, ExcelReport.Layout.Rate, ExcelReport.Layout.Age, ExcelReport.Layout.Term, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11144), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(18236)})
      ' The formula is this module's shared prefix 20050, the title and a fixed tail, with no
      ' numbers spliced in.
      Dim resultFormula As String = StringTable.GetString(20050) & MortalityModule.OutputTitle & StringTable.GetString(31534)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(31684), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(31746), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Writes a 9-row block for two tables, with the joint table name and joint age from
    ''' ExcelReport.Layout. The area is 9 + 2 = 11 rows by 2 columns.
    ''' </summary>
    Public Sub WriteSecondRatesReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(28034)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' Mode 3 is the value this routine sets before the form. WriteRatesByAgeReport uses 5 with
      ' the same label layout for its first seven rows.
      ExcelReport.FactorFormMode = 3
      ActuarialHelpers.ShowMortalityFactorForm()
      If Not ExcelReport.IsExporting Then Exit Sub
      GlobalState.LabelRowCount = 9
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2, 2) Then Exit Sub
      GlobalState.Config.IntervalIndex = 1
      GlobalState.Config.ExistRange = False
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(8190), StringTable.GetString(29820), StringTable.GetString(8264), StringTable.GetString(29894),
        StringTable.GetString(8342), StringTable.GetString(31778), StringTable.GetString(31822), StringTable.GetString(31870),
        StringTable.GetString(27854)})
      ' The two table names sit at indexes 0 and 2, each followed by a 0, as in the rate-label
      ' pairs of the interest-form reports.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReport.Layout.TableName, 0, ExcelReport.Layout.JointTableName, 0, ExcelReport.Layout.Rate, ExcelReport.Layout.Age,
        ExcelReport.Layout.JointAge, ExcelReport.Layout.Term, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(18236),
        StringTable.GetString(11144), StringTable.GetString(11158), StringTable.GetString(11158), StringTable.GetString(11158),
        StringTable.GetString(18236)})
      ' Like WriteRatesReport, the tail is fixed text and the formula does not go through
      ' BuildResultFormula.
      Dim resultFormula As String = StringTable.GetString(20050) & MortalityModule.OutputTitle & StringTable.GetString(31938)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(32216), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(32276), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Same shape as WriteRatesReport, with StartYear in place of Term and a different formula
    ''' prefix.
    ''' </summary>
    Public Sub WriteRatesByYearReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(27184)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' Mode 4 is read by the form to set its layout, and the Layout fields below are read after
      ' it closes.
      ExcelReport.FactorFormMode = 4
      ActuarialHelpers.ShowMortalityFactorForm()
      If Not ExcelReport.IsExporting Then Exit Sub
      GlobalState.LabelRowCount = 6
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2, 2) Then Exit Sub
      GlobalState.Config.IntervalIndex = 1
      GlobalState.Config.ExistRange = False
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(21636), StringTable.GetString(29412), StringTable.GetString(8342), StringTable.GetString(30542),
        StringTable.GetString(8564), StringTable.GetString(27854)})
      ' StartYear takes the fifth row, where WriteRatesReport writes Term.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReport.Layout.TableName, 0, ExcelReport.Layout.Rate, ExcelReport.Layout.Age, ExcelReport.Layout.StartYear, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11144), StringTable.GetString(11158),
        StringTable.GetString(11158), StringTable.GetString(18236)})
      ' The literal 13 is formatted with 18236, the same format string used for the count-like
      ' cells, and inserted into the formula as text.
      Dim resultFormula As String = StringTable.GetString(32308) & MortalityModule.OutputTitle & StringTable.GetString(32336) & Format(13, StringTable.GetString(18236)) & StringTable.GetString(32470)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(32498), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(32568), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Two-table version of WriteRatesByYearReport, writing the joint table and joint age together
    ''' with StartYear.
    ''' </summary>
    Public Sub WriteRatesByAgeReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(28034)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' Mode 5 is the value this routine sets before the form.
      ExcelReport.FactorFormMode = 5
      ActuarialHelpers.ShowMortalityFactorForm()
      If Not ExcelReport.IsExporting Then Exit Sub
      GlobalState.LabelRowCount = 9
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2, 2) Then Exit Sub
      GlobalState.Config.IntervalIndex = 1
      GlobalState.Config.ExistRange = False
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(8190), StringTable.GetString(29820), StringTable.GetString(8264), StringTable.GetString(29894),
        StringTable.GetString(8342), StringTable.GetString(31778), StringTable.GetString(31822), StringTable.GetString(32600),
        StringTable.GetString(27854)})
      ' The values follow WriteSecondRatesReport's order, with StartYear in place of Term at index
      ' 7.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReport.Layout.TableName, 0, ExcelReport.Layout.JointTableName, 0, ExcelReport.Layout.Rate, ExcelReport.Layout.Age,
        ExcelReport.Layout.JointAge, ExcelReport.Layout.StartYear, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(18236),
        StringTable.GetString(11144), StringTable.GetString(11158), StringTable.GetString(11158), StringTable.GetString(11158),
        StringTable.GetString(18236)})
      ' Shares prefix 32308 and the formatted 13 with WriteRatesByYearReport. Only the middle text
      ' differs.
      Dim resultFormula As String = StringTable.GetString(32308) & MortalityModule.OutputTitle & StringTable.GetString(32672) & Format(13, StringTable.GetString(18236)) & StringTable.GetString(32470)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(32894), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(32962), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Only runs the interest-rate form and the sheet build. No labels, values or result formula are written.
    ''' </summary>
    Public Sub WriteInterestRateReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      ' Only the interest form and BuildReportSheet run here, and OutputTitle is not set. Whatever
      ' title an earlier report left stays in MortalityModule.
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      ' The report context is stored without a HasInvalidParameters check, so this path runs even
      ' when that check would fail.
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      ' All five flags are False and the title is empty, matching a run that writes no rate-table
      ' labels and no interest rows.
      ExcelReportWriter.ShowIntRateForm(workbook, worksheet, False, False, False, False, False, "")
      If Not GlobalState.IsDirty Then Exit Sub
      ' With LabelRowCount at -3, the usual height LabelRowCount + 2 + ExtraRowCount reduces to
      ' ExtraRowCount - 1, which is the value passed below.
      GlobalState.LabelRowCount = -3
      ' With ExtraRowCount 6 and ExtraColumnCount 1, the checked area is 5 rows by 3 columns.
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.ExtraRowCount - 1, 2 + GlobalState.ExtraColumnCount) Then Exit Sub
      ' Empty title and formula strings are passed because no block or formula was written.
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, "", "")
      ' LastWrittenName is read after BuildReportSheet, so it reports the name as that call left
      ' it.
      MortalityModule.ShowCompletionMessage(MortalityModule.LastWrittenName)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(32994), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Shows the table-list dialog, then acts on ExcelReport.ExportChoice. A value of 0 stops, 2
    ''' builds a new summary workbook listing every active header and entry, and any other value
    ''' writes the selected tables to a sheet. Unlike the report entry points, it does not check
    ''' IsEnabled or call CheckInstanceLimit.
    ''' </summary>
    Public Sub ExportMortalityTables(ByVal app As Excel.Application, ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal procName As String, ByVal caption As String)
      Dim tablesPerLine As Long
      On Error GoTo ErrorHandler
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' IsCancelled is reset before the dialog, so only this run's dialog can set it.
      GlobalState.IsCancelled = False
      ' A missing workbook marks the module as not initialized. ProtectStructure is then never
      ' read, and the new-workbook option is forced below.
      MortalityModule.IsInitialized = workbook IsNot Nothing
      Dim tableCount As Long
      Dim firstColumn As Long
      Dim spaces As Long
      Dim i As Integer
      Dim rowIndex As Long
      Dim firstAge As Integer
      Dim lastAge As Integer
      Dim ageCount As Integer
      Dim isProtected As Boolean = False
      ' A workbook with a protected structure cannot take a new sheet, so it is treated like
      ' having no workbook.
      If MortalityModule.IsInitialized Then isProtected = workbook.ProtectStructure
      Dim line As String
      Dim age As Integer
      Dim year As Integer
      Dim firstDataRow As Long
      Dim tableLength As Long
      Dim tableWidth As Long
      Dim maxLength As Integer = 0
      Dim destSheet As Excel.Worksheet
      Dim tableValues(,) As Object
      Dim columnCount As Integer
      Dim hasYearColumns As Boolean
      Dim extraColumns As Integer
      Dim rowTotal As Long

      ' maxLength is the longest Name plus 3, so every list line gets at least three spaces
      ' before its description. If the longest name has 6 characters, maxLength is 9 and a
      ' 4-character name gets 5 spaces. The columns only line up in a fixed-width font. With no
      ' headers the list stays empty.
      For i = 1 To MortalityModule.ActiveHeaderCount
        ' Headers are 1-based, from 1 to ActiveHeaderCount.
        maxLength = CInt(TextUtilities.Max(maxLength, Len(MortalityModule.ActiveHeaders(i).Name)))
      Next i
      maxLength = maxLength + 3
      ' Only TableKind 1 to 3 set ListMode. Any other value leaves the previous ListMode in place.
      Select Case MortalityModule.TableKind
        Case 1
          ExcelReport.ListMode = 2
        Case 2
          ExcelReport.ListMode = 3
        Case 3
          ExcelReport.ListMode = 4
      End Select

      ' The dialog is filled entirely before ShowDialog. Its list lines are built from the same
      ' headers, in the same order, as the SelectedTables flags read later.
      Dim tableForm As New DorsaVan.FrmStdMortality()
      tableForm.Text = caption
      With tableForm.LbQxTables
        .Items.Clear()
        For i = 1 To MortalityModule.ActiveHeaderCount
          ' Example: with maxLength 9, a 4-character name gets 5 spaces, so every description
          ' starts at column 10 of the line.
          spaces = maxLength - Len(MortalityModule.ActiveHeaders(i).Name)
          line = MortalityModule.ActiveHeaders(i).Name & Space(CInt(spaces)) & MortalityModule.ActiveHeaders(i).Description
          .Items.Add(line)
        Next i
      End With
      ' Not binds tighter than Or, so this reads as (no workbook) Or (protected). In any other
      ' case, UseNewWorkbook keeps its value from an earlier run.
      If Not MortalityModule.IsInitialized Or isProtected Then GlobalState.UseNewWorkbook = True
      tableForm.ObNewBook.Checked = GlobalState.UseNewWorkbook
      tableForm.ObActiveBook.Checked = Not GlobalState.UseNewWorkbook
      ' The active-book option can only be chosen when a workbook exists and its structure is not
      ' protected. This is the same condition under which the new-book choice is not forced.
      tableForm.ObActiveBook.Enabled = MortalityModule.IsInitialized And Not isProtected
      tableForm.LblRightClick.Visible = True
      ' ShowDialog is modal. ExportChoice, SelectedTables, SelectedTableCount and UseNewWorkbook
      ' are read only after it returns.
      tableForm.ShowDialog()
      tableForm.Dispose()
      tableForm = Nothing

      ' After the dialog, ExcelReport.ExportChoice decides the output. A value of 0 writes nothing, 2
      ' builds the summary workbook, and any other value writes the tables.
      If ExcelReport.ExportChoice = 0 Then Exit Sub

      ' Every choice except 0 and 2 reaches this branch.
      If ExcelReport.ExportChoice <> 2 Then
        If GlobalState.UseNewWorkbook Then
          ' The new workbook is activated and its first sheet becomes the target.
          Dim newBook As Excel.Workbook = app.Workbooks.Add()
          CType(newBook, Excel._Workbook).Activate()
          destSheet = CType(newBook.Worksheets(1), Excel.Worksheet)
        Else
          ' The second argument to Worksheets.Add is After, so the new sheet goes after the
          ' current last sheet.
          destSheet = CType(workbook.Worksheets.Add(, workbook.Sheets(workbook.Sheets.Count)), Excel.Worksheet)
        End If

        ' TableKind 3 tables have a year dimension, so each one becomes a two-dimensional block
        ' and the blocks are stacked down one sheet.
        If MortalityModule.TableKind = 3 Then
          ' A second heading string replaces this one when more than one table is selected.
          line = StringTable.GetString(33026)
          If GlobalState.SelectedTableCount > 1 Then line = StringTable.GetString(33080)
          destSheet.Cells(1, 1).Value = line
          destSheet.Columns(1).ColumnWidth = 3
          ' Blocks start at sheet row rowIndex + 1, so the first block begins in row 3, column 2,
          ' below the heading in row 1.
          rowIndex = 2
          For i = 1 To MortalityModule.ActiveHeaderCount
            If GlobalState.SelectedTables(i) Then
              ' Example: ages 20 to 100 and an 11-year span give tableLength 81 and tableWidth 11,
              ' so the array is 85 rows by 12 columns.
              tableLength = MortalityModule.ActiveHeaders(i).MaxAge - MortalityModule.ActiveHeaders(i).MinAge + 1
              tableWidth = MortalityModule.ActiveHeaders(i).MaxYear - MortalityModule.ActiveHeaders(i).MinYear + 1
              Dim rowCount As Integer = CInt(tableLength + 4)
              columnCount = CInt(tableWidth + 1)
              ' Block layout, by array row: description, short name, a blank row, year headings,
              ' then one row per age. Column 0 holds the ages and columns 1 to tableWidth hold the
              ' rates for each year.
              tableValues = New Object(rowCount - 1, columnCount - 1) {}
              tableValues(0, 0) = MortalityModule.ActiveHeaders(i).Description
              tableValues(1, 0) = MortalityModule.ActiveHeaders(i).Name
              For age = MortalityModule.ActiveHeaders(i).MinAge To MortalityModule.ActiveHeaders(i).MaxAge
                ' Array row = age − MinAge + 4. With MinAge 20, age 20 lands in row 4, the first
                ' row after the year headings in row 3.
                tableValues(age - MortalityModule.ActiveHeaders(i).MinAge + 4, 0) = age
              Next age
              For year = MortalityModule.ActiveHeaders(i).MinYear To MortalityModule.ActiveHeaders(i).MaxYear
                tableValues(3, year - MortalityModule.ActiveHeaders(i).MinYear + 1) = year
                For age = MortalityModule.ActiveHeaders(i).MinAge To MortalityModule.ActiveHeaders(i).MaxAge
                  ' Matrix is indexed by the actual age and year, not by offsets. Only the array
                  ' position is shifted.
                  tableValues(age - MortalityModule.ActiveHeaders(i).MinAge + 4, year - MortalityModule.ActiveHeaders(i).MinYear + 1) = MortalityModule.ActiveHeaders(i).Matrix(age, year)
                Next age
              Next year
              ' The target range has tableLength + 4 rows and tableWidth + 1 columns, the same
              ' size as the array, so each array cell maps to one sheet cell.
              destSheet.Range(destSheet.Cells(rowIndex + 1, 2), destSheet.Cells(rowIndex + tableLength + 4, 2 + tableWidth)).Value = tableValues
              ' firstDataRow + 1 equals rowIndex + 4, the sheet row of the year headings, from
              ' which the centered range below starts.
              firstDataRow = rowIndex + 3
              destSheet.Range(destSheet.Cells(firstDataRow + 1, 2), destSheet.Cells(firstDataRow + 1 + tableLength, 2 + tableWidth)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
              ' The rate format starts one row below the headings, at the first age row, and from
              ' column 3, so the age column and the year headings keep their own formats.
              destSheet.Range(destSheet.Cells(firstDataRow + 2, 3), destSheet.Cells(firstDataRow + 2 + tableLength, 2 + tableWidth)).NumberFormat = StringTable.GetString(20584)
              ' The next block starts tableLength + 6 rows lower. With rowIndex 2 and tableLength
              ' 81, the block ends at row 87, rows 88 and 89 stay empty, and the next block starts
              ' at row 90.
              rowIndex = rowIndex + (tableLength + 4 + 2)
            End If
          Next i
        Else
          ' Each table takes 4 columns, so a sheet with 256 columns fits 64 tables. This branch is
          ' the only place tablesPerLine is assigned.
          tablesPerLine = CLng(Int(destSheet.Columns.Count / 4))
          destSheet.Columns(1).ColumnWidth = 3
          tableCount = 0
          For i = 1 To MortalityModule.ActiveHeaderCount
            ' Once tablesPerLine tables are placed, the remaining selected tables are skipped. The
            ' message after the loop tells the user the limit.
            If tableCount >= tablesPerLine Then Exit For
            If GlobalState.SelectedTables(i) Then
              tableCount = tableCount + 1
              ' Tables go in columns 2, 6, 10 and so on. For the second table, firstColumn 6 holds
              ' the rotated description, 7 the ages and 8 the rates, and 9 stays empty as a gap.
              firstColumn = 4 * tableCount - 2
              With destSheet
                CType(destSheet, Excel._Worksheet).Activate()
                ' Row 4 holds the merged table name, and data rows start at row 5.
                rowIndex = 4
                firstAge = MortalityModule.ActiveHeaders(i).MinAge
                lastAge = MortalityModule.ActiveHeaders(i).MaxAge
                ageCount = lastAge - firstAge + 1
                ' The array is ageCount rows by 2 columns: age, then the rate for that age.
                tableValues = New Object(ageCount - 1, 1) {}
                Dim ageValue As Long
                For ageValue = firstAge To lastAge
                  tableValues(CInt(ageValue - firstAge), 0) = ageValue
                  ' Rates is indexed by the actual age, so it must cover MinAge through MaxAge.
                  tableValues(CInt(ageValue - firstAge), 1) = MortalityModule.ActiveHeaders(i).Rates(CInt(ageValue))
                Next ageValue
                ' Ages and rates fill rows 5 to 4 + ageCount in columns firstColumn + 1 and
                ' firstColumn + 2.
                destSheet.Range(destSheet.Cells(rowIndex + 1, firstColumn + 1), destSheet.Cells(rowIndex + ageCount, firstColumn + 2)).Value = tableValues
                destSheet.Range(destSheet.Cells(rowIndex + 1, firstColumn + 1), destSheet.Cells(rowIndex + ageCount, firstColumn + 1)).NumberFormat = StringTable.GetString(18236)
                destSheet.Range(destSheet.Cells(rowIndex + 1, firstColumn + 2), destSheet.Cells(rowIndex + ageCount, firstColumn + 2)).NumberFormat = StringTable.GetString(20584)
                ' The data rows are the same rows that were filled above, from 5 to 4 + ageCount.
                ExcelReportWriter.SetBorderWeight(destSheet, CType(.Cells(5L, firstColumn + 1), Excel.Range), CType(.Cells(4L + ageCount, firstColumn + 2), Excel.Range), Excel.XlBorderWeight.xlThin)
                .Columns(firstColumn).ColumnWidth = 4
                .Columns(firstColumn + 1).EntireColumn.AutoFit()
                ' AutoFit, then the width is rounded down and one character added. An autofit
                ' width of 7.43 becomes 8.
                .Columns(firstColumn + 1).ColumnWidth = Int(.Columns(firstColumn + 1).ColumnWidth) + 1
                .Columns(firstColumn + 2).EntireColumn.AutoFit()
                .Columns(firstColumn + 2).ColumnWidth = Int(.Columns(firstColumn + 2).ColumnWidth) + 1
                ' The name is written into the first cell before the three-cell merge, so it is
                ' the text that survives the merge.
                .Cells(4L, firstColumn).Value = MortalityModule.ActiveHeaders(i).Name
                Dim titleRange As Excel.Range = destSheet.Range(.Cells(4L, firstColumn), .Cells(4L, firstColumn + 2))
                titleRange.Merge()
                titleRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                ActuarialHelpers.ApplyHighlightFill(titleRange, 2)
                ExcelReportWriter.SetBorderWeight(destSheet, CType(.Cells(4L, firstColumn), Excel.Range), CType(.Cells(4L, firstColumn + 2), Excel.Range), Excel.XlBorderWeight.xlThin)
                .Cells(5L, firstColumn).Value = MortalityModule.ActiveHeaders(i).Description
                Dim ageRange As Excel.Range = destSheet.Range(.Cells(5L, firstColumn), .Cells(4L + ageCount, firstColumn))
                ageRange.Merge()
                ageRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
                ageRange.VerticalAlignment = Excel.XlVAlign.xlVAlignTop
                ' The description cell is merged down the full height of the data and rotated 90
                ' degrees, so it reads sideways beside the ages.
                ageRange.Orientation = 90
                ExcelReportWriter.SetBorderWeight(destSheet, CType(.Cells(5L, firstColumn), Excel.Range), CType(.Cells(4L + ageCount, firstColumn), Excel.Range), Excel.XlBorderWeight.xlThin)
              End With
            End If
          Next i
        End If

        ' Here GlobalState.SelectedTableCount is compared with tablesPerLine. TableKind 3 is excluded
        ' because it stacks tables down the sheet with no per-line limit.
        If GlobalState.SelectedTableCount > tablesPerLine And MortalityModule.TableKind <> 3 Then
          ' The limit is spliced into the message as text between two fixed strings.
          line = StringTable.GetString(33136) & CStr(tablesPerLine)
          line &= StringTable.GetString(33170)
          line &= StringTable.GetString(33232)
          MsgBox(line, MsgBoxStyle.Information, StringTable.GetString(1182))
        End If
        ' The tables branch ends here, so the summary code below runs only when ExportChoice is 2.
        Exit Sub
      End If

      ' The summary always goes into a new workbook, whatever UseNewWorkbook holds.
      Dim summaryBook As Excel.Workbook = app.Workbooks.Add()
      CType(summaryBook, Excel._Workbook).Activate()
      destSheet = CType(summaryBook.Worksheets(1), Excel.Worksheet)
      ' Age-by-year tables get two extra columns for the minimum and maximum year. Source
      ' always stays in the last column, at index 5 or 7.
      hasYearColumns = MortalityModule.TableKind = 3
      If hasYearColumns Then
        extraColumns = 2
      Else
        extraColumns = 0
      End If
      ' Example: 10 headers and StartRow 2 give 4 + 10 + 1 + 5 = 20 rows. That is title and
      ' caption in rows 1 and 2, the headings in row 4, headers in rows 5 to 14, entries in 16 and
      ' 17, and the timestamp in row 20.
      rowTotal = 4 + MortalityModule.ActiveHeaderCount + 1 + (ExcelReport.StartRow + 3)
      ' The array is 0-based, with 6 or 8 columns depending on extraColumns.
      tableValues = New Object(CInt(rowTotal - 1), 6 + extraColumns - 1) {}
      tableValues(0, 0) = StringTable.GetString(1182)
      tableValues(1, 0) = caption
      rowIndex = 4
      tableValues(CInt(rowIndex - 1), 0) = StringTable.GetString(23874)
      tableValues(CInt(rowIndex - 1), 1) = StringTable.GetString(33344)
      tableValues(CInt(rowIndex - 1), 2) = StringTable.GetString(23880)
      tableValues(CInt(rowIndex - 1), 3) = StringTable.GetString(33356)
      tableValues(CInt(rowIndex - 1), 4) = StringTable.GetString(33378)
      If hasYearColumns Then
        tableValues(CInt(rowIndex - 1), 5) = StringTable.GetString(33398)
        tableValues(CInt(rowIndex - 1), 6) = StringTable.GetString(33418)
      End If
      ' The last column index is 5 without year columns and 7 with them, so Source stays in the
      ' last column.
      tableValues(CInt(rowIndex - 1), 6 + extraColumns - 1) = StringTable.GetString(33436)
      For i = 1 To MortalityModule.ActiveHeaderCount
        tableValues(CInt(rowIndex + i - 1), 0) = i
        tableValues(CInt(rowIndex + i - 1), 1) = MortalityModule.ActiveHeaders(i).Name
        tableValues(CInt(rowIndex + i - 1), 2) = MortalityModule.ActiveHeaders(i).Description
        tableValues(CInt(rowIndex + i - 1), 3) = MortalityModule.ActiveHeaders(i).MinAge
        tableValues(CInt(rowIndex + i - 1), 4) = MortalityModule.ActiveHeaders(i).MaxAge
        If hasYearColumns Then
          tableValues(CInt(rowIndex + i - 1), 5) = MortalityModule.ActiveHeaders(i).MinYear
          tableValues(CInt(rowIndex + i - 1), 6) = MortalityModule.ActiveHeaders(i).MaxYear
        End If
        ' The last four characters of Source are dropped before it is written. This assumes Source
        ' has at least four characters.
        tableValues(CInt(rowIndex + i - 1), 6 + extraColumns - 1) = Left(MortalityModule.ActiveHeaders(i).Source, Len(MortalityModule.ActiveHeaders(i).Source) - 4)
      Next i

      ' rowIndex now points to the blank row after the last header, and entries start one row
      ' below it.
      rowIndex = rowIndex + MortalityModule.ActiveHeaderCount + 1
      ' The entry rows leave column A empty and put Name and SavedOn in the second and third
      ' columns.
      For i = 1 To ExcelReport.StartRow
        rowIndex = rowIndex + 1
        tableValues(CInt(rowIndex - 1), 1) = ExcelReport.Entries(i).Name
        tableValues(CInt(rowIndex - 1), 2) = ExcelReport.Entries(i).SavedOn
      Next i

      ' Two blank rows separate the entries from the timestamp line.
      rowIndex = rowIndex + 3
      tableValues(CInt(rowIndex - 1), 0) = StringTable.GetString(33452) & Format(Now, StringTable.GetString(24200))

      ' The whole array is written in one assignment, and its size matches the target range
      ' exactly.
      destSheet.Range(destSheet.Cells(1, 1), destSheet.Cells(rowTotal, 6 + extraColumns)).Value = tableValues
      destSheet.Cells(1, 1).Font.Bold = True
      destSheet.Cells(2, 1).Font.Bold = True
      ' The title and caption rows are merged across the full width, 6 or 8 columns.
      destSheet.Range(destSheet.Cells(1, 1), destSheet.Cells(1, 6 + extraColumns)).Merge()
      destSheet.Range(destSheet.Cells(2, 1), destSheet.Cells(2, 6 + extraColumns)).Merge()

      rowIndex = 4
      Dim headerRange As Excel.Range = destSheet.Range(destSheet.Cells(rowIndex, 1), destSheet.Cells(rowIndex, 6 + extraColumns))
      With headerRange
        .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        ActuarialHelpers.ApplyHighlightFill(headerRange, 2)
        .Font.Bold = True
      End With
      ' Columns 4 onward of the header rows, meaning ages, years and source, are centered, while
      ' number, name and description keep default alignment.
      destSheet.Range(destSheet.Cells(rowIndex + 1, 4), destSheet.Cells(rowIndex + MortalityModule.ActiveHeaderCount, 6 + extraColumns)).HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
      ' The border spans the headings row and every header row, but not the entries.
      ExcelReportWriter.ApplyOutlineBorders(destSheet, CType(destSheet.Cells(rowIndex, 1), Excel.Range), CType(destSheet.Cells(rowIndex + MortalityModule.ActiveHeaderCount, 6 + extraColumns), Excel.Range))
      rowIndex = rowIndex + MortalityModule.ActiveHeaderCount + 1

      ' These are the same entry rows that were filled in the array, and their SavedOn column uses
      ' the timestamp format 24200.
      destSheet.Range(destSheet.Cells(rowIndex + 1, 2), destSheet.Cells(rowIndex + ExcelReport.StartRow, 3)).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
      destSheet.Range(destSheet.Cells(rowIndex + 1, 3), destSheet.Cells(rowIndex + ExcelReport.StartRow, 3)).NumberFormat = StringTable.GetString(24200)

      ' rowIndex ends on the timestamp row, matching its place in the array, and that row is
      ' merged across the full width.
      rowIndex = rowIndex + ExcelReport.StartRow
      rowIndex = rowIndex + 3
      destSheet.Range(destSheet.Cells(rowIndex, 1), destSheet.Cells(rowIndex, 6 + extraColumns)).Merge()

      ' Each column is autofit and then widened to the rounded-down width plus 2.
      For i = 1 To 6 + extraColumns
        destSheet.Columns(i).EntireColumn.AutoFit()
        destSheet.Columns(i).ColumnWidth = Int(destSheet.Columns(i).ColumnWidth) + 2
      Next i
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(33484), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Builds a per-age sheet for the table chosen in the mortality factor form. Mode 1 sets
    ''' FactorFormMode 6 and writes one set of headings and formulas, and any other mode sets 7 and
    ''' writes another. It does not check IsEnabled or call CheckInstanceLimit, and the two wrappers
    ''' below do that first.
    ''' </summary>
    Public Sub BuildCalculationSheet(ByVal app As Excel.Application, ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range, ByVal mode As Integer)
      On Error GoTo ErrorHandler
      ' ExcelApp is stored here because Calculate is called through it after the formulas are
      ' written.
      ExcelReport.ExcelApp = app
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' Any mode other than 1 takes the second layout.
      If mode = 1 Then
        ExcelReport.FactorFormMode = 6
      Else
        ExcelReport.FactorFormMode = 7
      End If
      ActuarialHelpers.ShowMortalityFactorForm()
      ' IsExporting is read after the form closes, and ExcelReport.Layout is read only past this
      ' point.
      If Not ExcelReport.IsExporting Then Exit Sub

      Dim column As Long
      Dim oldWidth As Double
      Dim newWidth As Double
      Dim firstAge As Integer
      Dim lastAge As Integer
      Dim ageCount As Integer
      Dim rowOffset As Long
      ' The table name picked in the form is turned into an index into GlobalState.Records, which
      ' supplies the age range and rates.
      Dim tableIndex As Integer = CurveSheetReader.FindTableIndex(ExcelReport.Layout.TableName)
      firstAge = GlobalState.Records(tableIndex).MinAge
      lastAge = GlobalState.Records(tableIndex).MaxAge
      ageCount = lastAge - firstAge + 1

      ' With LabelRowCount 0, the area is ageCount + 7 rows by 6 columns. Ages 20 to 100 give 81 +
      ' 7 = 88 rows, covering the title at offset 0 through the last age at offset ageCount + 6.
      GlobalState.LabelRowCount = 0
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, ageCount + 7, 6) Then Exit Sub

      With anchor
        ' The rate input sits at offset (2, 5). The formulas below refer to that cell through
        ' absolute numbers built from GlobalState.AnchorRow and AnchorColumn, so they are tied to
        ' where the block is placed.
        .Offset(2, 5).Value = ExcelReport.Layout.Rate
        .Offset(6, 0).Value = StringTable.GetString(33516)
        .Offset(6, 1).Value = ExcelReport.Layout.TableName
        .Offset(6, 2).Value = StringTable.GetString(33526)
        ' Column offset 2 starts with this constant in its first data row. Every later row of that
        ' column gets the row-8 formula filled down.
        .Offset(7, 2).FormulaR1C1 = 10000000

        ' rowOffset starts at 6 and is increased before use, so the first age goes to offset 7 and
        ' the last to ageCount + 6.
        rowOffset = 6
        Dim ageValue As Long
        For ageValue = firstAge To lastAge
          rowOffset = rowOffset + 1
          .Offset(rowOffset, 0).Value = ageValue
          .Offset(rowOffset, 1).Value = GlobalState.Records(tableIndex).Rates(CInt(ageValue))
        Next ageValue

        If mode = 1 Then
          .Offset(3, 5).Value = 12
          .Offset(4, 5).FormulaR1C1 = StringTable.GetString(33534)
          .Offset(6, 3).Value = StringTable.GetString(33568)
          .Offset(6, 4).Value = StringTable.GetString(33576)
          .Offset(6, 5).FormulaR1C1 = StringTable.GetString(33584)
          ' The row number and column number are spliced into the R1C1 text as absolute positions,
          ' while the rest of the formula comes from string-table fragments.
          .Offset(7, 3).FormulaR1C1 = StringTable.GetString(33630) & CStr(GlobalState.AnchorRow + 4) & StringTable.GetString(18368) & CStr(GlobalState.AnchorColumn + 5) & StringTable.GetString(33642)
          ' This reference uses AnchorRow + ageCount + 6, so it moves with the number of ages in
          ' the chosen table.
          .Offset(7, 4).FormulaR1C1 = StringTable.GetString(33686) & CStr(GlobalState.AnchorRow + ageCount + 6) & StringTable.GetString(33718)
          .Offset(7, 5).FormulaR1C1 = StringTable.GetString(33736) & CStr(GlobalState.AnchorRow + 3) & StringTable.GetString(18368) & CStr(GlobalState.AnchorColumn + 5) &
            StringTable.GetString(33786) & CStr(GlobalState.AnchorRow + 3) & StringTable.GetString(18368) & CStr(GlobalState.AnchorColumn + 5) & StringTable.GetString(33810)
        Else
          .Offset(3, 5).FormulaR1C1 = StringTable.GetString(33820)
          .Offset(6, 3).Value = StringTable.GetString(33854)
          .Offset(6, 4).Value = StringTable.GetString(33862)
          .Offset(6, 5).Value = StringTable.GetString(33870)
          .Offset(7, 3).FormulaR1C1 = StringTable.GetString(33878)
          .Offset(7, 4).FormulaR1C1 = StringTable.GetString(33630) & CStr(GlobalState.AnchorRow + 3) & StringTable.GetString(18368) & CStr(GlobalState.AnchorColumn + 5) & StringTable.GetString(33914)
          .Offset(7, 5).FormulaR1C1 = StringTable.GetString(33686) & CStr(GlobalState.AnchorRow + ageCount + 6) & StringTable.GetString(33718)
        End If

        ' Row 7, columns 2 to 5, is copied to row 8 first, so row 8 gets the same formulas in
        ' columns 3 to 5.
        worksheet.Range(.Offset(7, 2), .Offset(7, 5)).Copy()
        .Offset(8, 2).Select()
        worksheet.Paste()
        ' Row 8, column 2, is then overwritten with its own formula. Row 7 keeps the constant, and
        ' row 8 becomes the pattern for every later row.
        .Offset(8, 2).FormulaR1C1 = StringTable.GetString(33966)
        worksheet.Range(.Offset(8, 2), .Offset(8, 5)).Copy()
        ' The copied row 8 is pasted over the rows down to the last age. The R1C1 references
        ' adjust per row.
        worksheet.Range(.Offset(9, 2), .Offset(ageCount + 6, 2)).Select()
        worksheet.Paste()

        If mode = 1 Then
          ' In mode 1 both offset (2, 5) and (3, 5) are input cells. In the other mode (3, 5)
          ' holds a formula, so only (2, 5) is formatted and bordered as input.
          ExcelReportWriter.WriteRowNumberFormats(.Offset(2, 5), New Object() {StringTable.GetString(11144), StringTable.GetString(18236)})
          ExcelReportWriter.FormatInputCells(worksheet, .Offset(2, 5), .Offset(3, 5))
          ExcelReportWriter.ApplyOutlineBorders(worksheet, .Offset(2, 5), .Offset(3, 5))
        Else
          .Offset(2, 5).NumberFormat = StringTable.GetString(11144)
          ExcelReportWriter.FormatInputCells(worksheet, .Offset(2, 5), .Offset(2, 5))
          ExcelReportWriter.ApplyOutlineBorders(worksheet, .Offset(2, 5), .Offset(2, 5))
        End If
        ' The outline runs from the heading row at offset 6 through the last age row, across all
        ' six columns.
        ExcelReportWriter.ApplyOutlineBorders(worksheet, .Offset(6, 0), .Offset(ageCount + 6, 5))

        Dim headerRange As Excel.Range = worksheet.Range(.Offset(6, 0), .Offset(6, 5))
        headerRange.Font.Bold = True
        headerRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
        worksheet.Range(.Offset(7, 0), .Offset(ageCount + 6, 0)).NumberFormat = StringTable.GetString(18236)
        worksheet.Range(.Offset(7, 1), .Offset(ageCount + 6, 1)).NumberFormat = StringTable.GetString(20584)
        worksheet.Range(.Offset(7, 2), .Offset(ageCount + 6, 5)).NumberFormat = StringTable.GetString(34018)

        ' The sheet is recalculated before AutoFit, so widths fit the computed values rather than
        ' stale ones.
        ExcelReport.ExcelApp.Calculate()

        ' Each of the six columns keeps the larger of its old width and the autofit width rounded
        ' down plus 2. An old width of 8.43 with an autofit of 11.7 becomes 13, while an autofit
        ' of 5.2 gives 7 and the column stays at 8.43.
        For column = .Column To .Column + 5
          oldWidth = CDbl(worksheet.Columns(column).ColumnWidth)
          worksheet.Range(.Offset(6, column - .Column), .Offset(ageCount + 6, column - .Column)).Columns.AutoFit()
          newWidth = CDbl(Int(worksheet.Columns(column).ColumnWidth) + 2)
          worksheet.Columns(column).ColumnWidth = TextUtilities.Max(oldWidth, newWidth)
        Next column

        ' The titles and row labels are written after the widths are set, so the title text at
        ' offset 0 does not drive column A's width.
        If mode = 1 Then
          .Offset(0, 0).Value = StringTable.GetString(34032)
          .Offset(3, 0).Value = StringTable.GetString(27580)
          .Offset(3, 0).Font.Bold = False
          .Offset(4, 0).Value = StringTable.GetString(34098)
        Else
          .Offset(0, 0).Value = StringTable.GetString(34132)
          .Offset(3, 0).Value = StringTable.GetString(34098)
        End If
        .Offset(0, 0).Font.Bold = True
        ' The thin bottom border under the title row spans the same six columns as the table.
        worksheet.Range(.Offset(0, 0), .Offset(0, 5)).Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlThin
        .Offset(2, 0).Value = StringTable.GetString(8342)
        .Offset(2, 0).Font.Bold = False
        ' The rate input cell is left selected when the routine ends.
        .Offset(2, 5).Select()
      End With
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(34202), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Runs the enabled and instance checks that BuildCalculationSheet skips, then builds the mode
    ''' 1 layout.
    ''' </summary>
    Public Sub BuildStandardCalculationSheet(ByVal app As Excel.Application, ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      ' Mode 1 makes BuildCalculationSheet set FactorFormMode 6.
      BuildCalculationSheet(app, workbook, worksheet, anchor, 1)
    End Sub

    ''' <summary>
    ''' Same checks as above, then the layout for any mode other than 1, here 2, with FactorFormMode
    ''' 7.
    ''' </summary>
    Public Sub BuildAlternateCalculationSheet(ByVal app As Excel.Application, ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      BuildCalculationSheet(app, workbook, worksheet, anchor, 2)
    End Sub

    Public Sub OpenUserGuide()
      On Error GoTo FileNotFound
      Dim helpFile As String = GlobalState.InstallFolder & StringTable.GetString(34234)
      ' Dir returns an empty string when the file is missing, which skips Process.Start and falls
      ' through to the label below.
      If Len(Dir(helpFile, FileAttribute.Normal)) > 0 Then
        Process.Start(helpFile)
        Exit Sub
      End If
' Reached both by falling through when the file is missing and by an error from Process.Start, and
' both cases show the same message.
FileNotFound:
      MsgBox(StringTable.GetString(34264), MsgBoxStyle.Information, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Shows the about form. Only if GlobalState.IsVerbose is True after the dialog closes does it
    ''' build a new workbook with a protected license sheet.
    ''' </summary>
    Public Sub ShowAboutAndLicenseSheet(ByVal app As Excel.Application, ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      ExcelReport.ExcelApp = app
      ' IsVerbose is reset before the dialog, so only something done during this dialog can set it
      ' and let the license sheet be built.
      GlobalState.IsVerbose = False
      Dim exceedsCopies As Boolean
      Dim protectionKey As Long
      Dim rowNumber As Integer

      Dim aboutForm As New DorsaVan.FrmAbout()
      With aboutForm
        .Text = StringTable.GetString(7676)
        .LblSoftwareName.Text = GlobalState.ProgramTitle
        .LblCopyright.Text = StringTable.GetString(34548)
        .LblTelnerenName.Text = StringTable.GetString(7874)
        .LblLicenseLine.Text = StringTable.GetString(7240)
        .LblClientName.Text = ExcelReport.Region
        .LblRegNumber.Text = ExcelReport.Notes
        .LblEmail.Text = StringTable.GetString(34586)
        .LblBackdoor.Text = ""
        .LblHardwareID.Text = ExcelReport.Author
        ' ExcelReport.FontSize is used here to hold the count of running instances, which the next
        ' condition compares with ExcelReport.Total.
        ExcelReport.FontSize = ActuarialHelpers.CountRunningInstances()
        ' All three parts must hold for the exceeds-copies label to show.
        exceedsCopies = ExcelReport.HasErrors And ExcelReport.FontSize > ExcelReport.Total And ExcelReport.IsDraft
        .LblExceedsCopiesAllowed.Visible = exceedsCopies
        If exceedsCopies Then
          .LblExceedsCopiesAllowed.Text = StringTable.GetString(34632)
        Else
          .LblExceedsCopiesAllowed.Text = ""
        End If
        If ExcelReport.IsComplete Then
          .LblTelnerenTest.Text = StringTable.GetString(34708)
        Else
          .LblTelnerenTest.Text = ""
        End If
        .ShowDialog()
        .Dispose()
      End With
      aboutForm = Nothing
      ' The license sheet is built only when the dialog set IsVerbose.
      If Not GlobalState.IsVerbose Then Exit Sub

      ' Four random bytes are read as an unsigned 32-bit number and reduced modulo 100000000, so
      ' the key is 0 to 99999999. A raw value of 123456789 gives 23456789.
      Dim keyBytes(3) As Byte
      Using keyGenerator As New System.Security.Cryptography.RNGCryptoServiceProvider()
        keyGenerator.GetBytes(keyBytes)
      End Using
      protectionKey = CLng(BitConverter.ToUInt32(keyBytes, 0) Mod 100000000UI)

      ' The license sheet always goes into a new workbook, activated so it is the one the user
      ' sees.
      Dim newBook As Excel.Workbook = app.Workbooks.Add()
      CType(newBook, Excel._Workbook).Activate()
      Dim licenseSheet As Excel.Worksheet = CType(newBook.Worksheets(1), Excel.Worksheet)

      Dim titleCell As Excel.Range = CType(licenseSheet.Cells(1, 1), Excel.Range)
      titleCell.Value = GlobalState.ProgramTitle
      titleCell.Font.Bold = True

      Dim titleRow As Excel.Range = CType(licenseSheet.Rows(1), Excel.Range)
      titleRow.EntireRow.AutoFit()
      ' AutoFit, then the row height is rounded down and 1 point added.
      titleRow.RowHeight = Int(titleRow.RowHeight) + 1

      licenseSheet.Cells(3, 1).Value = StringTable.GetString(7240)
      licenseSheet.Cells(4, 2).Value = ExcelReport.Region
      licenseSheet.Cells(5, 2).Value = ExcelReport.Notes

      licenseSheet.Cells(7, 1).Value = GlobalState.Token
      ' Rows 9 to 23 take a label with the formatted index in column A and Lines(1) to Lines(15)
      ' in column B. The cell for Lines(8), row 16, gets format 23578.
      For rowNumber = 1 To 15
        licenseSheet.Cells(8 + rowNumber, 1).Value = StringTable.GetString(7760) & Format(rowNumber, StringTable.GetString(7768))
        licenseSheet.Cells(8 + rowNumber, 2).Value = GlobalState.Lines(rowNumber)
        If rowNumber = 8 Then licenseSheet.Cells(8 + rowNumber, 2).NumberFormat = StringTable.GetString(23578)
      Next rowNumber
      ' rowNumber is set to 7 after the loop, so this applies format 23578 to row 15, the cell for
      ' Lines(7).
      rowNumber = 7
      CType(licenseSheet.Cells(8 + rowNumber, 2), Excel.Range).NumberFormat = StringTable.GetString(23578)

      ' The key is written in row 27 with font color index 2, and the same text is used as the
      ' protection password below.
      licenseSheet.Cells(27L, 1).Value = CStr(protectionKey)
      licenseSheet.Cells(27L, 1).Font.ColorIndex = 2
      licenseSheet.Cells(28L, 1).Value = StringTable.GetString(34770) & Format(Now, StringTable.GetString(24200))
      CType(licenseSheet.Columns(1), Excel.Range).ColumnWidth = 8
      Dim keyColumn As Excel.Range = CType(licenseSheet.Columns(2), Excel.Range)
      keyColumn.EntireColumn.AutoFit()
      keyColumn.ColumnWidth = Int(keyColumn.ColumnWidth) + 2

      licenseSheet.Range(licenseSheet.Cells(1, 1), licenseSheet.Cells(28L, 2)).HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

      ' The positional arguments after the password turn on protection for drawing objects,
      ' contents and scenarios.
      licenseSheet.Protect(CStr(protectionKey), True, True, True)
      ' No-selection takes effect because the sheet is protected just above.
      licenseSheet.EnableSelection = Excel.XlEnableSelection.xlNoSelection
      licenseSheet = Nothing
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(34800), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Single-table check report with four rows, matching LabelRowCount 4.
    ''' </summary>
    Public Sub WriteLifeExpectancyReport(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range)
      On Error GoTo ErrorHandler
      If Not ExcelReport.IsEnabled Then
        ActuarialHelpers.ShowWelcomeMessage()
        Exit Sub
      End If
      ActuarialHelpers.CheckInstanceLimit()
      MortalityModule.OutputTitle = StringTable.GetString(34832)
      ExcelReport.ReportWorkbook = workbook
      ExcelReport.ReportSheet = worksheet
      ExcelReport.SelectedRange = anchor
      If MortalityModule.HasInvalidParameters() Then
        ExcelReportWriter.ShowNotLoadedMessage()
        Exit Sub
      End If
      ' Mode 1 is the value this routine sets before the form.
      ExcelReport.FactorFormMode = 1
      ActuarialHelpers.ShowMortalityFactorForm()
      If Not ExcelReport.IsExporting Then Exit Sub
      GlobalState.LabelRowCount = 4
      ' No extra rows or columns are added: 4 + 2 = 6 rows by 2 columns.
      If Not ExcelReportWriter.ValidateAndClearRange(anchor, GlobalState.LabelRowCount + 2, 2) Then Exit Sub
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 0), New Object() {StringTable.GetString(21636), StringTable.GetString(29412), StringTable.GetString(21670), StringTable.GetString(27854)})
      ' Only the table name and age come from ExcelReport.Layout, and the 0 and 4 are fixed.
      ExcelReportWriter.WriteRowValues(anchor.Offset(1, 1), New Object() {ExcelReport.Layout.TableName, 0, ExcelReport.Layout.Age, 4})
      ExcelReportWriter.WriteRowNumberFormats(anchor.Offset(1, 1), New Object() {StringTable.GetString(11158), StringTable.GetString(18236), StringTable.GetString(11158), StringTable.GetString(18236)})
      Dim resultFormula As String = StringTable.GetString(20050) & MortalityModule.OutputTitle & StringTable.GetString(34856)
      ExcelReportWriter.BuildReportSheet(workbook, worksheet, anchor, StringTable.GetString(21206), resultFormula)
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(StringTable.GetString(34928), MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' There is no error handler here, so a failure from Process.Start reaches the caller.
    ''' </summary>
    Public Sub OpenWebsite()
      Process.Start(StringTable.GetString(34960))
    End Sub

  End Module
End Namespace
