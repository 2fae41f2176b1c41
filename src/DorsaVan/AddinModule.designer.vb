Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports AddinExpress.MSO

Namespace DorsaVan
<ProgId("DorsaVan.AddinModule"), _
 Guid("FFA208B4-AD11-477D-9C1D-36ED7994DE03"), _
 LicenseProvider(GetType(LicenseHost.AppLicenseProvider))> _
Public Class AddinModule
    Inherits ADXAddinModule

    Private components As IContainer

    Public Overrides Function GetContainer() As IContainer
        If components Is Nothing Then
            components = New Container
        End If
        Return components
    End Function

    <ComRegisterFunctionAttribute()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        ADXAddinModule.ADXRegister(t)
    End Sub

    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        ADXAddinModule.ADXUnregister(t)
    End Sub

    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub

    <DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        Application.EnableVisualStyles()
        InitializeComponent()
    End Sub

    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.AdxRibbonTab1 = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.AdxRibbonGroup1 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonGroup2 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonGroup3 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonGroup4 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonSplitButton1 = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu1 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.AdxRibbonSplitButton2 = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu2 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.AdxRibbonSplitButton3 = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu3 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.AdxRibbonSplitButton4 = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu4 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.BtnPVFacSingle = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnPVFacJS = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnPVFacCertain = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnConFacCC = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnConFacJS = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnConFacLI = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnActEquiv = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnLifeExpect = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnLumpSumSingleRate = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnLumpSumSelUlt = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnLumpSumDefImm = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnLumpSumSegmented = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnDisFacSingle = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnDisFacJoint = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnAccFacSingle = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnAccFacJoint = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnInterestRange = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnProjQxRange = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnQxTable = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnScaleTable = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnScale2dTable = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnComFxAnnuity = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnComFxInsurance = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnDorsaVanHelp = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnVisitWebsite = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.BtnAbout = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        '
        'AdxRibbonTab1
        '
        Me.AdxRibbonTab1.Caption = "DorsaVan"
        Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup1)
        Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup2)
        Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup3)
        Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup4)
        Me.AdxRibbonTab1.Id = "DorsaVanTab"
        Me.AdxRibbonTab1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonGroup1
        '
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonSplitButton1)
        Me.AdxRibbonGroup1.Id = "FactorGroup"
        Me.AdxRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonGroup2
        '
        Me.AdxRibbonGroup2.Controls.Add(Me.AdxRibbonSplitButton2)
        Me.AdxRibbonGroup2.Id = "AnnuitiesGroup"
        Me.AdxRibbonGroup2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonGroup3
        '
        Me.AdxRibbonGroup3.Controls.Add(Me.AdxRibbonSplitButton3)
        Me.AdxRibbonGroup3.Id = "MortalityGroup"
        Me.AdxRibbonGroup3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup3.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonGroup4
        '
        Me.AdxRibbonGroup4.Controls.Add(Me.AdxRibbonSplitButton4)
        Me.AdxRibbonGroup4.Id = "ExtrasGroup"
        Me.AdxRibbonGroup4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup4.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AdxRibbonSplitButton1
        '
        Me.AdxRibbonSplitButton1.Caption = "Factors"
        Me.AdxRibbonSplitButton1.Controls.Add(Me.AdxRibbonMenu1)
        Me.AdxRibbonSplitButton1.Id = "FactorSplitButton"
        Me.AdxRibbonSplitButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonSplitButton1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonSplitButton1.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'AdxRibbonMenu1
        '
        Me.AdxRibbonMenu1.Caption = "Factors"
        Me.AdxRibbonMenu1.Controls.Add(Me.BtnPVFacSingle)
        Me.AdxRibbonMenu1.Controls.Add(Me.BtnPVFacJS)
        Me.AdxRibbonMenu1.Controls.Add(Me.BtnPVFacCertain)
        Me.AdxRibbonMenu1.Controls.Add(Me.BtnConFacCC)
        Me.AdxRibbonMenu1.Controls.Add(Me.BtnConFacJS)
        Me.AdxRibbonMenu1.Controls.Add(Me.BtnConFacLI)
        Me.AdxRibbonMenu1.Controls.Add(Me.BtnActEquiv)
        Me.AdxRibbonMenu1.Controls.Add(Me.BtnLifeExpect)
        Me.AdxRibbonMenu1.Id = "FactorMenu"
        Me.AdxRibbonMenu1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonMenu1.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'AdxRibbonSplitButton2
        '
        Me.AdxRibbonSplitButton2.Caption = "Annuities"
        Me.AdxRibbonSplitButton2.Controls.Add(Me.AdxRibbonMenu2)
        Me.AdxRibbonSplitButton2.Id = "Annuities"
        Me.AdxRibbonSplitButton2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonSplitButton2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonSplitButton2.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'AdxRibbonMenu2
        '
        Me.AdxRibbonMenu2.Caption = "Annuities"
        Me.AdxRibbonMenu2.Controls.Add(Me.BtnLumpSumSingleRate)
        Me.AdxRibbonMenu2.Controls.Add(Me.BtnLumpSumSelUlt)
        Me.AdxRibbonMenu2.Controls.Add(Me.BtnLumpSumDefImm)
        Me.AdxRibbonMenu2.Controls.Add(Me.BtnLumpSumSegmented)
        Me.AdxRibbonMenu2.Controls.Add(Me.BtnDisFacSingle)
        Me.AdxRibbonMenu2.Controls.Add(Me.BtnDisFacJoint)
        Me.AdxRibbonMenu2.Controls.Add(Me.BtnAccFacSingle)
        Me.AdxRibbonMenu2.Controls.Add(Me.BtnAccFacJoint)
        Me.AdxRibbonMenu2.Id = "AnnuitiesMenu"
        Me.AdxRibbonMenu2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonMenu2.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'AdxRibbonSplitButton3
        '
        Me.AdxRibbonSplitButton3.Caption = "Mortality"
        Me.AdxRibbonSplitButton3.Controls.Add(Me.AdxRibbonMenu3)
        Me.AdxRibbonSplitButton3.Id = "Mortality"
        Me.AdxRibbonSplitButton3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonSplitButton3.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonSplitButton3.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'AdxRibbonMenu3
        '
        Me.AdxRibbonMenu3.Caption = "Mortality"
        Me.AdxRibbonMenu3.Controls.Add(Me.BtnInterestRange)
        Me.AdxRibbonMenu3.Controls.Add(Me.BtnProjQxRange)
        Me.AdxRibbonMenu3.Controls.Add(Me.BtnQxTable)
        Me.AdxRibbonMenu3.Controls.Add(Me.BtnScaleTable)
        Me.AdxRibbonMenu3.Controls.Add(Me.BtnScale2dTable)
        Me.AdxRibbonMenu3.Controls.Add(Me.BtnComFxAnnuity)
        Me.AdxRibbonMenu3.Controls.Add(Me.BtnComFxInsurance)
        Me.AdxRibbonMenu3.Id = "MortalityMenu"
        Me.AdxRibbonMenu3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu3.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonMenu3.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'AdxRibbonSplitButton4
        '
        Me.AdxRibbonSplitButton4.Caption = "Extras"
        Me.AdxRibbonSplitButton4.Controls.Add(Me.AdxRibbonMenu4)
        Me.AdxRibbonSplitButton4.Id = "ExtrasSplitButton"
        Me.AdxRibbonSplitButton4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonSplitButton4.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonSplitButton4.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'AdxRibbonMenu4
        '
        Me.AdxRibbonMenu4.Caption = "Extras"
        Me.AdxRibbonMenu4.Controls.Add(Me.BtnDorsaVanHelp)
        Me.AdxRibbonMenu4.Controls.Add(Me.BtnVisitWebsite)
        Me.AdxRibbonMenu4.Controls.Add(Me.BtnAbout)
        Me.AdxRibbonMenu4.Id = "ExtrasMenu"
        Me.AdxRibbonMenu4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu4.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.AdxRibbonMenu4.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        '
        'BtnPVFacSingle
        '
        Me.BtnPVFacSingle.Caption = "PV Factor"
        Me.BtnPVFacSingle.Id = "PVSingleTemplate"
        Me.BtnPVFacSingle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnPVFacSingle.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnPVFacJS
        '
        Me.BtnPVFacJS.Caption = "Joint-and-Survivor PV Factor"
        Me.BtnPVFacJS.Id = "PVJointSurvivorTemplate"
        Me.BtnPVFacJS.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnPVFacJS.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnPVFacCertain
        '
        Me.BtnPVFacCertain.Caption = "Certain PV Factor"
        Me.BtnPVFacCertain.Id = "PVCertainTemplateClick"
        Me.BtnPVFacCertain.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnPVFacCertain.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnConFacCC
        '
        Me.BtnConFacCC.Caption = "Certain Continuous Factor"
        Me.BtnConFacCC.Id = "ConCertainTemplateClick"
        Me.BtnConFacCC.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnConFacCC.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnConFacJS
        '
        Me.BtnConFacJS.Caption = "Joint-and-Survivor Continuous Factor"
        Me.BtnConFacJS.Id = "ConJointSurvivorTemplateClick"
        Me.BtnConFacJS.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnConFacJS.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnConFacLI
        '
        Me.BtnConFacLI.Caption = "Limited Insurance Factor"
        Me.BtnConFacLI.Id = "ConLimitedInsTemplateClick"
        Me.BtnConFacLI.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnConFacLI.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnActEquiv
        '
        Me.BtnActEquiv.Caption = "Actuarial Equivalent"
        Me.BtnActEquiv.Id = "ActuarialEquivTemplateClick"
        Me.BtnActEquiv.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnActEquiv.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnLifeExpect
        '
        Me.BtnLifeExpect.Caption = "Life Expectancy"
        Me.BtnLifeExpect.Id = "LifeExpecTemplateClick"
        Me.BtnLifeExpect.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnLifeExpect.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnLumpSumSingleRate
        '
        Me.BtnLumpSumSingleRate.Caption = "Lump Sum Accumulation Factor, Single Discount Rate"
        Me.BtnLumpSumSingleRate.Id = "LumpSumSingleSumTemplateClick"
        Me.BtnLumpSumSingleRate.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnLumpSumSingleRate.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnLumpSumSelUlt
        '
        Me.BtnLumpSumSelUlt.Caption = "Lump Sum Accumulation Factor, Select and Ultimate Rates"
        Me.BtnLumpSumSelUlt.Id = "LumpSumSelUltTemplateClick"
        Me.BtnLumpSumSelUlt.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnLumpSumSelUlt.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnLumpSumDefImm
        '
        Me.BtnLumpSumDefImm.Caption = "Lump Sum Factor for Deferred annuities with Immediate Certainty Period"
        Me.BtnLumpSumDefImm.Id = "LumpSumDefImmTemplateClick"
        Me.BtnLumpSumDefImm.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnLumpSumDefImm.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnLumpSumSegmented
        '
        Me.BtnLumpSumSegmented.Caption = "Lump Sum Segmented Factor"
        Me.BtnLumpSumSegmented.Id = "LumpSumSegmentedTemplateClick"
        Me.BtnLumpSumSegmented.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnLumpSumSegmented.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnDisFacSingle
        '
        Me.BtnDisFacSingle.Caption = "Discounted Factor"
        Me.BtnDisFacSingle.Id = "DiscountedSingleTemplateClick"
        Me.BtnDisFacSingle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnDisFacSingle.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnDisFacJoint
        '
        Me.BtnDisFacJoint.Caption = "Joint-and-Survivor Discounted Factor"
        Me.BtnDisFacJoint.Id = "DiscountedJointSurvivorTemplateClick"
        Me.BtnDisFacJoint.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnDisFacJoint.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnAccFacSingle
        '
        Me.BtnAccFacSingle.Caption = "Accumulated Factor"
        Me.BtnAccFacSingle.Id = "AccumulatedSingleTemplateClick"
        Me.BtnAccFacSingle.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnAccFacSingle.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnAccFacJoint
        '
        Me.BtnAccFacJoint.Caption = "Joint-and-Survivor Accumulated Factor"
        Me.BtnAccFacJoint.Id = "AccumulatedJointSurvivorTemplateClick"
        Me.BtnAccFacJoint.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnAccFacJoint.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnInterestRange
        '
        Me.BtnInterestRange.Caption = "I, Annual Effective Rate of Interest"
        Me.BtnInterestRange.Id = "InterestRangecell"
        Me.BtnInterestRange.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnInterestRange.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnProjQxRange
        '
        Me.BtnProjQxRange.Caption = "Qx, Projected Mortality Rates"
        Me.BtnProjQxRange.Id = "ProjQxRangecell"
        Me.BtnProjQxRange.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnProjQxRange.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnQxTable
        '
        Me.BtnQxTable.Caption = "Qx Mortality Rate Table:"
        Me.BtnQxTable.Id = "QxCellTemplateClick"
        Me.BtnQxTable.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnQxTable.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnScaleTable
        '
        Me.BtnScaleTable.Caption = "Mortality Improvement Scale"
        Me.BtnScaleTable.Id = "ScaleAACellClick"
        Me.BtnScaleTable.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnScaleTable.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnScale2dTable
        '
        Me.BtnScale2dTable.Caption = "Projection Scale Table"
        Me.BtnScale2dTable.Id = "Scale2dTable"
        Me.BtnScale2dTable.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnScale2dTable.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnComFxAnnuity
        '
        Me.BtnComFxAnnuity.Caption = "Fx Commutation Function - Annuity"
        Me.BtnComFxAnnuity.Id = "CommutationğxSingleTemplateClick"
        Me.BtnComFxAnnuity.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnComFxAnnuity.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnComFxInsurance
        '
        Me.BtnComFxInsurance.Caption = "Fx Commutation Function - Insurance"
        Me.BtnComFxInsurance.Id = "CommutationğxInsTemplateClick"
        Me.BtnComFxInsurance.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnComFxInsurance.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnDorsaVanHelp
        '
        Me.BtnDorsaVanHelp.Caption = "DorsaVan Help"
        Me.BtnDorsaVanHelp.Id = "XlaHelp"
        Me.BtnDorsaVanHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnDorsaVanHelp.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnVisitWebsite
        '
        Me.BtnVisitWebsite.Caption = "Visit Our Website"
        Me.BtnVisitWebsite.Id = "WebsiteLink"
        Me.BtnVisitWebsite.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnVisitWebsite.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'BtnAbout
        '
        Me.BtnAbout.Caption = "About"
        Me.BtnAbout.Id = "XlaAbout"
        Me.BtnAbout.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.BtnAbout.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        '
        'AddinModule
        '
        Me.AddinName = "DorsaVan"
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel

    End Sub
    Private WithEvents AdxRibbonTab1 As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents AdxRibbonGroup1 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonSplitButton1 As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents AdxRibbonMenu1 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents BtnPVFacSingle As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnPVFacJS As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnPVFacCertain As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnConFacCC As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnConFacJS As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnConFacLI As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnActEquiv As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnLifeExpect As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroup2 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonSplitButton2 As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents AdxRibbonMenu2 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents BtnLumpSumSingleRate As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnLumpSumSelUlt As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnLumpSumDefImm As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnLumpSumSegmented As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnDisFacSingle As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnDisFacJoint As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnAccFacSingle As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnAccFacJoint As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroup3 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonSplitButton3 As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents AdxRibbonMenu3 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents BtnInterestRange As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnProjQxRange As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnQxTable As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnScaleTable As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnScale2dTable As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnComFxAnnuity As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnComFxInsurance As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroup4 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonSplitButton4 As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents AdxRibbonMenu4 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents BtnDorsaVanHelp As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnVisitWebsite As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents BtnAbout As AddinExpress.MSO.ADXRibbonButton

End Class
End Namespace
