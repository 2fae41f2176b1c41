' Each button sets the shared ExcelReport.IsCancelled flag before closing the form, so code
' running after the close can read the choice.
Namespace DorsaVan
Public Class FrmList

    Private Sub BtnList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnList.Click
        ExcelReporting.ExcelReport.IsCancelled = True
        Me.Close()
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        ' The flag keeps its last value between uses, so this path writes False explicitly.
        ExcelReporting.ExcelReport.IsCancelled = False
        Me.Close()
    End Sub
End Class
End Namespace
