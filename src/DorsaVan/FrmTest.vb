' Handlers for the buttons of a small service form, all working on shared report state held in
' ExcelReport, ReportModule and GlobalState. Most handlers close this form first and then act:
' reset reinitialises the report module after confirmation, the paths button shows the report
' locations, and two buttons build fixed-width text listings in a FrmList dialog. Before a listing
' opens, ExcelReport.ListMode is set to 6 or 7, and after the dialog closes the same number is
' passed to ExportWorkbookReport, but only when ExcelReport.IsCancelled is True. Runtime errors
' jump to a local handler that shows a message only when ExcelReport.ShowErrors is set.
Option Explicit On

Imports App.Runtime
Imports ExcelActuarial
Imports ExcelReporting
Imports Reporting
Imports TextTransforms

Namespace DorsaVan
Partial Public Class FrmTest

  '############################################################################
  '*** Выход из формы
  '############################################################################
  Private Sub BtnExit_Click(ByVal sender As Object, _
                            ByVal e As System.EventArgs) _
  Handles BtnExit.Click

    ' Only closes the form; nothing in the shared report state is touched.
    Me.Close()

  End Sub

  '############################################################################
  '*** Сброс
  '############################################################################
  Private Sub BtnReset_Click(ByVal sender As Object, _
                             ByVal e As System.EventArgs) _
  Handles BtnReset.Click

    '##########################################################################
    '*** Обработка ошибок
    '##########################################################################
    On Error GoTo ErrHandler

    ' Choosing Cancel returns before the form is closed or anything is reloaded.
    If MsgBox(SERVICE_MESSAGES_ARRAY(3), _
              vbOKCancel, GlobalState.ProgramTitle) = vbCancel Then Return

    ' The steps after the close run in a fixed order: initialise the report module, load the data
    ' files with False, then check expiry warnings.
    Me.Close()
    ReportModule.Initialize()
    ReportModule.LoadDataFiles(False)
    ActuarialHelpers.CheckExpiryWarnings()

    Exit Sub

    '##########################################################################
    '*** Обработка ошибок
    '##########################################################################
ErrHandler:
    ' An error in any of the steps above lands here, and the steps after the failing one are
    ' skipped; with ShowErrors off, the handler exits without a message.
    If ExcelReport.ShowErrors Then
      MsgBox(SERVICE_MESSAGES_ARRAY(8), vbCritical, _
             SERVICE_MESSAGES_ARRAY(37))
    End If
    Exit Sub

  End Sub

  '############################################################################
  '*** Пути отчета
  '############################################################################
  Private Sub BtnShowPaths_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) _
  Handles BtnShowPaths.Click

    '##########################################################################
    '*** Обработка ошибок
    '##########################################################################
    On Error GoTo ErrHandler

    Me.Close()

    ' Lists the install folder, report title, source path and output path on separate lines under
    ' a heading message.
    MsgBox(SERVICE_MESSAGES_ARRAY(4) & vbCrLf & vbCrLf & _
           GlobalState.InstallFolder & vbCrLf & _
           ExcelReport.ReportTitle & vbCrLf & _
           ExcelReport.SourcePath & vbCrLf & _
           ExcelReport.OutputPath, _
    vbInformation, SERVICE_MESSAGES_ARRAY(37))

    Exit Sub

    '##########################################################################
    '*** Обработка ошибок
    '##########################################################################
ErrHandler:
    ' Same handling as in reset, with its own message.
    If ExcelReport.ShowErrors Then
      MsgBox(SERVICE_MESSAGES_ARRAY(9), vbCritical, _
             SERVICE_MESSAGES_ARRAY(37))
    End If
    Exit Sub

  End Sub

  '############################################################################
  '*** Информация по смете
  '############################################################################
  Private Sub BtnMrdInfo_Click(ByVal sender As Object, _
                               ByVal e As System.EventArgs) _
  Handles BtnMrdInfo.Click

    '##########################################################################
    '*** Обработка ошибок
    '##########################################################################
    On Error GoTo ErrHandler

    Dim sLine As String
    Dim i, iLenC, iLenK, iLen As Integer

    Me.Close()
    iLenC = 0
    iLenK = 0

    ' First pass finds the longest Label and the longest Kind among entries 1 to StartRow. If
    ' StartRow is below 1, both loops are skipped, both widths stay at 2 and the list is empty.
    For i = 1 To ExcelReport.StartRow
      iLenC = CInt(TextUtilities.Max(iLenC, Len(ExcelReport.Entries(i).Label)))
      iLenK = CInt(TextUtilities.Max(iLenK, Len(ExcelReport.Entries(i).Kind)))
    Next
    ' Adds a two-space gap. For example, labels of length 3 and 7 give a width of 9, so "abc" is
    ' padded with 6 spaces.
    iLenC = iLenC + 2
    iLenK = iLenK + 2

    ' Set before the dialog is created, and matched by the export mode 6 used below.
    ExcelReport.ListMode = 6
    Dim FrmShowList As New FrmList()
    FrmShowList.Text = "ИНФОРМАЦИЯ"

    FrmShowList.LblHeading.Text = "ИНФОРМАЦИЯ ПО СМЕТЕ. КОЛ-ВО ЛИНИЙ - " & _
                                  CStr(ExcelReport.StartRow) & "; "

    FrmShowList.LbInfo.Items.Clear()

    For i = 1 To ExcelReport.StartRow
      iLen = iLenC - Len(ExcelReport.Entries(i).Label)
      sLine = ExcelReport.Entries(i).Label & Space(iLen)
      iLen = iLenK - Len(ExcelReport.Entries(i).Kind)
      sLine = sLine & ExcelReport.Entries(i).Kind & Space(iLen)
      ' Amount is appended as it is, Basis and Status with two decimals and Source with six, each
      ' followed by two spaces. Remark ends the line unpadded, so only Label and Kind line up in
      ' columns.
      sLine = sLine & ExcelReport.Entries(i).Amount & Space(2)
      sLine = sLine & Format(ExcelReport.Entries(i).Basis, "0.00") & Space(2)
      sLine = sLine & Format(ExcelReport.Entries(i).Source, "0.000000") & Space(2)
      sLine = sLine & Format(ExcelReport.Entries(i).Status, "0.00") & Space(2)
      sLine = sLine & ExcelReport.Entries(i).Remark
      FrmShowList.LbInfo.Items.Add(sLine)
    Next

    ' ShowDialog blocks until the list is closed, and only then is the dialog disposed.
    FrmShowList.ShowDialog()
    FrmShowList.Dispose()
    FrmShowList = Nothing

    ' The export runs only when IsCancelled is True after the dialog; otherwise the handler
    ' returns here.
    If Not ExcelReport.IsCancelled Then Exit Sub

    ActuarialHelpers.ExportWorkbookReport(6)

    Exit Sub

    '##########################################################################
    '*** Обработка ошибок
    '##########################################################################
ErrHandler:
    If ExcelReport.ShowErrors Then
      MsgBox(SERVICE_MESSAGES_ARRAY(10), vbCritical, _
             SERVICE_MESSAGES_ARRAY(37))
    End If
    Exit Sub

  End Sub

  '############################################################################
  '*** Информация по клиенту
  '############################################################################
  Private Sub BtnClientInfo_Click(ByVal sender As Object, _
                                 ByVal e As System.EventArgs) _
                          Handles BtnClientInfo.Click

    ' Only shows a message: it has no error handler, and the form stays open.
    MsgBox(SERVICE_MESSAGES_ARRAY(11), vbInformation, _
           GlobalState.ProgramTitle)

    Exit Sub

  End Sub


  '############################################################################
  '*** Информация по НР
  '############################################################################
  Private Sub BtnNrInfo_Click(ByVal sender As Object, _
                               ByVal e As System.EventArgs) _
                        Handles BtnNrInfo.Click

    '##########################################################################
    '*** Обработка ошибок
    '##########################################################################
    On Error GoTo ErrHandler

    Dim sLine As String
    Dim i, iLen, iLenL As Integer

    Me.Close()
    iLenL = 0

    ' CellValues is zero-based, so row i of the listing reads row i-1, with column 0 as the padded
    ' first column.
    For i = 1 To ExcelReport.ErrorCount
      iLenL = CInt(TextUtilities.Max(iLenL, Len(ExcelReport.CellValues(i - 1, 0))))
    Next

    ' Adds a six-space gap. For example, a widest value of length 10 gives 16, so a value of
    ' length 4 gets 12 spaces before column 1.
    iLenL = iLenL + 6

    ' Matched by the export mode 7 used below.
    ExcelReport.ListMode = 7
    Dim FrmShowList As New FrmList()
    FrmShowList.Text = "ИНФОРМАЦИЯ"

    FrmShowList.LblHeading.Text = "ИНФОРМАЦИЯ ПО НР. КОЛ-ВО ЛИНИЙ - " & _
                                  CStr(ExcelReport.ErrorCount) & "; "

    FrmShowList.LbInfo.Items.Clear()

    For i = 1 To ExcelReport.ErrorCount
      iLen = iLenL - Len(ExcelReport.CellValues(i - 1, 0))
      sLine = ExcelReport.CellValues(i - 1, 0) & Space(iLen) & ExcelReport.CellValues(i - 1, 1)
      FrmShowList.LbInfo.Items.Add(sLine)
    Next

    FrmShowList.ShowDialog()
    FrmShowList.Dispose()
    FrmShowList = Nothing

    ' As in the estimate listing, the export is reached only when IsCancelled is True.
    If Not ExcelReport.IsCancelled Then Exit Sub

    ActuarialHelpers.ExportWorkbookReport(7)

    Exit Sub

    '##########################################################################
    '*** Обработка ошибок
    '##########################################################################
ErrHandler:
    ' Same handling as the other handlers, with its own message.
    If ExcelReport.ShowErrors Then
      MsgBox(SERVICE_MESSAGES_ARRAY(12), vbCritical, _
             SERVICE_MESSAGES_ARRAY(37))
    End If
    Exit Sub

  End Sub

End Class
End Namespace
