' Drives a dialog in which the user picks a mortality table: a standard table from the loaded
' records, a custom table on the Tables worksheet, or a projection built from a base table and an
' improvement scale. Radio-button CheckedChanged handlers route to the SetQx routines, which show
' the matching controls and fill their lists from GlobalState and MortalityModule, preselecting
' entries saved in GlobalState.Options. On OK the choices are validated, and ObtainMortProj
' gathers the projection details into MortalityModule fields. Everything is then copied into
' GlobalState.Options and GlobalState.IsReady is set to True, while Cancel sets it to False.
' Several routines uncheck and then recheck a radio button so that its CheckedChanged handler runs
' even when the button was already checked.
Imports App.Runtime
Imports ExcelReporting
Imports ActuarialWorkbook
Imports ExcelActuarial
Imports ExcelMortality
Imports SpreadsheetCurves

Namespace DorsaVan
''' <summary>
''' GlobalState.Options serves as the saved dialog state: OK writes it, and the SetQx routines read
''' it back to preselect the last confirmed choices.
''' </summary>
Public Class FrmMortality

    Shared Sub New()
        ' Runs once, before the first instance is built; LicenseManager.Validate throws a
        ' LicenseException when no valid license is granted for this form type, so the form cannot
        ' be created.
        System.ComponentModel.LicenseManager.Validate(GetType(FrmMortality))
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click

        ' Leaves GlobalState.Options untouched and clears IsReady, so the form closes with no
        ' choice confirmed.
        GlobalState.IsReady = False
        Me.Close()

    End Sub

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click

        ' Any runtime error jumps to ErrHandler, which leaves the form open and IsReady unchanged.
        On Error GoTo ErrHandler

        Dim RangeName As String = ""
        Dim NewName As String = ""
        Dim TableType As Integer

        ' Type codes: 1 is a standard table, 2 is a custom table and 3 is a projection. These
        ' match the values later stored in Options.Standard.
        If ObCus.Checked Then
            TableType = 2
        ElseIf ObPrj.Checked Then
            TableType = 3
        Else
            TableType = 1
        End If

        If TableType = 1 Then
            'Standard mortality table
            If CmbStandard.SelectedIndex < 0 Then
                MsgBox("Select the standard mortality table you want to use.", MsgBoxStyle.Exclamation, "DorsaVan")
                Exit Sub
            End If
        Else

            Dim ProjMsg As String
            If TableType = 2 Then
                ' ProjMsg is a suffix spliced into the shared messages, so one wording serves both
                ' custom tables and projection tables.
                ProjMsg = ""
            Else
                ProjMsg = " used to project biometric rates"
            End If

            If ObExistingRange.Checked Then
                'Existing table
                RangeName = CmbQxRangeName.SelectedItem
                ' With nothing selected, SelectedItem is Nothing, and Len of a Nothing string is
                ' 0, so this branch also catches an empty selection.
                If Len(RangeName) <= 0 Then
                    MsgBox("The name of the existing mortality table" & ProjMsg & " must be specified.", MsgBoxStyle.Exclamation, "DorsaVan")
                    Exit Sub
                End If
            Else
                'New table
                NewName = Trim(TbQxRangeName.Text)
                If Len(NewName) <= 0 Then
                    MsgBox("The name of the mortality table" & ProjMsg & " must be specified.", MsgBoxStyle.Exclamation, "DorsaVan")
                    Exit Sub
                End If
                ' A new name must pass two checks: it must not match an existing name, and
                ' ProbeSheetName must accept it on the report sheet. Failing either one keeps the
                ' form open.
                If ExcelReportWriter.NameExists(NewName) Then
                    MsgBox("The name of the mortality table" & ProjMsg & " to be created must be unique. The name '" & NewName & "' is already used by another object.", MsgBoxStyle.Exclamation, "DorsaVan")
                    Exit Sub
                Else
                    If Not ExcelReportWriter.ProbeSheetName(ExcelReport.ReportWorkbook, ExcelReport.ReportSheet, NewName) Then
                        ProjMsg = "The name of the mortality table" & ProjMsg & " to be created must be unique. The name '" & NewName & "' is already used by a table (range)."
                        MsgBox(ProjMsg, MsgBoxStyle.Exclamation, "DorsaVan")
                        Exit Sub
                    End If
                End If
                ' Only a new custom table is refused when the workbook structure is protected; a
                ' new projection table passes this check.
                If TableType = 2 And ExcelReport.ReportWorkbook.ProtectStructure Then
                    ProjMsg = "Tables cannot be defined on a protected workbook." &
                       vbLf & "Unprotect the workbook structure so that a single defined range can be created."
                    MsgBox(ProjMsg, MsgBoxStyle.Exclamation, "DorsaVan")
                    Exit Sub
                End If

                If TableType = 3 Then
                    ' Projection details are collected only for a new projection table.
                    ' ObtainMortProj shows its own message listing the problems and returns False
                    ' when any input is missing or out of range.
                    If Not ObtainMortProj() Then
                        Exit Sub
                    End If
                End If
            End If

        End If

        ' This branches on the radio buttons rather than on TableType, using the same mapping, so
        ' each of the three types writes its own set of option fields.
        If ObStd.Checked Then
            'Create a reference to a standard table
            GlobalState.Options.Standard = 1
            GlobalState.Options.StandardTable = CmbStandard.SelectedItem
        ElseIf ObCus.Checked Then
            'Create a new table from scratch
            GlobalState.Options.Standard = 2
            ' Custom-table settings go to RangeName and NewRangeName, while projections use the
            ' Qx-named fields, so each type keeps its own last names for the next time the form
            ' opens.
            GlobalState.Options.ExistingRange = ObExistingRange.Checked
            GlobalState.Options.RangeName = RangeName
            GlobalState.Options.NewRangeName = NewName
        ElseIf ObPrj.Checked Then
            'Compose a mortality projection
            GlobalState.Options.Standard = 3
            GlobalState.Options.ExistingQxRange = ObExistingRange.Checked
            GlobalState.Options.QxRangeName = RangeName
            GlobalState.Options.NewQxRangeName = NewName
            ' These values were filled by ObtainMortProj during validation above.
            GlobalState.Options.ProjType = MortalityModule.ProjType
            GlobalState.Options.BaseStandard = ObStandardBase.Checked
            GlobalState.Options.BaseTable = MortalityModule.BaseTableName
            GlobalState.Options.BaseRange = MortalityModule.BaseRange
            ' A two-dimensional projection (ProjType 2) keeps the scale fields and blanks the male
            ' projection fields; types 0 and 1 do the reverse. The same radio button and
            ' MortalityModule values feed whichever set is kept.
            If MortalityModule.ProjType = 2 Then
                GlobalState.Options.ScaleStandard = ObStandardScale.Checked
                GlobalState.Options.ScaleTable = MortalityModule.ScaleTable
                GlobalState.Options.ScaleRange = MortalityModule.ScaleRange

                GlobalState.Options.MaleProj = False
                GlobalState.Options.MaleProjTable = ""
                GlobalState.Options.MaleProjRange = ""

            Else

                GlobalState.Options.ScaleStandard = False
                GlobalState.Options.ScaleTable = ""
                GlobalState.Options.ScaleRange = ""

                GlobalState.Options.MaleProj = ObStandardScale.Checked
                GlobalState.Options.MaleProjTable = MortalityModule.ScaleTable
                GlobalState.Options.MaleProjRange = MortalityModule.ScaleRange
            End If
            GlobalState.Options.BaseYear = MortalityModule.BaseYear
            GlobalState.Options.ProjYear = MortalityModule.ProjYear
            GlobalState.Options.Round = MortalityModule.Round
        End If
        ' IsReady is set only after every option is written, so a value of True always comes with
        ' a complete set of options.
        GlobalState.IsReady = True
        Me.Close()

        Exit Sub

ErrHandler:
        ' ShowErrors only decides whether the message appears; in either case the form stays open.
        If ExcelReport.ShowErrors Then _
            MsgBox("Unexpected error while confirming the mortality table.", MsgBoxStyle.Critical, "DorsaVan")
    End Sub

    Private Sub Ob2Dimensional_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ob2Dimensional.CheckedChanged
        ' All three projection-type radios call SetQxProj, so it runs for the radio losing its
        ' check as well as for the one gaining it.
        SetQxProj()
    End Sub

    Private Sub ObCus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObCus.CheckedChanged
        ' The standard, custom and projection radios all call SetQx; each run reads the radios'
        ' current state, so the last run reflects the final choice.
        SetQx()
    End Sub

    Private Sub ObCustomBase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObCustomBase.CheckedChanged
        SetQxRangeBase()
    End Sub

    Private Sub ObCustomScale_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObCustomScale.CheckedChanged
        SetQxRangeScale()
    End Sub

    Private Sub ObExistingRange_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObExistingRange.CheckedChanged
        ' The existing-range and new-range radios both call SetQxNewRange, which reads the current
        ' state, so repeated runs during a switch settle on the final choice.
        SetQxNewRange()
    End Sub

    Private Sub ObGenerational_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObGenerational.CheckedChanged
        SetQxProj()
    End Sub

    Private Sub ObNewRange_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObNewRange.CheckedChanged
        SetQxNewRange()
    End Sub

    Private Sub ObPrj_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObPrj.CheckedChanged
        SetQx()
    End Sub

    Private Sub ObStandardBase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObStandardBase.CheckedChanged
        SetQxRangeBase()
    End Sub

    Private Sub ObStandardScale_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObStandardScale.CheckedChanged
        SetQxRangeScale()
    End Sub

    Private Sub ObStatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObStatic.CheckedChanged
        SetQxProj()
    End Sub

    Private Sub ObStd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObStd.CheckedChanged
        SetQx()
    End Sub

    ''' <summary>
    ''' Switches the name input between a list of existing names and a text box for a new name, and
    ''' sets the explanatory text for custom versus projection tables. For a new projection it also
    ''' restores the saved projection type.
    ''' </summary>
    Private Sub SetQxNewRange()

        On Error GoTo ErrHandler

        Dim UseExistingRange As Boolean
        Dim IsCustomTable As Boolean = ObCus.Checked

        UseExistingRange = ObExistingRange.Checked

        CmbQxRangeName.Visible = UseExistingRange
        TbQxRangeName.Visible = Not UseExistingRange
        LblQxRangeName.Visible = Not UseExistingRange

        ' In VB, Not binds tighter than And, so the label shows only for a new custom table.
        LblNewMortRangeMsg.Visible = Not UseExistingRange And IsCustomTable
        ' Centres the label over the projection frame. For example, a frame with Left 10 and Width
        ' 300 and a label of Width 100 gives Left = 10 + (300 - 100) / 2 = 110.
        LblNewMortRangeMsg.Left = FrameProjQx.Left + (FrameProjQx.Width - LblNewMortRangeMsg.Width) / 2
        LblNewMortRangeMsg.Top = FrameProjQx.Top + (FrameProjQx.Height - LblNewMortRangeMsg.Height) / 2

        ' The projection frame shows only for a new projection table, because only that case needs
        ' the projection inputs.
        FrameProjQx.Visible = Not IsCustomTable And Not UseExistingRange

        Dim Msg As String
        If IsCustomTable Then
            If UseExistingRange Then
                ' The list is filled only while empty; SetQx clears it whenever the table type
                ' changes, so it is refilled with the names for the new type.
                If CmbQxRangeName.Items.Count <= 0 Then
                    If MortalityModule.TableNameCount > 0 Then
                        For i As Integer = 1 To CInt(MortalityModule.TableNameCount)
                            CmbQxRangeName.Items.Add(MortalityModule.TableNames(i))
                        Next i
                        ' The Find routine returns a 1-based position, so subtracting 1 gives the
                        ' list index. A result of 0 gives -1, which leaves the list with no
                        ' selection.
                        CmbQxRangeName.SelectedIndex = MortalityModule.FindTableNameIndex(GlobalState.Options.RangeName) - 1
                    End If
                End If
            Else
                TbQxRangeName.Text = GlobalState.Options.NewRangeName
            End If
            Msg = "The name specifies the table on the Tables worksheet to be created."
            LblQxRangeName.Text = Msg
        Else
            If UseExistingRange Then
                If CmbQxRangeName.Items.Count <= 0 Then
                    If MortalityModule.RateNameCount > 0 Then
                        For i As Integer = 1 To CInt(MortalityModule.RateNameCount)
                            CmbQxRangeName.Items.Add(MortalityModule.RateNames(i))
                        Next i
                        ' Projection tables restore QxRangeName here, while custom tables restore
                        ' RangeName above.
                        CmbQxRangeName.SelectedIndex = MortalityModule.FindRateNameIndex(GlobalState.Options.QxRangeName) - 1
                    End If
                End If
            Else
                TbQxRangeName.Text = GlobalState.Options.NewQxRangeName
            End If
            Msg = "The name specifies the mortality table on the Tables worksheet " &
                  "that is used to project biometric rates. A new table will be created on a blank unprotected worksheet."
            LblQxRangeName.Text = Msg
        End If

        If Not IsCustomTable And Not UseExistingRange Then
            ' Saved type codes 0 and 1 select static and generational, and any other value selects
            ' two-dimensional. Checking a radio that was not already checked raises its
            ' CheckedChanged handler, which runs SetQxProj.
            If GlobalState.Options.ProjType = 0 Then
                Me.ObStatic.Checked = True
            ElseIf GlobalState.Options.ProjType = 1 Then
                Me.ObGenerational.Checked = True
            Else
                Me.Ob2Dimensional.Checked = True
            End If
        End If

        Exit Sub

ErrHandler:

        If ExcelReport.ShowErrors Then _
            MsgBox("Unexpected error while setting the table name options.", MsgBoxStyle.Critical, "DorsaVan")

    End Sub

    ''' <summary>
    ''' Shows the controls for the selected table type. It fills the standard list, or it sets the
    ''' existing-range and new-range radios from the available names and the saved options.
    ''' </summary>
    Private Sub SetQx()

        Dim UseExistingRange As Boolean

        On Error GoTo ErrHandler

        Dim TableType As Integer

        If ObCus.Checked Then
            TableType = 2
        ElseIf ObPrj.Checked Then
            TableType = 3
        Else
            TableType = 1
        End If

        ' Each control's visibility is a Boolean comparison on TableType, so exactly one of the
        ' standard combo and the range frame is shown.
        CmbStandard.Visible = TableType = 1
        FrameQxRange.Visible = TableType = 2 Or TableType = 3
        FrameProjQx.Visible = TableType = 3 And ObNewRange.Checked
        LblNewMortRangeMsg.Visible = TableType = 2
        ' Custom tables and projection blocks list different names, so the existing-name list is
        ' refilled for the type now chosen.
        CmbQxRangeName.Items.Clear()

        If TableType = 1 Then
            If CmbStandard.Items.Count <= 0 Then
                ' Standard tables are Records 1 to RecordCount, added in order, so subtracting 1
                ' from the found position gives the list index.
                For i As Integer = 1 To GlobalState.RecordCount
                    CmbStandard.Items.Add(GlobalState.Records(i).Name)
                Next i
            End If
            ' The selection is restored from Options.StandardTable on every call, even when the
            ' list was already filled.
            CmbStandard.SelectedIndex = CurveSheetReader.FindTableIndex(GlobalState.Options.StandardTable) - 1
        ElseIf TableType = 2 Then
            LblSpecifyRange.Text = "Specify the mortality table to be created on the Tables worksheet"
            ' The existing-range option is disabled when no custom table names exist. It is chosen
            ' only when names exist and the saved option asked for it.
            ObExistingRange.Enabled = (MortalityModule.TableNameCount > 0)
            UseExistingRange = MortalityModule.TableNameCount > 0 And GlobalState.Options.ExistingRange
            If UseExistingRange Then
                ' Unchecking before checking makes the radio raise CheckedChanged, and so run
                ' SetQxNewRange, even when it was already checked.
                ObExistingRange.Checked = False
                ObExistingRange.Checked = True
            Else
                ObNewRange.Checked = False
                ObNewRange.Checked = True
            End If
        Else
            LblSpecifyRange.Text = "Specify the mortality table used to project biometric rates on the Tables worksheet"
            ' Projection tables depend on RateNameCount instead of TableNameCount, so the two
            ' types can differ in whether the existing-range option is available.
            ObExistingRange.Enabled = (MortalityModule.RateNameCount > 0)
            UseExistingRange = MortalityModule.RateNameCount > 0 And GlobalState.Options.ExistingQxRange
            If UseExistingRange Then
                ObExistingRange.Checked = False
                ObExistingRange.Checked = True
            Else
                ObNewRange.Checked = False
                ObNewRange.Checked = True
            End If
        End If

        Exit Sub

ErrHandler:

        If ExcelReport.ShowErrors Then _
            MsgBox("Unexpected error while setting the table type options.", MsgBoxStyle.Critical, "DorsaVan")

    End Sub

    ''' <summary>
    ''' Sets up the projection inputs for the chosen projection type: the base-table and scale
    ''' radios, the label text, the year boxes and the rounding list. The values come from the saved
    ''' options.
    ''' </summary>
    Private Sub SetQxProj()

        On Error GoTo ErrHandler

        Dim ProjType As Integer

        ' Values 0, 1 and 2 match Options.ProjType and MortalityModule.ProjType.
        If ObStatic.Checked Then
            ProjType = 0
        ElseIf ObGenerational.Checked Then
            ProjType = 1
        Else
            ProjType = 2
        End If

        ' Custom base tables need at least one entry in TableNames; otherwise the standard-base
        ' radio is forced.
        ObCustomBase.Enabled = MortalityModule.TableNameCount > 0
        If MortalityModule.TableNameCount > 0 And Not GlobalState.Options.BaseStandard Then
            ObCustomBase.Checked = False
            ObCustomBase.Checked = True
        Else
            ObStandardBase.Checked = False
            ObStandardBase.Checked = True
        End If

        ' Static and generational projections read the improvement scale from TableNames and
        ' restore it through Options.MaleProj. Two-dimensional projections use ScaleNames and
        ' Options.ScaleStandard.
        If ProjType = 0 Or ProjType = 1 Then
            'Long-term projection. Default scale.  
            'Generational. Mortality improvement scale.
            ObCustomScale.Text = "Custom"
            ObCustomScale.Enabled = MortalityModule.TableNameCount > 0
            If MortalityModule.TableNameCount > 0 And Not GlobalState.Options.MaleProj Then
                ObCustomScale.Checked = False
                ObCustomScale.Checked = True
            Else
                ObStandardScale.Checked = False
                ObStandardScale.Checked = True
            End If
        Else
            ' The same radio button is relabelled, so its meaning depends on the projection type.
            ' BtnOK_Click stores it into MaleProj or ScaleStandard to match.
            ObCustomScale.Text = "Male rates"
            ObCustomScale.Enabled = MortalityModule.ScaleNameCount > 0
            If MortalityModule.ScaleNameCount > 0 And Not GlobalState.Options.ScaleStandard Then
                ObCustomScale.Checked = False
                ObCustomScale.Checked = True
            Else
                ObStandardScale.Checked = False
                ObStandardScale.Checked = True
            End If
        End If

        Dim Msg As String
        If ObStatic.Checked Then
            Msg = "Projections through year:"
        Else
            Msg = "Final scaling year:"
        End If
        LblProjYear.Text = Msg

        ' A saved year of zero or less shows an empty box, which ObtainMortProj later reports as a
        ' missing year.
        If GlobalState.Options.BaseYear > 0 Then
            Msg = GlobalState.Options.BaseYear
        Else
            Msg = ""
        End If
        TbBaseYear.Text = Msg

        If GlobalState.Options.ProjYear > 0 Then
            Msg = GlobalState.Options.ProjYear
        Else
            Msg = ""
        End If
        TbProjYear.Text = Msg

        ' The rounding list is built only once. On later calls the routine ends here, so the saved
        ' rounding is not reapplied over the user's choice.
        If CmbRound.Items.Count > 0 Then Exit Sub

        For i As Integer = 3 To 12
            CmbRound.Items.Add(CStr(i))
        Next i
        CmbRound.Items.Add("Interpolate")
        ' The items are "3" to "12" at indexes 0 to 9, then "Interpolate" at index 10. A saved
        ' Round of 3 selects index 0, and a Round of 13 selects "Interpolate"; ObtainMortProj
        ' reverses this by adding 3.
        CmbRound.SelectedIndex = GlobalState.Options.Round - 3

        Exit Sub

ErrHandler:

        If ExcelReport.ShowErrors Then _
            MsgBox("Unexpected error while setting the projection options.", MsgBoxStyle.Critical, "DorsaVan")

    End Sub

    ''' <summary>
    ''' Shows either the standard base-table list (the same records as the standard list) or the
    ''' custom base-range list, and fills whichever is shown on first use.
    ''' </summary>
    Private Sub SetQxRangeBase()

        On Error GoTo ErrHandler

        'Set base
        Dim UseMortTable As Boolean = ObStandardBase.Checked
        Dim ListCtrl, RangeCtrl As ComboBox
        Dim i, NRef As Integer

        ListCtrl = CmbBaseTable
        RangeCtrl = CmbBaseRange
        ListCtrl.Visible = UseMortTable
        RangeCtrl.Visible = Not UseMortTable

        If UseMortTable Then
            ' Neither list is cleared, because its contents do not depend on the projection type,
            ' so each is filled and preselected only once.
            If ListCtrl.Items.Count <= 0 Then
                NRef = GlobalState.RecordCount
                For i = 1 To NRef
                    ListCtrl.Items.Add(GlobalState.Records(i).Name)
                Next i
                If GlobalState.RecordCount > 0 Then
                    ListCtrl.SelectedIndex = CurveSheetReader.FindTableIndex(GlobalState.Options.BaseTable) - 1
                End If
            End If
        ElseIf RangeCtrl.Items.Count <= 0 Then
            ' With no custom table names the range list stays empty, and ObtainMortProj then
            ' reports a missing base range.
            If MortalityModule.TableNameCount <= 0 Then Exit Sub
            For i = 1 To CInt(MortalityModule.TableNameCount)
                RangeCtrl.Items.Add(MortalityModule.TableNames(i))
            Next i
            RangeCtrl.SelectedIndex = MortalityModule.FindTableNameIndex(GlobalState.Options.BaseRange) - 1
        End If
        Exit Sub

ErrHandler:

        If ExcelReport.ShowErrors Then _
            MsgBox("Unexpected error while setting the base mortality table.", MsgBoxStyle.Critical, "DorsaVan")

    End Sub

    ''' <summary>
    ''' Fills the scale list or the scale-range list for the current projection type and restores
    ''' the matching saved selection.
    ''' </summary>
    Private Sub SetQxRangeScale()

        On Error GoTo ErrHandler

        'Set scale
        Dim UseMortTable As Boolean = ObStandardScale.Checked
        ' Static and generational projections count as improvement scales; two-dimensional
        ' projections use the secondary headers and ScaleNames instead.
        Dim Improvement As Boolean = ObStatic.Checked Or ObGenerational.Checked
        Dim ListCtrl, RangeCtrl As ComboBox
        Dim i, NRef As Integer

        ListCtrl = CmbScaleTable
        RangeCtrl = CmbScaleRange
        ListCtrl.Visible = UseMortTable
        RangeCtrl.Visible = Not UseMortTable

        If UseMortTable Then
            ' Both lists are cleared on every call because their contents depend on the projection
            ' type, so the selection is reset to the saved option each time.
            ListCtrl.Items.Clear()
            If Improvement Then
                'Mortality improvement scale
                NRef = MortalityModule.PrimaryHeaderCount
                For i = 1 To NRef
                    ListCtrl.Items.Add(MortalityModule.PrimaryHeaders(i).Name)
                Next i
                If MortalityModule.PrimaryHeaderCount > 0 Then
                    ' Improvement scales restore from Options.MaleProjTable, and the other case
                    ' restores from Options.ScaleTable, matching the fields that BtnOK_Click
                    ' writes for each projection type.
                    ListCtrl.SelectedIndex = MortalityModule.FindPrimaryHeaderIndex(GlobalState.Options.MaleProjTable) - 1
                End If
            Else
                NRef = MortalityModule.SecondaryHeaderCount
                For i = 1 To NRef
                    ListCtrl.Items.Add(MortalityModule.SecondaryHeaders(i).Name)
                Next i
                If MortalityModule.SecondaryHeaderCount > 0 Then
                    ListCtrl.SelectedIndex = MortalityModule.FindSecondaryHeaderIndex(GlobalState.Options.ScaleTable) - 1
                End If
            End If
        Else
            RangeCtrl.Items.Clear()
            If Improvement Then
                'Mortality improvement scale
                If MortalityModule.TableNameCount <= 0 Then Exit Sub
                NRef = CInt(MortalityModule.TableNameCount)
            Else
                If MortalityModule.ScaleNameCount <= 0 Then Exit Sub
                NRef = CInt(MortalityModule.ScaleNameCount)
            End If
            For i = 1 To NRef
                If Improvement Then
                    RangeCtrl.Items.Add(MortalityModule.TableNames(i))
                Else
                    RangeCtrl.Items.Add(MortalityModule.ScaleNames(i))
                End If
            Next i
            If Improvement Then
                ' The same 1-based-to-index conversion as the other lists, using the name finder
                ' that matches the source list filled above.
                RangeCtrl.SelectedIndex = MortalityModule.FindTableNameIndex(GlobalState.Options.MaleProjRange) - 1
            Else
                RangeCtrl.SelectedIndex = MortalityModule.FindScaleNameIndex(GlobalState.Options.ScaleRange) - 1
            End If
        End If

        Exit Sub

ErrHandler:

        If ExcelReport.ShowErrors Then _
        MsgBox("Unexpected error while setting the projection scale.", MsgBoxStyle.Critical, "DorsaVan")

    End Sub

    ''' <summary>
    ''' Reads the projection inputs into MortalityModule fields. It collects every problem into one
    ''' message, so the user sees all of them at once, and returns True only when none were found.
    ''' </summary>
    Private Function ObtainMortProj() As Boolean

        On Error GoTo ErrHandler

        Dim Msg As String = ""
        ' The result starts as True and is set to False only when a message was collected or an
        ' error occurs.
        ObtainMortProj = True

        'Obtain specification for mortality projection

        MortalityModule.ProjType = -1
        ' Clearing every field first means that any input left unselected or invalid stays blank
        ' or zero instead of keeping a value from an earlier attempt.
        MortalityModule.BaseTableName = ""
        MortalityModule.BaseRange = ""

        MortalityModule.ScaleTable = ""
        MortalityModule.ScaleRange = ""
        MortalityModule.BaseYear = 0

        MortalityModule.ProjYear = 0
        MortalityModule.Round = 0

        If ObStatic.Checked Then
            MortalityModule.ProjType = 0
        ElseIf ObGenerational.Checked Then
            MortalityModule.ProjType = 1
        ElseIf Ob2Dimensional.Checked Then
            MortalityModule.ProjType = 2
        Else
            ' If no projection-type radio is checked, ProjType stays -1.
            AppendMsg(Msg, "Select the projection type.")
        End If

        Dim i As Integer
        If ObStandardBase.Checked Then
            ' SelectedIndex is -1 when nothing is chosen, so i is 0 or less only in that case.
            i = CmbBaseTable.SelectedIndex + 1
            If i <= 0 Then
                AppendMsg(Msg, "Select the base mortality table.")
            Else
                MortalityModule.BaseTableName = CmbBaseTable.SelectedItem
            End If
        Else
            i = CmbBaseRange.SelectedIndex + 1
            If i <= 0 Then
                AppendMsg(Msg, "Select the base mortality table (range).")
            Else
                MortalityModule.BaseRange = CmbBaseRange.SelectedItem
            End If
        End If

        If ObStandardScale.Checked Then
            i = CmbScaleTable.SelectedIndex + 1
            If i <= 0 Then
                AppendMsg(Msg, "Select the mortality improvement scale.")
            Else
                MortalityModule.ScaleTable = CmbScaleTable.SelectedItem
            End If
        Else
            i = CmbScaleRange.SelectedIndex + 1
            If i <= 0 Then
                AppendMsg(Msg, "Select the mortality improvement scale (range).")
            Else
                MortalityModule.ScaleRange = CmbScaleRange.SelectedItem
            End If
        End If

        Dim Yr
        Yr = TbBaseYear.Text
        ' IsWholeNumber is checked before CInt, so text such as "abc" adds a message instead of
        ' raising a conversion error.
        If MortalityModule.IsWholeNumber(Yr) Then
            MortalityModule.BaseYear = CInt(Yr)
            ' Both years must lie from 1900 to 2300 inclusive. For example, 1899 is reported,
            ' while 1900 and 2300 are accepted. An out-of-range year is still stored in BaseYear
            ' or ProjYear.
            If MortalityModule.BaseYear < 1900 Or MortalityModule.BaseYear > 2300 Then
                Call AppendMsg(Msg, "The base year must range from " & CStr(1900) & " to " & CStr(2300) & ".")
            End If
        Else
            Call AppendMsg(Msg, "Enter the base (starting) year.")
        End If

        Yr = TbProjYear.Text
        If MortalityModule.IsWholeNumber(Yr) Then
            MortalityModule.ProjYear = CInt(Yr)
            If MortalityModule.ProjYear < 1900 Or MortalityModule.ProjYear > 2300 Then
                Call AppendMsg(Msg, "The projection years must range from " & CStr(1900) & " to " & CStr(2300) & ".")
            End If
        Else
            Call AppendMsg(Msg, "Enter the final projection (ending) year.")
        End If

        i = CmbRound.SelectedIndex
        If i < 0 Then
            Call AppendMsg(Msg, "Select the rounding precision.")
        Else
            ' The stored rounding is the list index plus 3: index 0 gives 3, and "Interpolate" at
            ' index 10 gives 13.
            MortalityModule.Round = i + 3
        End If

        ' For example, with no base table and base year 1850, Msg is a line feed, then "Select the
        ' base mortality table.", then a line feed, then the year-range message, so each problem
        ' appears on its own line under the prefix.
        If Len(Msg) > 0 Then
            ObtainMortProj = False

            Msg = "Unable to compose the mortality projection: " & Msg

            MsgBox(Msg, MsgBoxStyle.Exclamation, "DorsaVan")
        End If

        Exit Function

ErrHandler:

        ' A runtime error returns False without any message, so BtnOK_Click exits and the form
        ' stays open.
        ObtainMortProj = False

    End Function

    Private Sub AppendMsg(ByRef Msg As String, ByVal AddMsg As String)

        ' Each addition is preceded by a line feed, so even the first message starts on a new line
        ' after the text that is later prefixed to Msg.
        Msg = Msg & vbLf & AddMsg

    End Sub

    ''' <summary>
    ''' A right-click shows details for the selected scale. Code 2 is passed while the list holds
    ''' the primary headers (static or generational), and code 3 while it holds the secondary
    ''' headers.
    ''' </summary>
    Private Sub CmbScaleTable_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CmbScaleTable.MouseDown

        On Error GoTo ErrHandler

        If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub

        Dim iTable As Integer
        iTable = CmbScaleTable.SelectedIndex + 1
        ' SelectedIndex + 1 gives the 1-based entry position; with nothing selected it is 0 and
        ' nothing is shown.
        If iTable < 1 Then Exit Sub

        If ObStatic.Checked Or ObGenerational.Checked Then
            ActuarialHelpers.ShowEntryDetails(2, iTable)
        Else
            ActuarialHelpers.ShowEntryDetails(3, iTable)
        End If

        Exit Sub

ErrHandler:

        If ExcelReport.ShowErrors Then _
            MsgBox("Unexpected error while showing the scale table.", MsgBoxStyle.Critical, "DorsaVan")

    End Sub

    ''' <summary>
    ''' A right-click shows details for the selected standard table, passing code 1 and its 1-based
    ''' position in the records list.
    ''' </summary>
    Private Sub CmbStandard_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CmbStandard.MouseDown

        On Error GoTo ErrHandler

        If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub

        Dim iTable As Integer
        iTable = CmbStandard.SelectedIndex + 1
        If iTable < 1 Then Exit Sub
        ActuarialHelpers.ShowEntryDetails(1, iTable)

        Exit Sub

ErrHandler:

        If ExcelReport.ShowErrors Then _
            MsgBox("Unexpected error while showing the standard table.", MsgBoxStyle.Critical, "DorsaVan")

    End Sub

    ''' <summary>
    ''' Uses the same code 1 as the standard list because the base-table list is filled from the
    ''' same records in the same order.
    ''' </summary>
    Private Sub CmbBaseTable_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CmbBaseTable.MouseDown

        On Error GoTo ErrHandler

        If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub

        Dim iTable As Integer
        iTable = CmbBaseTable.SelectedIndex + 1
        If iTable < 1 Then Exit Sub
        ActuarialHelpers.ShowEntryDetails(1, iTable)

        Exit Sub

ErrHandler:

        If ExcelReport.ShowErrors Then _
            MsgBox("Unexpected error while showing the base table.", MsgBoxStyle.Critical, "DorsaVan")

    End Sub

End Class
End Namespace
