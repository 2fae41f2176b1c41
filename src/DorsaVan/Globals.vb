Namespace DorsaVan
  ''' <summary>
  ''' Constants of the About box (FrmAbout), which reads them as Globals.X. In namespace DorsaVan this
  ''' module is found before Microsoft.VisualBasic.Globals, which the project imports.
  ''' </summary>
  Module Globals

    ''' <summary>
    ''' Title of the About box's message boxes: the add-in's name, as on the ribbon tab.
    ''' </summary>
    Public Const ERROR_TITLE As String = "DorsaVan"

    ''' <summary>
    ''' Code word that opens the service form (FrmTest) from the About box. The entry is trimmed
    ''' and upper-cased before the comparison, so this must be upper case.
    ''' </summary>
    Public Const SERVICE_CODE As String = "SERVICE"

  End Module
End Namespace

Namespace Bootstrap
  ''' <summary>
  ''' Process-wide set-up that a form needs before its controls are created.
  ''' </summary>
  Public Class Bootstrapper

    ''' <summary>
    ''' Called by a form constructor before InitializeComponent, as AddinModule's constructor does
    ''' with Application.EnableVisualStyles, so the form's controls are drawn with visual styles
    ''' whichever class runs first. Calling it again changes nothing.
    ''' </summary>
    Public Shared Sub Initialize()
      System.Windows.Forms.Application.EnableVisualStyles()
    End Sub

  End Class
End Namespace

Namespace Reporting
  ''' <summary>
  ''' Messages of AddinModule's ribbon handlers, shown with the add-in's name as title.
  ''' </summary>
  Module AddinMessages

    ''' <summary>
    ''' A command failed, or Excel's active objects could not be read.
    ''' </summary>
    Public Const ci_strTooBusyErr As String = "The command could not be completed. Excel may be busy; wait a moment and try again."

    ''' <summary>
    ''' No workbook is active.
    ''' </summary>
    Public Const ci_strWorkBookErr As String = "No workbook is active. Open or create a workbook and try again."

    ''' <summary>
    ''' The active sheet is a chart sheet or a protected worksheet.
    ''' </summary>
    Public Const ci_strAreWeGoodSheetErr As String = "The active sheet is not an unprotected worksheet. Select an unprotected worksheet and try again."

  End Module
End Namespace
