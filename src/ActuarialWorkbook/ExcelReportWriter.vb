Imports App.Runtime
Imports ExcelActuarial
Imports ExcelMortality
Imports ExcelReporting
Imports ResourceStrings

Namespace ActuarialWorkbook
  ''' <summary>
  ''' Sheet-side helpers of the report templates in ReportWriter and MortalityModule: the two
  ''' dialogs, the checked and cleared area, the label, value and format columns, the result formula,
  ''' the new tables and interest ranges, borders, and the workbook's named ranges. The shared
  ''' constructor below runs once, before any member of this module is first used.
  ''' LicenseManager.Validate throws when the provider grants no licence, and the module then stays
  ''' unusable for the rest of the AppDomain. The Const texts are compiled into their callers, so
  ''' reading them does not run the constructor.
  ''' </summary>
  <System.ComponentModel.LicenseProvider(GetType(LicenseHost.AppLicenseProvider))>
  Module ExcelReportWriter

    ' Texts of DorsaVan.FrmIntAndMort, which uses them unqualified. That form's captions are
    ' Russian, so these are too. TableNameMustBeUn3 and TableNameMustBeUn4 are shown joined.
    Public Const TitleErrMes As String = "DorsaVan"
    Public Const RangeNameHasBadMes As String = "Выберите существующий диапазон процентных ставок."
    Public Const IncRangeNameMsg As String = "Введите название нового диапазона процентных ставок."
    Public Const RngName As String = "Название диапазона '"
    Public Const BadSymbMessage As String = "' уже используется другим объектом."
    Public Const NameMustBeMess As String = "' совпадает с адресом ячеек или уже используется таблицей (диапазоном)."
    Public Const TableNameMustBeUn1 As String = "Название таблицы '"
    Public Const TableNameMustBeUn2 As String = "' задано для таблиц разных видов. Названия таблиц должны быть уникальными."
    Public Const TableNameMustBeUn3 As String = "' задано для нескольких новых проекций. "
    Public Const TableNameMustBeUn4 As String = "Будет записана только первая из них, остальные будут ссылаться на неё. Продолжить?"
    Public Const ErrNameMes As String = "Непредвиденная ошибка при подтверждении выбора."
    Public Const BtnPrmDefClickErrMes As String = "Непредвиденная ошибка при выборе таблицы (Отказы, Пр.код)."
    Public Const BtnPrmImmClickErrMes As String = "Непредвиденная ошибка при выборе таблицы (Смерть, Пр.код)."
    Public Const BtnSecDefClickErrMes As String = "Непредвиденная ошибка при выборе таблицы (Отказы, Вт.код)."
    Public Const BtnSecImmClickErrMes As String = "Непредвиденная ошибка при выборе таблицы (Смерть, Вт.код)."
    Public Const ShowIntRangeWidgetsErrMes As String = "Непредвиденная ошибка при выборе диапазона процентных ставок."

    ' Items of FrmIntAndMort.LbIntRate, in Config.IntervalIndex order 1 to 4. They follow the
    ' ribbon's lump-sum commands: single rate, select and ultimate, deferred with an immediate
    ' certain period, segmented.
    Private Const IntervalFlatText As String = "Единая ставка"
    Private Const IntervalSelectText As String = "Начальные и окончательные ставки"
    Private Const IntervalDeferredText As String = "Отсроченная рента с гарантированным периодом"
    Private Const IntervalSegmentedText As String = "Сегментированные ставки"
    Private Const IntRateFormCaption As String = "Процентная ставка"
    Private Const StandardButtonText As String = "Стандартная: "
    Private Const CustomButtonText As String = "Таблица: "
    Private Const ProjectionButtonText As String = "Проекция: "

    ' FrmMortality and the messages of this module are English, like the ribbon.
    Private Const MortalityFormCaption As String = "Mortality table"
    Private Const TablesSheetName As String = "Tables"
    Private Const NotLoadedText As String = "The mortality tables and improvement scales are not loaded, so this command cannot run."
    Private Const NoRoomText As String = "The report does not fit on the sheet below and to the right of the active cell. Select a cell with more room and try again."
    Private Const OverwriteText As String = "The cells where the report goes already hold data. Overwrite them?"
    Private Const IntRateFormErrText As String = "Unexpected error while showing the interest rate dialog."
    Private Const MortalityFormErrText As String = "Unexpected error while showing the mortality table dialog."
    Private Const ClearRangeErrText As String = "Unexpected error while preparing the report area."
    Private Const ReportSheetErrText As String = "Unexpected error while writing the report."
    Private Const RateSheetsErrText As String = "Unexpected error while creating the new mortality tables."
    Private Const NamedRangesErrText As String = "Unexpected error while reading the workbook's named ranges."

    ' Excel's XlBordersIndex values of the four edges and the two inside lines.
    Private Const EdgeLeft As Integer = 7
    Private Const EdgeTop As Integer = 8
    Private Const EdgeBottom As Integer = 9
    Private Const EdgeRight As Integer = 10
    Private Const InsideVertical As Integer = 11
    Private Const InsideHorizontal As Integer = 12

    ''' <summary>
    ''' Height of the area that ValidateAndClearRange last cleared. Its top-left cell is at
    ''' GlobalState.AnchorRow and GlobalState.AnchorColumn. BuildReportSheet writes blocks only into
    ''' rows of that area, so a template that cleared no block rows never gets a block left over
    ''' from an earlier run.
    ''' </summary>
    Private ClearedRows As Long

    Sub New()
      System.ComponentModel.LicenseManager.Validate(GetType(ExcelReportWriter))
    End Sub

    ''' <summary>
    ''' Shows the interest-rate and mortality dialog. The four flags show the buttons of
    ''' ReportOptionsList(1), (3), (2) and (4), in that order: primary deferred, secondary deferred,
    ''' primary immediate, secondary immediate. allowFlatRate False drops the single rate from the
    ''' list, which the form reads as GlobalState.IsPaused. The choice reaches the caller only
    ''' through GlobalState: IsDirty is True after OK and False otherwise.
    ''' </summary>
    Public Sub ShowIntRateForm(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal showPrmDef As Boolean, ByVal showSecDef As Boolean,
                               ByVal showPrmImm As Boolean, ByVal showSecImm As Boolean, ByVal allowFlatRate As Boolean, ByVal caption As String)
      On Error GoTo ErrorHandler
      ' Only the form's OK sets it True again, so closing the dialog any other way reads as cancel.
      GlobalState.IsDirty = False
      ' The existing interest ranges for the list below, and the table lists of FrmMortality.
      LoadNamedRanges(workbook, worksheet)
      GlobalState.IsPaused = Not allowFlatRate

      ' Indexed like ReportOptionsList. Loaded tells the form's OK which entries this report uses.
      ' An entry is given its defaults the first time a report uses it.
      Dim shown() As Boolean = {False, showPrmDef, showPrmImm, showSecDef, showSecImm}
      Dim i As Integer
      For i = 1 To 4
        If shown(i) And MortalityModule.ReportOptionsList(i).Standard = 0 Then MortalityModule.InitializeReportOptions(MortalityModule.ReportOptionsList(i))
        MortalityModule.ReportOptionsList(i).Loaded = shown(i)
      Next i

      With New DorsaVan.FrmIntAndMort
        If Len(caption) > 0 Then
          .Text = caption
        Else
          .Text = IntRateFormCaption
        End If

        If allowFlatRate Then .LbIntRate.Items.Add(IntervalFlatText)
        .LbIntRate.Items.Add(IntervalSelectText)
        .LbIntRate.Items.Add(IntervalDeferredText)
        .LbIntRate.Items.Add(IntervalSegmentedText)
        ' The list position is IntervalIndex - 1, or IntervalIndex - 2 without the single rate. A
        ' first run (IntervalIndex 0), or the single rate when it is not listed, selects the first item.
        Dim listIndex As Integer = GlobalState.Config.IntervalIndex - 1
        If Not allowFlatRate Then listIndex = listIndex - 1
        If listIndex < 0 Then listIndex = 0
        ' The form's handler then hides FrameIntRange for the single rate. Without the single rate
        ' every item needs a range, and the handler leaves the panel visible, as designed.
        .LbIntRate.SelectedIndex = listIndex

        ' Selecting a name also checks ObExistingRange (the form's handler), so the option buttons
        ' are set after it. Checking an option runs its CheckedChanged, and ShowIntRangeWidgets shows
        ' the matching input.
        For i = 1 To CInt(MortalityModule.ParameterNameCount)
          .CmbIntRangeName.Items.Add(MortalityModule.ParameterNames(i))
          If UCase(MortalityModule.ParameterNames(i)) = UCase(GlobalState.Config.ExistRangeName) Then .CmbIntRangeName.SelectedIndex = i - 1
        Next i
        .ObExistingRange.Enabled = MortalityModule.ParameterNameCount > 0
        If MortalityModule.ParameterNameCount > 0 And GlobalState.Config.ExistRange Then
          .ObExistingRange.Checked = True
        Else
          .ObNewRange.Checked = True
        End If
        .TbIntRangeName.Text = GlobalState.Config.NewRangeName

        .BtnPrmDef.Visible = showPrmDef
        .BtnSecDef.Visible = showSecDef
        .BtnPrmImm.Visible = showPrmImm
        .BtnSecImm.Visible = showSecImm
        If showPrmDef Then .BtnPrmDef.Text = GetRateButtonText(MortalityModule.ReportOptionsList(1))
        If showSecDef Then .BtnSecDef.Text = GetRateButtonText(MortalityModule.ReportOptionsList(3))
        If showPrmImm Then .BtnPrmImm.Text = GetRateButtonText(MortalityModule.ReportOptionsList(2))
        If showSecImm Then .BtnSecImm.Text = GetRateButtonText(MortalityModule.ReportOptionsList(4))
        .LblDef.Visible = showPrmDef Or showSecDef
        .LblImm.Visible = showPrmImm Or showSecImm
        .LblPrm.Visible = showPrmDef Or showPrmImm
        .LblSec.Visible = showSecDef Or showSecImm
        .FrameMortality.Visible = showPrmDef Or showSecDef Or showPrmImm Or showSecImm

        .ShowDialog()
        .Dispose()
      End With
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(IntRateFormErrText, MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Shows FrmMortality for one ReportOptionsList entry. The form starts from a copy in
    ''' GlobalState.Options and changes only some of its fields. The argument itself is not changed:
    ''' the caller copies GlobalState.Options back when GlobalState.IsReady is True.
    ''' </summary>
    Public Sub ShowMortalityForm(ByVal options As GlobalState.ReportOptions)
      On Error GoTo ErrorHandler
      GlobalState.Options = options
      GlobalState.IsReady = False

      With New DorsaVan.FrmMortality
        .Text = MortalityFormCaption
        ' These two labels stand in for the table-kind options in BuildMortalityReport only.
        .LblComposeProjQx.Visible = False
        .LblComposeProjQx2.Visible = False
        ' The options start unchecked, so checking one runs its CheckedChanged, which runs SetQx.
        Select Case options.Standard
          Case 2
            .ObCus.Checked = True
          Case 3
            .ObPrj.Checked = True
          Case Else
            .ObStd.Checked = True
        End Select
        .ShowDialog()
        .Dispose()
      End With
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(MortalityFormErrText, MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Tells the user that the standard tables or scales are missing, after
    ''' MortalityModule.HasInvalidParameters returned True.
    ''' </summary>
    Public Sub ShowNotLoadedMessage()
      MsgBox(NotLoadedText, MsgBoxStyle.Exclamation, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' The table argument that a template writes for an entry: the standard table's name, or the
    ''' name of the custom table (Standard 2) or projection block (Standard 3), existing or new.
    ''' </summary>
    Public Function GetRateLabel(ByVal options As GlobalState.ReportOptions) As String
      Select Case options.Standard
        Case 2
          If options.ExistingRange Then Return options.RangeName
          Return options.NewRangeName
        Case 3
          If options.ExistingQxRange Then Return options.QxRangeName
          Return options.NewQxRangeName
        Case Else
          Return options.StandardTable
      End Select
    End Function

    ''' <summary>
    ''' Caption of an entry's button in FrmIntAndMort: its kind, then the label of GetRateLabel.
    ''' </summary>
    Public Function GetRateButtonText(ByVal options As GlobalState.ReportOptions) As String
      Select Case options.Standard
        Case 2
          Return CustomButtonText & GetRateLabel(options)
        Case 3
          Return ProjectionButtonText & GetRateLabel(options)
        Case Else
          Return StandardButtonText & GetRateLabel(options)
      End Select
    End Function

    ''' <summary>
    ''' Checks the rowCount by columnCount area whose top-left cell is anchor, and clears it. False,
    ''' with nothing changed, when the area has no rows, runs past the sheet's last row or
    ''' column, or holds data the user does not want overwritten. On True the area is empty and
    ''' unformatted, and GlobalState.AnchorRow and AnchorColumn hold anchor's row and column, which
    ''' BuildCalculationSheet uses for its absolute references.
    ''' </summary>
    Public Function ValidateAndClearRange(ByVal anchor As Excel.Range, ByVal rowCount As Long, ByVal columnCount As Long) As Boolean
      On Error GoTo ErrorHandler
      ' The interest-range builder passes 0 or less when an existing range was chosen.
      If rowCount < 1 Then Return False

      Dim sheet As Excel.Worksheet = CType(anchor.Parent, Excel.Worksheet)
      If anchor.Row + rowCount - 1 > sheet.Rows.Count Or anchor.Column + columnCount - 1 > sheet.Columns.Count Then
        MsgBox(NoRoomText, MsgBoxStyle.Exclamation, StringTable.GetString(1182))
        Return False
      End If

      Dim area As Excel.Range = anchor.Resize(rowCount, columnCount)
      Dim cell As Excel.Range
      For Each cell In area
        If Len(CStr(cell.Formula)) > 0 Then
          If MsgBox(OverwriteText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, StringTable.GetString(1182)) <> MsgBoxResult.Yes Then Return False
          Exit For
        End If
      Next cell

      ' Contents and formats both go; the callers apply their own formats and borders.
      area.Clear()
      GlobalState.AnchorRow = anchor.Row
      GlobalState.AnchorColumn = anchor.Column
      ClearedRows = rowCount
      Return True
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(ClearRangeErrText, MsgBoxStyle.Critical, StringTable.GetString(1182))
      Return False
    End Function

    ''' <summary>
    ''' Writes values(0) to firstCell and each next value one row lower, down one column. The same
    ''' call writes labels and values, so nothing is formatted here.
    ''' </summary>
    Public Sub WriteRowValues(ByVal firstCell As Excel.Range, ByVal values() As Object)
      Dim i As Integer
      For i = 0 To UBound(values)
        firstCell.Offset(i, 0).Value = values(i)
      Next i
    End Sub

    ''' <summary>
    ''' Gives the cell i rows below firstCell the number format formats(i). A format Excel refuses
    ''' leaves that one cell as it is and the others still get theirs.
    ''' </summary>
    Public Sub WriteRowNumberFormats(ByVal firstCell As Excel.Range, ByVal formats() As Object)
      Dim i As Integer
      On Error Resume Next
      For i = 0 To UBound(formats)
        firstCell.Offset(i, 0).NumberFormat = formats(i)
      Next i
    End Sub

    ''' <summary>
    ''' The formula of a template's result cell, one row below its last value row, in the value
    ''' column. It calls worksheet function functionName with the argCount value cells in order, as
    ''' relative R1C1 references: value row k becomes R[k - argCount - 1]C. Two kinds of value cell
    ''' hold a name instead of the argument itself, and the function needs the named Range there, so
    ''' the name goes into the formula: the interest range at interestRow when
    ''' GlobalState.InterestKind is not 0, and the custom table or projection block (Standard 2 or 3)
    ''' of ReportOptionsList(1), (3), (2) and (4) at prmDefRow, secDefRow, prmImmRow and secImmRow. A
    ''' row of 0 means the template has no such argument.
    ''' </summary>
    Public Function BuildResultFormula(ByVal functionName As String, ByVal argCount As Long, ByVal interestRow As Integer, ByVal prmDefRow As Integer,
                                  ByVal secDefRow As Integer, ByVal prmImmRow As Integer, ByVal secImmRow As Integer) As String
      Dim arguments As String = ""
      Dim argument As String
      Dim row As Long
      For row = 1 To argCount
        argument = "R[" & CStr(row - argCount - 1) & "]C"
        If row = interestRow And GlobalState.InterestKind <> 0 Then argument = CStr(GlobalState.InterestArgument)
        If row = prmDefRow Then argument = TableArgument(MortalityModule.ReportOptionsList(1), argument)
        If row = secDefRow Then argument = TableArgument(MortalityModule.ReportOptionsList(3), argument)
        If row = prmImmRow Then argument = TableArgument(MortalityModule.ReportOptionsList(2), argument)
        If row = secImmRow Then argument = TableArgument(MortalityModule.ReportOptionsList(4), argument)
        If row > 1 Then arguments = arguments & ","
        arguments = arguments & argument
      Next row
      Return "=" & functionName & "(" & arguments & ")"
    End Function

    Private Function TableArgument(ByVal options As GlobalState.ReportOptions, ByVal reference As String) As String
      If options.Standard = 2 Or options.Standard = 3 Then Return GetRateLabel(options)
      Return reference
    End Function

    ''' <summary>
    ''' Creates the new custom tables (Standard 2, not an existing range) of the entries this report
    ''' uses, on the workbook's Tables worksheet, which is added after the last sheet when missing.
    ''' Each table is a header cell with its name, then ages 0 to 200 and a rate column of zeros to
    ''' fill in; its defined name covers the age and rate cells. Afterwards the entry names that
    ''' table as an existing range, as WriteOutputColumn does for projection blocks, so a later run
    ''' does not create it again. worksheet is active again at the end.
    ''' </summary>
    Public Sub ArrangeRateSheets(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet)
      On Error GoTo ErrorHandler
      Dim tablesSheet As Excel.Worksheet = Nothing
      Dim tableName As String
      Dim i As Integer
      For i = 1 To 4
        If MortalityModule.ReportOptionsList(i).Loaded And MortalityModule.ReportOptionsList(i).Standard = 2 And Not MortalityModule.ReportOptionsList(i).ExistingRange Then
          tableName = MortalityModule.ReportOptionsList(i).NewRangeName
          ' Two entries may name the same new table; it is written once.
          If Not MortalityModule.IsNameWritten(tableName) Then
            If tablesSheet Is Nothing Then tablesSheet = GetTablesSheet(workbook)
            WriteNewTable(workbook, tablesSheet, tableName)
            MortalityModule.MarkNameWritten(tableName)
          End If
          MortalityModule.ReportOptionsList(i).ExistingRange = True
          MortalityModule.ReportOptionsList(i).RangeName = tableName
          MortalityModule.ReportOptionsList(i).NewRangeName = ""
        End If
      Next i
      If tablesSheet IsNot Nothing Then CType(worksheet, Excel._Worksheet).Activate()
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(RateSheetsErrText, MsgBoxStyle.Critical, StringTable.GetString(1182))
      If tablesSheet IsNot Nothing Then CType(worksheet, Excel._Worksheet).Activate()
    End Sub

    Private Function GetTablesSheet(ByVal workbook As Excel.Workbook) As Excel.Worksheet
      Dim i As Integer
      Dim candidate As Object
      For i = 1 To workbook.Sheets.Count
        candidate = workbook.Sheets(i)
        If UCase(TypeName(candidate)) = "WORKSHEET" Then
          If UCase(candidate.Name) = UCase(TablesSheetName) Then Return CType(candidate, Excel.Worksheet)
        End If
      Next i
      Dim added As Excel.Worksheet = CType(workbook.Worksheets.Add(, workbook.Sheets(workbook.Sheets.Count)), Excel.Worksheet)
      added.Name = TablesSheetName
      Return added
    End Function

    ''' <summary>
    ''' Writes one new table in the columns right of what the sheet already uses, one empty column
    ''' apart: the name in row 1, then 201 rows of age and rate.
    ''' </summary>
    Private Sub WriteNewTable(ByVal workbook As Excel.Workbook, ByVal sheet As Excel.Worksheet, ByVal tableName As String)
      Dim column As Long
      Dim used As Excel.Range = sheet.UsedRange
      If used.Rows.Count = 1 AndAlso used.Columns.Count = 1 AndAlso Len(CStr(used.Formula)) = 0 Then
        column = 1
      Else
        column = used.Column + used.Columns.Count + 1
      End If

      Dim firstCell As Excel.Range = CType(sheet.Cells(2, column), Excel.Range)
      Dim lastCell As Excel.Range = CType(sheet.Cells(202, column + 1), Excel.Range)
      ' The name first: a name Excel refuses stops here, before the table is written.
      workbook.Names.Add(tableName, RefersToR1C1:=R1C1Address(sheet, firstCell, lastCell))

      Dim header As Excel.Range = CType(sheet.Cells(1, column), Excel.Range)
      header.Value = tableName
      header.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
      ' The rates stay 0.
      Dim values(200, 1) As Double
      Dim age As Integer
      For age = 0 To 200
        values(age, 0) = age
      Next age
      sheet.Range(firstCell, lastCell).Value = values
      ApplyOutlineBorders(sheet, firstCell, lastCell)
      FormatInputCells(sheet, firstCell.Offset(0, 1), lastCell)
    End Sub

    ''' <summary>
    ''' Fills in the template around the labels and values already written at anchor. Row 0 gets
    ''' sheetTitle (bold) unless it is "". Rows 1 to LabelRowCount hold the labels (column 0) and
    ''' values (column 1): they get borders, and the values the input format. resultFormula, unless
    ''' "", is the formula of the result cell, at row LabelRowCount + 1 in column 1. Row
    ''' LabelRowCount + 2 stays empty, and the blocks follow from row LabelRowCount + 3, each after one empty row:
    ''' - the new projection blocks of the entries this report uses (MortalityModule.WriteOutputColumn),
    '''   side by side right of their row labels, 7 rows;
    ''' - a new interest range when Config.IntervalIndex is not 1 and Config.ExistRange is False: its
    '''   name in a header row, then 4, 5 or 3 rows (interval 2, 3 or 4) of two cells, in columns 1
    '''   and 2, defined as Config.NewRangeName. Its cells hold numbers to overwrite: zeros, with 999
    '''   as the last X, which CurveSheetReader.TryLoadPoints sets for the last point anyway and which
    '''   makes LoadNamedRanges list the range as an interest range.
    ''' A block is written only inside the rows that ValidateAndClearRange cleared for anchor.
    ''' </summary>
    Public Sub BuildReportSheet(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal anchor As Excel.Range, ByVal sheetTitle As String, ByVal resultFormula As String)
      On Error GoTo ErrorHandler
      Dim labelRows As Long = GlobalState.LabelRowCount
      Dim lastRow As Long = 0
      Dim lastColumn As Long = 1
      Dim i As Integer

      If Len(sheetTitle) > 0 Then
        anchor.Value = sheetTitle
        anchor.Font.Bold = True
      End If
      If labelRows > 0 Then
        ApplyOutlineBorders(worksheet, anchor.Offset(1, 0), anchor.Offset(labelRows, 1))
        FormatInputCells(worksheet, anchor.Offset(1, 1), anchor.Offset(labelRows, 1))
        lastRow = labelRows
      End If
      If Len(resultFormula) > 0 Then
        Dim resultCell As Excel.Range = anchor.Offset(labelRows + 1, 1)
        resultCell.FormulaR1C1 = resultFormula
        resultCell.Font.Bold = True
        ApplyOutlineBorders(worksheet, resultCell, resultCell)
        resultCell.Calculate()
        lastRow = labelRows + 1
      End If

      Dim freeRows As Long = 0
      If GlobalState.AnchorRow = anchor.Row And GlobalState.AnchorColumn = anchor.Column Then freeRows = ClearedRows - (labelRows + 2)
      Dim blockRow As Long = labelRows + 3

      Dim hasNewProjection As Boolean = False
      For i = 1 To 4
        If MortalityModule.ReportOptionsList(i).Loaded And MortalityModule.ReportOptionsList(i).Standard = 3 And Not MortalityModule.ReportOptionsList(i).ExistingQxRange Then hasNewProjection = True
      Next i
      If hasNewProjection And freeRows >= 8 Then
        Dim blockAnchor As Excel.Range = anchor.Offset(blockRow, 0)
        Dim columnOffset As Integer = 0
        For i = 1 To 4
          MortalityModule.WriteOutputColumn(workbook, worksheet, blockAnchor, MortalityModule.ReportOptionsList(i), columnOffset)
        Next i
        If columnOffset > 0 Then
          MortalityModule.WriteRowLabels(blockAnchor)
          ApplyOutlineBorders(worksheet, blockAnchor.Offset(1, 0), blockAnchor.Offset(6, columnOffset))
          SetBorderWeight(worksheet, blockAnchor, blockAnchor.Offset(6, columnOffset), Excel.XlBorderWeight.xlThin)
          lastRow = blockRow + 6
          If columnOffset > lastColumn Then lastColumn = columnOffset
        End If
        blockRow = blockRow + 8
        freeRows = freeRows - 8
      End If

      Dim pointCount As Integer = 0
      Select Case GlobalState.Config.IntervalIndex
        Case 2
          pointCount = 4
        Case 3
          pointCount = 5
        Case 4
          pointCount = 3
      End Select
      Dim rangeName As String = GlobalState.Config.NewRangeName
      If pointCount > 0 And Not GlobalState.Config.ExistRange And freeRows >= pointCount + 2 Then
        If Not MortalityModule.IsNameWritten(rangeName) Then
          Dim firstCell As Excel.Range = anchor.Offset(blockRow + 1, 1)
          Dim lastCell As Excel.Range = anchor.Offset(blockRow + pointCount, 2)
          ' The name first: a name Excel refuses stops here, before the block is written.
          workbook.Names.Add(rangeName, RefersToR1C1:=R1C1Address(worksheet, firstCell, lastCell))
          Dim header As Excel.Range = anchor.Offset(blockRow, 1)
          header.Value = rangeName
          header.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
          Dim points(pointCount - 1, 1) As Double
          points(pointCount - 1, 0) = 999.0
          worksheet.Range(firstCell, lastCell).Value = points
          ApplyOutlineBorders(worksheet, firstCell, lastCell)
          FormatInputCells(worksheet, firstCell, lastCell)
          MortalityModule.LastWrittenName = rangeName
          MortalityModule.MarkNameWritten(rangeName)
          lastRow = blockRow + pointCount
          If lastColumn < 2 Then lastColumn = 2
        End If
      End If

      ' Columns only grow, to the AutoFit width below the title rounded down plus 2.
      Dim column As Long
      Dim oldWidth As Double
      Dim newWidth As Double
      If lastRow > 0 Then
        For column = anchor.Column To anchor.Column + lastColumn
          oldWidth = CDbl(worksheet.Columns(column).ColumnWidth)
          worksheet.Range(anchor.Offset(1, column - anchor.Column), anchor.Offset(lastRow, column - anchor.Column)).Columns.AutoFit()
          newWidth = CDbl(Int(worksheet.Columns(column).ColumnWidth) + 2)
          worksheet.Columns(column).ColumnWidth = Math.Max(oldWidth, newWidth)
        Next column
      End If
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(ReportSheetErrText, MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Text such as ='Sheet 1'!R4C2:R7C3 for Names.Add RefersToR1C1.
    ''' </summary>
    Private Function R1C1Address(ByVal sheet As Excel.Worksheet, ByVal firstCell As Excel.Range, ByVal lastCell As Excel.Range) As String
      Return "='" & Replace(sheet.Name, "'", "''") & "'!R" & CStr(firstCell.Row) & "C" & CStr(firstCell.Column) & ":R" & CStr(lastCell.Row) & "C" & CStr(lastCell.Column)
    End Function

    ''' <summary>
    ''' Draws the four outer edges of the rectangle from firstCell to lastCell with the given
    ''' weight (2 is thin), and no inside lines.
    ''' </summary>
    Public Sub SetBorderWeight(ByVal worksheet As Excel.Worksheet, ByVal firstCell As Excel.Range, ByVal lastCell As Excel.Range, ByVal weight As Long)
      Dim area As Excel.Range = worksheet.Range(firstCell, lastCell)
      area.Borders(EdgeLeft).Weight = weight
      area.Borders(EdgeTop).Weight = weight
      area.Borders(EdgeBottom).Weight = weight
      area.Borders(EdgeRight).Weight = weight
    End Sub

    ''' <summary>
    ''' Thin lines around the rectangle from firstCell to lastCell and between its cells.
    ''' </summary>
    Public Sub ApplyOutlineBorders(ByVal worksheet As Excel.Worksheet, ByVal firstCell As Excel.Range, ByVal lastCell As Excel.Range)
      Dim area As Excel.Range = worksheet.Range(firstCell, lastCell)
      SetBorderWeight(worksheet, firstCell, lastCell, Excel.XlBorderWeight.xlThin)
      If area.Columns.Count > 1 Then area.Borders(InsideVertical).Weight = Excel.XlBorderWeight.xlThin
      If area.Rows.Count > 1 Then area.Borders(InsideHorizontal).Weight = Excel.XlBorderWeight.xlThin
    End Sub

    ''' <summary>
    ''' Marks the rectangle from firstCell to lastCell as cells for the user to fill in: unlocked,
    ''' with the light fill of ActuarialHelpers.ApplyHighlightFill.
    ''' </summary>
    Public Sub FormatInputCells(ByVal worksheet As Excel.Worksheet, ByVal firstCell As Excel.Range, ByVal lastCell As Excel.Range)
      Dim area As Excel.Range = worksheet.Range(firstCell, lastCell)
      area.Locked = False
      ActuarialHelpers.ApplyHighlightFill(area, 1)
    End Sub

    ''' <summary>
    ''' baseName when the workbook has no name of that text, otherwise baseName followed by 1, 2
    ''' and so on, the first that is neither a defined name nor a reference on the report sheet.
    ''' </summary>
    Public Sub FindUnusedName(ByVal workbook As Excel.Workbook, ByVal baseName As String, ByRef unusedName As String)
      Dim counter As Long = 0
      unusedName = baseName
      Do While IsDefinedName(workbook, unusedName) Or Not ProbeSheetName(workbook, ExcelReport.ReportSheet, unusedName)
        counter = counter + 1
        unusedName = baseName & CStr(counter)
      Loop
    End Sub

    ''' <summary>
    ''' True when the report workbook already has a defined name of this text, ignoring case. A
    ''' sheet-level name counts by its part after the "!".
    ''' </summary>
    Public Function NameExists(ByVal name As String) As Boolean
      Return IsDefinedName(ExcelReport.ReportWorkbook, name)
    End Function

    Private Function IsDefinedName(ByVal workbook As Excel.Workbook, ByVal name As String) As Boolean
      On Error GoTo NotFound
      Dim item As Excel.Name
      Dim itemName As String
      For Each item In workbook.Names
        itemName = UCase(item.Name)
        If itemName = UCase(name) Or Mid(itemName, InStr(itemName, "!") + 1) = UCase(name) Then Return True
      Next item
NotFound:
      Return False
    End Function

    ''' <summary>
    ''' True when name can be given to a new range: it does not already refer to cells from
    ''' worksheet, as a range name or as an address like A1 or R1C1 does.
    ''' </summary>
    Public Function ProbeSheetName(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet, ByVal name As String) As Boolean
      On Error GoTo NoCells
      Return worksheet.Range(name) Is Nothing
NoCells:
      Return True
    End Function

    ''' <summary>
    ''' Lists the workbook's named ranges by shape, through ActuarialHelpers.TryGetNamedRangeInfo:
    ''' kind 1 (interest ranges) in MortalityModule.ParameterNames, kind 2 (two-column tables) in
    ''' TableNames, kind 3 (projection blocks) in RateNames and kind 4 (age by year grids) in
    ''' ScaleNames, each from index 1 up to its count. Other names are left out.
    ''' </summary>
    Public Sub LoadNamedRanges(ByVal workbook As Excel.Workbook, ByVal worksheet As Excel.Worksheet)
      On Error GoTo ErrorHandler
      MortalityModule.ParameterNameCount = 0
      MortalityModule.TableNameCount = 0
      MortalityModule.RateNameCount = 0
      MortalityModule.ScaleNameCount = 0
      Dim nameCount As Integer = workbook.Names.Count
      ReDim MortalityModule.ParameterNames(nameCount)
      ReDim MortalityModule.TableNames(nameCount)
      ReDim MortalityModule.RateNames(nameCount)
      ReDim MortalityModule.ScaleNames(nameCount)

      Dim item As Excel.Name
      Dim rangeName As String = ""
      Dim rng As Excel.Range = Nothing
      Dim sheet As Excel.Worksheet = Nothing
      Dim sheetName As String = ""
      Dim rowCount As Integer
      Dim colCount As Integer
      Dim kind As Integer
      For Each item In workbook.Names
        If ActuarialHelpers.TryGetNamedRangeInfo(item, rangeName, rng, sheet, sheetName, rowCount, colCount, kind) Then
          Select Case kind
            Case 1
              MortalityModule.ParameterNameCount = MortalityModule.ParameterNameCount + 1
              MortalityModule.ParameterNames(CInt(MortalityModule.ParameterNameCount)) = rangeName
            Case 2
              MortalityModule.TableNameCount = MortalityModule.TableNameCount + 1
              MortalityModule.TableNames(CInt(MortalityModule.TableNameCount)) = rangeName
            Case 3
              MortalityModule.RateNameCount = MortalityModule.RateNameCount + 1
              MortalityModule.RateNames(CInt(MortalityModule.RateNameCount)) = rangeName
            Case 4
              MortalityModule.ScaleNameCount = MortalityModule.ScaleNameCount + 1
              MortalityModule.ScaleNames(CInt(MortalityModule.ScaleNameCount)) = rangeName
          End Select
        End If
      Next item
      Exit Sub
ErrorHandler:
      If ExcelReport.ShowErrors Then MsgBox(NamedRangesErrText, MsgBoxStyle.Critical, StringTable.GetString(1182))
    End Sub

    ''' <summary>
    ''' Finds the defined name of this text in workbook, ignoring case, and returns its whole range,
    ''' header row and column included. False when there is no such name or it refers to no range.
    ''' </summary>
    Public Function TryGetNamedRange(ByVal workbook As Excel.Workbook, ByVal name As String, ByRef rng As Excel.Range) As Boolean
      On Error GoTo NotFound
      Dim item As Excel.Name
      For Each item In workbook.Names
        If UCase(item.Name) = UCase(name) Then
          rng = item.RefersToRange
          Return rng IsNot Nothing
        End If
      Next item
NotFound:
      Return False
    End Function

  End Module
End Namespace
