' Runs the handlers of an About form. One handler shows fifteen entries of GlobalState.Lines in a
' view-only FrmStdMortality dialog, after first resetting flags in GlobalState and ExcelReport.
' Another opens FrmTest after a right-click and a matching entered code. Both of these send errors
' to a trap that shows a message only when ExcelReport.ShowErrors is on.
#Region "Imports"

Imports App.Runtime
Imports ExcelReporting

#End Region


Namespace DorsaVan
Partial Public Class FrmAbout

#Region "Public Sub New "

    ''' <summary>
    ''' The shared constructor runs once, before the first instance is made; Validate throws if no
    ''' valid license is found, so the form cannot be created.
    ''' </summary>
    Shared Sub New()
        System.ComponentModel.LicenseManager.Validate(GetType(FrmAbout))
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Form Sub's"

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Me.Close()
    End Sub

    Private Sub BtnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInfo.Click

        Dim I As Integer
        Dim LookString As String
        Dim StdMortForm As DorsaVan.FrmStdMortality

        On Error GoTo ErrorTrap
        ' These flags are reset before the dialog opens, so the IsVerbose test afterwards sees
        ' only what the dialog set.
        GlobalState.IsCancelled = True
        GlobalState.IsVerbose = False
        ExcelReport.ListMode = 1

        StdMortForm = New FrmStdMortality
        With StdMortForm
            .Text = "Std Ind 1949-52 Ult Qx"
            .LblSelect.Text = GlobalState.Token
            ' With the paste frame and OK hidden and Cancel relabelled "OK", the dialog can only
            ' be viewed and dismissed.
            .FramePasteWhere.Visible = False
            .BtnOK.Visible = False
            .BtnCancel.Text = "OK"

            .LbQxTables.Items.Clear()

            ' Reads Lines(1) to Lines(15). For example, I = 3 gives "Qx03: " followed by Lines(3).
            For I = 1 To 15
                LookString = "Qx" & Format(I, "00") & ": " & GlobalState.Lines(I)
                .LbQxTables.Items.Add(LookString)
            Next I

            .LblRightClick.Visible = False
            .ShowDialog()
            ' ShowDialog does not dispose a modal form when it closes, so it is disposed here.
            .Dispose()
        End With

        StdMortForm = Nothing

        If GlobalState.IsVerbose Then Close()

        Exit Sub


ErrorTrap:
        ' Errors are swallowed unless ShowErrors is on.
        If ExcelReport.ShowErrors Then MsgBox(Err.Description, MsgBoxStyle.Critical, Globals.ERROR_TITLE)
        Exit Sub

    End Sub

    Private Sub LblBackdoor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LblBackdoor.MouseDown
        Dim Response As String
        Dim FormTest As DorsaVan.FrmTest

        On Error GoTo ErrorTrap

        If e.Button <> MouseButtons.Right Then Exit Sub

        ' This form closes before the prompt, whatever code is then entered.
        Me.Close()

        ' Surrounding spaces are trimmed and letters upper-cased before the comparison with
        ' Globals.SERVICE_CODE.
        Response = UCase(Trim(InputBox("Enter Decode", , "")))

        If Response <> Globals.SERVICE_CODE Then Exit Sub

        FormTest = New FrmTest

        With FormTest
            .Text = GlobalState.ProgramTitle
            .LblTelneren.Text = "ADMIN"
            .ShowDialog()
            .Dispose()
        End With

        Exit Sub

ErrorTrap:
        If ExcelReport.ShowErrors Then MsgBox(Err.Description, MsgBoxStyle.Critical, Globals.ERROR_TITLE)
        Exit Sub
    End Sub

    Private Sub LblTelnerenName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LblTelnerenName.Click
        MsgBox("DorsaVan i Helsingfors.", MsgBoxStyle.OkOnly, Globals.ERROR_TITLE)
    End Sub

    Private Sub BtnCopyID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCopyID.Click
        ' The same ExcelReport.Author value is put on the clipboard and shown in the message.
        My.Computer.Clipboard.SetText(ExcelReport.Author)
        MsgBox("Hardware ID has been copied into the clipboard: " & ExcelReport.Author, MsgBoxStyle.Information, Globals.ERROR_TITLE)
    End Sub

#End Region

End Class
End Namespace
