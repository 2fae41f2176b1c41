' A dialog for picking entries from a list box and choosing how an export proceeds. It returns its
' result only through shared state: OK stores the selection as flags in SelectedTables and sets
' ExportChoice to 1, List sets it to 2, and Cancel sets it to 0, each then closing the form. A
' right-click on an entry can open that entry's details in some list modes.
Imports System.ComponentModel

Namespace DorsaVan
<LicenseProvider(GetType(LicenseHost.AppLicenseProvider))> _
Public Class FrmStdMortality

    ''' <summary>
    ''' This check runs once for the type, before any instance exists; if LicenseManager.Validate
    ''' throws, no FrmStdMortality can be created.
    ''' </summary>
    Shared Sub New()
        LicenseManager.Validate(GetType(FrmStdMortality))
    End Sub

    Public Sub New()
        Bootstrap.Bootstrapper.Initialize()
        InitializeComponent()
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ExcelReporting.ExcelReport.ExportChoice = 0
        Me.Close()
    End Sub

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click


        On Error GoTo ErrorHandler
        App.Runtime.GlobalState.UseNewWorkbook = Me.ObNewBook.Checked

        App.Runtime.GlobalState.SelectedTableCount = Me.LbQxTables.SelectedItems.Count

        ' ReDim also clears flags from an earlier run. SelectedTables is 1-based: list index n
        ' sets SelectedTables(n + 1), so slot 0 stays unused.
        ReDim App.Runtime.GlobalState.SelectedTables(ExcelMortality.MortalityModule.ActiveHeaderCount)
        Dim n As Integer
        Dim i As Integer
        ' With nothing selected the count is 0, so the loop runs from 0 to -1 and sets no flags.
        For i = 0 To CInt(App.Runtime.GlobalState.SelectedTableCount - 1)

            n = Me.LbQxTables.SelectedIndices(i)
            App.Runtime.GlobalState.SelectedTables(n + 1) = True

        Next i


        ' This check comes after ReDim, so an empty selection still clears the old flags, but the
        ' form stays open and ExportChoice keeps its value.
        If App.Runtime.GlobalState.SelectedTableCount < 1 Then
            MsgBox("Selection Error", MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End If

        ' ExportChoice tells the caller how the dialog ended: 0 cancel, 1 paste, 2 list.
        ExcelReporting.ExcelReport.ExportChoice = 1

        Me.Close()

        Exit Sub
' On an error the form stays open and ExportChoice is left unchanged. The message shows only when
' ShowErrors is on.
ErrorHandler:
        If ExcelReporting.ExcelReport.ShowErrors = True Then
            MsgBox("Select Error", MsgBoxStyle.Critical, "Error")
        End If
    End Sub

    Private Sub BtnList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnList.Click

        On Error GoTo ErrorHandler

        ' With IsCancelled set, the form closes with ExportChoice unchanged, and IsVerbose is set
        ' instead.
        If App.Runtime.GlobalState.IsCancelled Then
            App.Runtime.GlobalState.IsVerbose = True
            Me.Close()
            Exit Sub
        End If

        ExcelReporting.ExcelReport.ExportChoice = 2
        Me.Close()
        Exit Sub
ErrorHandler:
        If ExcelReporting.ExcelReport.ShowErrors = True Then
            MsgBox("List Error", MsgBoxStyle.Critical, "Error")
        End If
    End Sub

    Private Sub LbQxTables_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LbQxTables.MouseDown
        Dim n As Integer
        On Error GoTo ErrorHandler
        If ExcelReporting.ExcelReport.ListMode = 1 Then Exit Sub

        If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub

        ' With no selection, SelectedIndex is -1, so n is 0 and the handler returns; the third row
        ' gives n = 3.
        n = Me.LbQxTables.SelectedIndex + 1
        If n < 1 Then Exit Sub

        If ExcelReporting.ExcelReport.ListMode <> 2 And ExcelReporting.ExcelReport.ListMode <> 3 And ExcelReporting.ExcelReport.ListMode <> 4 Then Exit Sub

        Call ExcelActuarial.ActuarialHelpers.ShowEntryDetails(ExcelMortality.MortalityModule.TableKind, n)

        Exit Sub

ErrorHandler:
        If ExcelReporting.ExcelReport.ShowErrors = True Then
            MsgBox("Select Error", MsgBoxStyle.Critical, "Error")
        End If
    End Sub
End Class
End Namespace
