' Handles the ribbon buttons of an Excel add-in by collecting the running application, the active
' workbook, sheet and cell, and handing them to a report or table builder in ReportWriter or
' MortalityModule. Most handlers call AreWeGoodAllObjects, then AreWeGood, which checks that a
' workbook exists and the active sheet is an unprotected worksheet. It also saves the current
' calculation mode into the caller's variable and switches Excel to manual; the caller must write
' that mode back after the builder returns. The About and table handlers skip AreWeGood and test
' the MortalityModule.IsInitialized flag themselves. Every handler traps errors with On Error,
' restores calculation when a mode was saved and shows a message box.
Imports AddinExpress.MSO
Imports System.ComponentModel
Imports Reporting
Imports ExcelActuarial
Imports ExcelReporting2
Imports ExcelMortality

Namespace DorsaVan
Partial Public Class AddinModule

	''' <summary>
	''' The shared constructor runs once, before the type is first used; LicenseManager.Validate
	''' throws if no valid license is found for this type, so the module cannot be created without
	''' one.
	''' </summary>
	Shared Sub New()
		LicenseManager.Validate(GetType(AddinModule))
	End Sub

#Region "CurrentInstance"
	''' <summary>
	''' Casts the instance held by the Add-in Express base class to this class, so other code can
	''' reach ExcelApp and the handlers without holding a reference.
	''' </summary>
	Public Shared ReadOnly Property CurrentInstance() As AddinModule
		Get
			Return CType(ADXAddinModule.CurrentInstance, AddinModule)
		End Get
	End Property
#End Region

#Region "Add-in Express automatic code"
	''' <summary>
	''' Returns Excel Application object
	''' </summary>
	Public ReadOnly Property ExcelApp() As Excel._Application
		Get
			' Every calculation save and restore in the handlers goes through this cast of the
			' host application.
			Return CType(Me.HostApplication, Excel._Application)
		End Get
	End Property
#End Region


#Region "local functions"
	
	''' <summary>
	''' Returns True only when WorkBook is not Nothing, the sheet's type name is "Worksheet" in any
	''' letter case, and the sheet's contents are not protected. Only on True has enviro been filled
	''' and Excel switched to manual, so callers that get False exit without restoring anything.
	''' </summary>
	Private Function AreWeGood _
		( _
		ByVal WorkBook As Excel.Workbook, _
		ByVal WorkSheet As Object, _
		ByRef enviro As Integer _
		) As Boolean
		
		' Any error ends up at EndError with the busy message. The function then returns its default
		' of False, so the caller exits without touching calculation.
		On Error GoTo EndError
		
		'	Get application pointer
		Dim objApp = ExcelApp.Application
		
		'	Get WorkBook
		' Shared side effect. The About, Qx table and scale table handlers read this flag without
		' calling this function, so there it keeps the value from the last call made here.
		MortalityModule.IsInitialized = ( Not WorkBook Is Nothing)

		'	make sure workbook is available
		If ( MortalityModule.IsInitialized ) Then
			
			'	make sure we can write to the worksheet
			If (  (UCase(TypeName(WorkSheet)) = "WORKSHEET") And ( Not WorkSheet.ProtectContents ) ) Then
				
				'	set globals
				If ( MortalityModule.IsInitialized ) Then
					' XlCalculation values are nonzero (automatic is -4105, manual -4135,
					' semiautomatic 2), so a caller's enviro still at its default 0 means no mode
					' was saved.
					enviro = ExcelApp.Calculation
					' Manual mode keeps Excel from recalculating the workbook each time the
					' builder writes a cell.
					ExcelApp.Calculation = Excel.XlCalculation.xlCalculationManual
				End If
				
				' Assigning the function name sets the result; no other path sets it, so every
				' other exit returns False.
				AreWeGood = True
			Else
				' Reached when the active sheet is a chart or other non-worksheet, or when its
				' contents are protected.
				MsgBox(ci_strAreWeGoodSheetErr, MsgBoxStyle.Exclamation, AddinName )
			End If
		Else
			MsgBox(ci_strWorkBookErr, MsgBoxStyle.Exclamation, AddinName )
		End If
		
		' Without this exit the success path would fall into EndError and show the busy message.
		Exit Function
EndError:
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName )
	End Function
	
	'	tries to get all automation pointers enabling the command to continue
	Private Sub AreWeGoodAllObjects _
		( _
		ByRef app As Object, _
		ByRef workbook As Object, _
		ByRef sheet As Object, _
		ByRef objRange As Object _
		)
		
		' On an error the message shows and the sub returns normally, so the caller goes on with
		' whatever was assigned; arguments not yet reached keep the placeholder objects the caller
		' passed in.
		On Error GoTo EndError
		
		'	Get application pointer
		app = ExcelApp.Application

		'	Get WorkBook
		workbook = ExcelApp.ActiveWorkbook

		' The active sheet may be a chart sheet; AreWeGood rejects it by its type name.
		sheet = ExcelApp.ActiveSheet

		'	Get objects
		objRange = ExcelApp.ActiveCell
		' Keeps the normal path from falling into the error message.
		Exit Sub
EndError:
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName )
	End Sub
	
	
#End Region


	''' <summary>
	''' Runs when the add-in loads. The four calls run in this order, and a failure in any of them
	''' jumps to the message, so the calls after it are skipped.
	''' </summary>
	Private Sub AddinModule_AddinInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.AddinInitialize
		On Error GoTo EndError

		ReportModule.Initialize()
		ReportModule.BuildReportLines()
		ReportModule.LoadDataFiles(False)
		ActuarialHelpers.CheckExpiryWarnings()

		Exit Sub
EndError:
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName )
	End Sub

	'	DorsaVan help
	Private Sub XlaHelp_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnDorsaVanHelp.OnClick
		' Any failure opening the guide ends at the busy message rather than raising out of the
		' ribbon event.
		On Error GoTo EndError

		'	Start the help interface
		ReportWriter.OpenUserGuide()

		Exit Sub	
EndError:
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName )		
	End Sub

	'	Visit our website
	Private Sub WebsiteLink_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnVisitWebsite.OnClick
		' Same error handling as the help button; the link is opened by ReportWriter.
		On Error GoTo EndError

		ReportWriter.OpenWebsite()
		
		Exit Sub	
EndError:
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName )		
	End Sub

	'	About
	Private Sub XlaAbout_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnAbout.OnClick
		' Stays 0 unless the flag below is True, which is what lets the error path tell whether a
		' mode was saved.
		Dim enviro As Integer
		' New Object gives placeholders that AreWeGoodAllObjects replaces with the live Excel
		' objects.
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		' No sheet check is made here, so the about sheet is written even when the active sheet is
		' protected or is a chart.
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		' When the flag is False, calculation is left as it is for both the write and the restore.
		If (MortalityModule.IsInitialized) Then
			enviro = ExcelApp.Calculation
			ExcelApp.Calculation = Excel.XlCalculation.xlCalculationManual
		End If

		' Unlike the report handlers, this call also receives the application object.
		ReportWriter.ShowAboutAndLicenseSheet(app, workbook, sheet, objRange)

		'	set environment back
		If (MortalityModule.IsInitialized) Then
			' Puts back the mode saved above, for example -4105 if Excel was on automatic.
			ExcelApp.Calculation = enviro
		End If

		Exit Sub	
EndError:
		' If automatic (-4105) was saved and the sheet writer failed, this restores it; with 0
		' nothing was saved and the mode is left alone.
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName )		
	End Sub

	''' <summary>
	''' Template for the report handlers that follow: gather the objects, validate and switch to
	''' manual, write the report, restore the mode.
	''' </summary>
	Private Sub PVSingleTemplate_OnClick( _
		ByVal sender As System.Object _
		, ByVal control As AddinExpress.MSO.IRibbonControl _
		, ByVal pressed As Boolean _
		) Handles BtnPVFacSingle.OnClick
		
		' Declared before On Error so the EndError block can read it even if a failure comes
		' before AreWeGood runs.
		Dim enviro As Integer
		
		On Error GoTo EndError
		
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object
		
		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		' A False result means calculation was never changed, so exiting here needs no restore.
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' The writer gets the workbook, the active sheet and the active cell.
		ReportWriter.WritePresentValueReport( workbook, sheet, objRange )

		'	set environment back
		ExcelApp.Calculation = enviro
				
		' Skips EndError, whose restore and message are only for failures.
		Exit Sub
EndError:
		' A failure inside the writer lands here with Excel still in manual mode, so the saved
		' mode is written back before the message.
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName )		
	End Sub
	
	''' <summary>
	''' Same flow as the handler above; only the writer called differs.
	''' </summary>
	Private Sub PVJointSurvivorTemplate_OnClick( _
		ByVal sender As System.Object _
		, ByVal control As AddinExpress.MSO.IRibbonControl _
		, ByVal pressed As Boolean _
		) Handles BtnPVFacJS.OnClick
		
		Dim enviro As Integer
		
		On Error GoTo EndError
		
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object
			
		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub
		
		' Receives the same three objects as the other report writers.
		ReportWriter.WriteExtendedMortalityReport( workbook, sheet, objRange )
		
		'	set environment back
		ExcelApp.Calculation = enviro
		
		Exit Sub
		
EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName )		
	End Sub
	
	
	''' <summary>
	''' Same flow; calls ReportWriter.WriteSummaryReport.
	''' </summary>
	Private Sub BtnPVFacCertain_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnPVFacCertain.OnClick

		Dim enviro As Integer

		On Error GoTo EndError

		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Runs with Excel in manual calculation until the line after it.
		ReportWriter.WriteSummaryReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same validate, switch to manual, write, restore sequence.
	''' </summary>
	Private Sub BtnConFacCC_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnConFacCC.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Calls WriteAnnuityReport with the active workbook, sheet and cell.
		ReportWriter.WriteAnnuityReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteLifeInsuranceReport.
	''' </summary>
	Private Sub BtnConFacJS_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnConFacJS.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' The restore below runs only if this call returns without error.
		ReportWriter.WriteLifeInsuranceReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WritePremiumReport.
	''' </summary>
	Private Sub BtnConFacLI_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnConFacLI.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' On failure, EndError restores the saved mode instead of the line below.
		ReportWriter.WritePremiumReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteReserveReport.
	''' </summary>
	Private Sub BtnActEquiv_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnActEquiv.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Writes into the active sheet that AreWeGood confirmed is unprotected.
		ReportWriter.WriteReserveReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteLifeExpectancyReport.
	''' </summary>
	Private Sub BtnLifeExpect_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnLifeExpect.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Runs only after AreWeGood returned True, so enviro holds a real mode.
		ReportWriter.WriteLifeExpectancyReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteSelectedTableReport.
	''' </summary>
	Private Sub BtnLumpSumSingleRate_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnLumpSumSingleRate.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Uses the active cell fetched in AreWeGoodAllObjects.
		ReportWriter.WriteSelectedTableReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteVariantTwoReport.
	''' </summary>
	Private Sub BtnLumpSumSelUlt_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnLumpSumSelUlt.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Calculation is put back to enviro once this returns.
		ReportWriter.WriteVariantTwoReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteVariantThreeReport.
	''' </summary>
	Private Sub BtnLumpSumDefImm_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnLumpSumDefImm.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Runs on the validated worksheet, with Excel in manual mode.
		ReportWriter.WriteVariantThreeReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteVariantFourReport.
	''' </summary>
	Private Sub BtnLumpSumSegmented_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnLumpSumSegmented.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' A failure here still gets the mode restored in EndError.
		ReportWriter.WriteVariantFourReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteRatesReport.
	''' </summary>
	Private Sub BtnDisFacSingle_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnDisFacSingle.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Receives the workbook, sheet and active cell from this click.
		ReportWriter.WriteRatesReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteSecondRatesReport.
	''' </summary>
	Private Sub BtnDisFacJoint_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnDisFacJoint.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Runs between the switch to manual and the restore.
		ReportWriter.WriteSecondRatesReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteRatesByYearReport.
	''' </summary>
	Private Sub BtnAccFacSingle_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnAccFacSingle.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Writes into the active, unprotected worksheet.
		ReportWriter.WriteRatesByYearReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteRatesByAgeReport.
	''' </summary>
	Private Sub BtnAccFacJoint_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnAccFacJoint.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' The mode saved in enviro is restored after this returns.
		ReportWriter.WriteRatesByAgeReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same sequence; calls WriteInterestRateReport.
	''' </summary>
	Private Sub BtnInterestRange_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnInterestRange.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Called only when AreWeGood returned True.
		ReportWriter.WriteInterestRateReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same validation and restore, but the builder comes from MortalityModule instead of
	''' ReportWriter.
	''' </summary>
	Private Sub BtnProjQxRange_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnProjQxRange.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Also gets the active cell, unlike the three table builders below.
		MortalityModule.BuildMortalityReport(workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Like About, this skips AreWeGood, so the table is built even when the active sheet is
	''' protected or is a chart.
	''' </summary>
	Private Sub BtnQxTable_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnQxTable.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		' Uses whatever value the flag already holds; enviro stays 0 when it is False, so neither
		' the restore below nor the error path touches calculation.
		If (MortalityModule.IsInitialized) Then
			enviro = ExcelApp.Calculation
			ExcelApp.Calculation = Excel.XlCalculation.xlCalculationManual
		End If

		' Gets the application, workbook and sheet but not the active cell.
		MortalityModule.BuildFirstTableReport(app, workbook, sheet)

		'	set environment back
		If (MortalityModule.IsInitialized) Then
			ExcelApp.Calculation = enviro
		End If

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same unchecked flow as the handler above, calling the second table builder.
	''' </summary>
	Private Sub BtnScaleTable_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnScaleTable.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (MortalityModule.IsInitialized) Then
			enviro = ExcelApp.Calculation
			ExcelApp.Calculation = Excel.XlCalculation.xlCalculationManual
		End If

		' Runs in manual mode only when the flag was True.
		MortalityModule.BuildSecondTableReport(app, workbook, sheet)

		'	set environment back
		If (MortalityModule.IsInitialized) Then
			ExcelApp.Calculation = enviro
		End If

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same unchecked flow, calling the third table builder.
	''' </summary>
	Private Sub BtnScale2dTable_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnScale2dTable.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (MortalityModule.IsInitialized) Then
			enviro = ExcelApp.Calculation
			ExcelApp.Calculation = Excel.XlCalculation.xlCalculationManual
		End If

		' Gets the application, workbook and sheet, like the other table builders.
		MortalityModule.BuildThirdTableReport(app, workbook, sheet)

		'	set environment back
		If (MortalityModule.IsInitialized) Then
			ExcelApp.Calculation = enviro
		End If

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Back to the checked flow: AreWeGood must pass before the sheet is built.
	''' </summary>
	Private Sub BtnComFxAnnuity_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnComFxAnnuity.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' Unlike the report writers, this builder also gets the application object.
		ReportWriter.BuildStandardCalculationSheet(app, workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub

	''' <summary>
	''' Same checked flow as the handler above, with the alternate calculation sheet.
	''' </summary>
	Private Sub BtnComFxInsurance_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles BtnComFxInsurance.OnClick
		Dim enviro As Integer
		Dim app As New Object, workbook As New Object, sheet As New Object, objRange As New Object

		On Error GoTo EndError

		'	Make sure we have pointers to everything and
		'	input is clean
		AreWeGoodAllObjects(app, workbook, sheet, objRange)
		If (Not AreWeGood(workbook, sheet, enviro)) Then Exit Sub

		' If this fails, EndError restores the saved mode before showing the message.
		ReportWriter.BuildAlternateCalculationSheet(app, workbook, sheet, objRange)

		'	set environment back
		ExcelApp.Calculation = enviro

		Exit Sub

EndError:
		If enviro <> 0 Then ExcelApp.Calculation = enviro
		MsgBox(ci_strTooBusyErr, MsgBoxStyle.Critical, AddinName)
	End Sub
	
End Class
End Namespace
