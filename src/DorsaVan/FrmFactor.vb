' Collects the inputs for a factor report in a dialog and writes them into the shared
' ExcelReport.Layout, with ExcelReport.FactorFormMode, read when OK is pressed, deciding which
' fields are read and required. OK checks every applicable field and gathers all problems into one
' message; only when there are none does it set ExcelReport.IsExporting to True and close. Cancel
' sets IsExporting to False, so callers can read that flag once the dialog has closed.
Imports ExcelReporting
Imports App.Runtime

Namespace DorsaVan
Public Class FrmFactor
    ''' <summary>
    ''' Runs once, before the form type is first used, so license validation comes before any
    ''' instance is created.
    ''' </summary>
    Shared Sub New()
        System.ComponentModel.LicenseManager.Validate(GetType(FrmFactor))
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ExcelReport.IsExporting = False
        Me.Close()
    End Sub

    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        On Error GoTo HandleErr
        Dim X As Integer, Msg As String, EntryText As String
        Dim StrLabel As String

        Dim NeedSecMort As Boolean = (ExcelReport.FactorFormMode = 2 Or ExcelReport.FactorFormMode = 3)
        Dim NeedSecAge As Boolean = (ExcelReport.FactorFormMode = 3 Or ExcelReport.FactorFormMode = 5)

        Msg = ""
        StrLabel = IIf(NeedSecAge, "from", "end valuation data")

        ' Primary Mortality
        X = CmbPrmMort.SelectedIndex
        ' The combo index is offset by one into GlobalState.Records: picking the third entry
        ' (index 2) takes Records(3).Name.
        If X < 0 Then Msg = Msg & "Select a primary mortality" & StrLabel & vbCrLf _
        Else ExcelReport.Layout.TableName = GlobalState.Records(X + 1).Name

        ' Secondary Mortality
        If NeedSecAge Then
            X = CmbSecMort.SelectedIndex
            ' The secondary mortality is read only in modes 3 and 5, the same modes that ask for a
            ' secondary age.
            If X < 0 Then Msg = Msg & "Select a secondary mortality" & vbCrLf _
            Else ExcelReport.Layout.JointTableName = GlobalState.Records(X + 1).Name
        End If

        ' Interest Rate
        EntryText = Trim(TbIntRate.Text)
        If Len(EntryText) <= 0 Or Not IsNumeric(EntryText) Then
            Msg = Msg & "You must specify an interest rate..." & vbCrLf
        Else
            ' The rate is typed as a percentage: "4.5" is stored as 0.045.
            ExcelReport.Layout.Rate = (CDbl(EntryText)) / 100
        End If

        ' Ages
        If ExcelReport.FactorFormMode <> 6 And ExcelReport.FactorFormMode <> 7 Then
            ' Modes 6 and 7 skip the primary age entirely.
            EntryText = Trim(TbPrmAge.Text)
            If Len(EntryText) <= 0 Or Not IsNumeric(EntryText) Then
                Msg = Msg & "Select a primary age" & StrLabel & vbCrLf
            Else
                ExcelReport.Layout.Age = CSng(EntryText)
            End If
        End If

        If NeedSecAge Then
            EntryText = Trim(TbSecAge.Text)
            If Len(EntryText) <= 0 Or Not IsNumeric(EntryText) Then
                Msg = Msg & "Select a secondary age..." & vbCrLf
            Else
                ExcelReport.Layout.JointAge = CSng(EntryText)
            End If
        End If

        ' The end age is required in every mode except 1, 6 and 7.
        If ExcelReport.FactorFormMode <> 1 And ExcelReport.FactorFormMode <> 6 And ExcelReport.FactorFormMode <> 7 Then
            EntryText = Trim(TbToAge.Text)
            If Len(EntryText) <= 0 Or Not IsNumeric(EntryText) Then
                If NeedSecMort Then
                    Msg = Msg & "Select a primary age to end valuation data..." & vbCrLf
                Else
                    Msg = Msg & "Select an age to end valuation data..." & vbCrLf
                End If
            Else
                ' The end age goes to Term when a secondary mortality is needed, otherwise to
                ' StartYear.
                If NeedSecMort Then ExcelReport.Layout.Term = CSng(EntryText) Else ExcelReport.Layout.StartYear = CSng(EntryText)
            End If
        End If

        ' Values already written to Layout stay there even when validation fails, and the form
        ' stays open for correction.
        If Len(Msg) > 0 Then
            Msg = "Errors in dialog box" & vbCrLf & Msg
            MsgBox(Msg, , "DorsaVan")
            Exit Sub
        End If

        ExcelReport.IsExporting = True   ' Go ahead if no errors
        Me.Close()
        Exit Sub

HandleErr:
        ' Any runtime error above, such as a Records lookup failing, jumps here; the form stays
        ' open and IsExporting is not changed.
        If ExcelReport.ShowErrors Then MsgBox("Error loading interest rates & Mortality rates . Check and try again.", MsgBoxStyle.Critical, "DorsaVan")
    End Sub
End Class
End Namespace
