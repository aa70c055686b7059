Imports System.ComponentModel
Imports AddinExpress.MSO

Partial Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule


    Private WithEvents adxBackstageViewSave As ADXBackstageView
    Friend WithEvents adxBackStageTabSave As ADXBackstageTab

    ' Required by the Add-in Express Add-in Module.
    ' Do not modify it in the code editor. Use the Visual Designer. 
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
        Me.adxOBVATOMenu = New AddinExpress.MSO.ADXMainMenu(Me.components)
        Me.adxPopupOBVATO = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.adxPopupAutoBackup = New AddinExpress.MSO.ADXCommandBarPopup(Me.components)
        Me.mbtnOpenFolder = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.mbtnRunAddIn = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.adxExcelEvents = New AddinExpress.MSO.ADXExcelAppEvents(Me.components)
        Me.bgwInitLICChecker = New System.ComponentModel.BackgroundWorker
        Me.adxOBVATORibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.adxOBVATORibbonGroup = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.rbtnOpenFolder = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnOnOff = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.sbtnOptions = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.rmnuOptions = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.rbtnInfo = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnHelp = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rSep1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.rbtnOptions = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.adxBackstageViewSave = New AddinExpress.MSO.ADXBackstageView(Me.components)
        Me.adxBackStageTabSave = New AddinExpress.MSO.ADXBackstageTab(Me.components)
        resources.ApplyResources(Me.adxOBVATOMenu, "adxOBVATOMenu")
        Me.adxOBVATOMenu.CommandBarTag = "91968e80-cddb-4315-bc5a-90a50c5dafda"
        Me.adxOBVATOMenu.Controls.Add(Me.adxPopupOBVATO)
        Me.adxOBVATOMenu.SupportedApp = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.adxOBVATOMenu.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel
        Me.adxOBVATOMenu.Temporary = True
        Me.adxOBVATOMenu.UpdateCounter = 51
        Me.adxPopupOBVATO.BeforeID = 30010
        resources.ApplyResources(Me.adxPopupOBVATO, "adxPopupOBVATO")
        Me.adxPopupOBVATO.Controls.Add(Me.adxPopupAutoBackup)
        Me.adxPopupOBVATO.ControlTag = "aaaaaaaa-bbbb-cccc-dddd-eeeeeeeeeeee"
        Me.adxPopupOBVATO.Temporary = True
        Me.adxPopupOBVATO.UpdateCounter = 35
        resources.ApplyResources(Me.adxPopupAutoBackup, "adxPopupAutoBackup")
        Me.adxPopupAutoBackup.Controls.Add(Me.mbtnOpenFolder)
        Me.adxPopupAutoBackup.Controls.Add(Me.mbtnRunAddIn)
        Me.adxPopupAutoBackup.ControlTag = "06dd346b-5dca-4572-bd26-728d015fb0d6"
        Me.adxPopupAutoBackup.Temporary = True
        Me.adxPopupAutoBackup.UpdateCounter = 30
        resources.ApplyResources(Me.mbtnOpenFolder, "mbtnOpenFolder")
        Me.mbtnOpenFolder.ControlTag = "431bc281-747e-4ca8-95de-f3ad9a206425"
        Me.mbtnOpenFolder.FaceID = 2937
        Me.mbtnOpenFolder.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.mbtnOpenFolder.Style = AddinExpress.MSO.ADXMsoButtonStyle.msoButtonIconAndCaption
        Me.mbtnOpenFolder.Temporary = True
        Me.mbtnOpenFolder.UpdateCounter = 58
        resources.ApplyResources(Me.mbtnRunAddIn, "mbtnRunAddIn")
        Me.mbtnRunAddIn.ControlTag = "f670622d-bc6b-49fa-9bdf-2a5acee2b11a"
        Me.mbtnRunAddIn.FaceID = 222
        Me.mbtnRunAddIn.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.mbtnRunAddIn.Style = AddinExpress.MSO.ADXMsoButtonStyle.msoButtonIconAndCaption
        Me.mbtnRunAddIn.Temporary = True
        Me.mbtnRunAddIn.UpdateCounter = 75
        resources.ApplyResources(Me.adxOBVATORibbonTab, "adxOBVATORibbonTab")
        Me.adxOBVATORibbonTab.Controls.Add(Me.adxOBVATORibbonGroup)
        Me.adxOBVATORibbonTab.Id = "SmartTools"
        Me.adxOBVATORibbonTab.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.adxOBVATORibbonTab.[Shared] = True
        resources.ApplyResources(Me.adxOBVATORibbonGroup, "adxOBVATORibbonGroup")
        Me.adxOBVATORibbonGroup.Controls.Add(Me.rbtnOpenFolder)
        Me.adxOBVATORibbonGroup.Controls.Add(Me.rbtnOnOff)
        Me.adxOBVATORibbonGroup.Controls.Add(Me.sbtnOptions)
        Me.adxOBVATORibbonGroup.Id = "adxRibbonGroupAutoBackup"
        Me.adxOBVATORibbonGroup.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.adxOBVATORibbonGroup.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.adxOBVATORibbonGroup.[Shared] = True
        resources.ApplyResources(Me.rbtnOpenFolder, "rbtnOpenFolder")
        Me.rbtnOpenFolder.Glyph = My.Resources.Resources.OpenBackupFolder
        Me.rbtnOpenFolder.Id = "rbtnOpenFolder"
        Me.rbtnOpenFolder.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnOpenFolder.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnOpenFolder.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        resources.ApplyResources(Me.rbtnOnOff, "rbtnOnOff")
        Me.rbtnOnOff.Glyph = My.Resources.Resources.Toggle_ON
        Me.rbtnOnOff.Id = "rbtnOnOff"
        Me.rbtnOnOff.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnOnOff.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rbtnOnOff.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        resources.ApplyResources(Me.sbtnOptions, "sbtnOptions")
        Me.sbtnOptions.Controls.Add(Me.rmnuOptions)
        Me.sbtnOptions.Glyph = My.Resources.Resources.Options
        Me.sbtnOptions.Id = "sbtnOptions"
        Me.sbtnOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.sbtnOptions.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.sbtnOptions.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        resources.ApplyResources(Me.rmnuOptions, "rmnuOptions")
        Me.rmnuOptions.Controls.Add(Me.rbtnInfo)
        Me.rmnuOptions.Controls.Add(Me.rbtnHelp)
        Me.rmnuOptions.Controls.Add(Me.rSep1)
        Me.rmnuOptions.Controls.Add(Me.rbtnOptions)
        Me.rmnuOptions.Id = "rmnuOptions"
        Me.rmnuOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rmnuOptions.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rmnuOptions.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        resources.ApplyResources(Me.rbtnInfo, "rbtnInfo")
        Me.rbtnInfo.Glyph = My.Resources.Resources.Info
        Me.rbtnInfo.Id = "rbtnInfo"
        Me.rbtnInfo.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnInfo.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        resources.ApplyResources(Me.rbtnHelp, "rbtnHelp")
        Me.rbtnHelp.Glyph = My.Resources.Resources.Help
        Me.rbtnHelp.Id = "rbtnHelp"
        Me.rbtnHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnHelp.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.rSep1.Id = "rSep1"
        Me.rSep1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        resources.ApplyResources(Me.rbtnOptions, "rbtnOptions")
        Me.rbtnOptions.Glyph = My.Resources.Resources.Options
        Me.rbtnOptions.Id = "rbtnOptions"
        Me.rbtnOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnOptions.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.adxBackstageViewSave.Controls.Add(Me.adxBackStageTabSave)
        Me.adxBackstageViewSave.Id = "bvWord"
        Me.adxBackstageViewSave.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        Me.adxBackStageTabSave.Id = "adxBackStageTabSave"
        Me.adxBackStageTabSave.IdMso = "TabSave"
        Me.adxBackStageTabSave.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        resources.ApplyResources(Me, "$this")
        Me.[Namespace] = "SmartToolsAddIns"
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel

    End Sub

    Friend WithEvents mbtnRunAddIn As ADXCommandBarButton
    Friend WithEvents mbtnOpenFolder As ADXCommandBarButton
    Friend WithEvents adxPopupAutoBackup As ADXCommandBarPopup
    Friend WithEvents adxPopupOBVATO As AddinExpress.MSO.ADXCommandBarPopup
    Friend WithEvents adxOBVATOMenu As AddinExpress.MSO.ADXMainMenu
    Friend WithEvents adxExcelEvents As ADXExcelAppEvents
    Friend WithEvents bgwInitLICChecker As BackgroundWorker
    Friend WithEvents adxOBVATORibbonTab As ADXRibbonTab
    Friend WithEvents adxOBVATORibbonGroup As ADXRibbonGroup
    Friend WithEvents rbtnOpenFolder As ADXRibbonButton
    Friend WithEvents rbtnOnOff As ADXRibbonButton
    Friend WithEvents sbtnOptions As ADXRibbonSplitButton
    Friend WithEvents rmnuOptions As ADXRibbonMenu
    Friend WithEvents rbtnInfo As ADXRibbonButton
    Friend WithEvents rbtnHelp As ADXRibbonButton
    Friend WithEvents rSep1 As ADXRibbonMenuSeparator
    Friend WithEvents rbtnOptions As ADXRibbonButton

End Class
