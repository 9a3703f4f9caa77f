Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents gvReportControls As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem13 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents pnlAddRemoveReportControl As System.Windows.Forms.Panel
    Friend WithEvents btnRemoveReportControl As System.Windows.Forms.Button
    Friend WithEvents btnAddReportControl As System.Windows.Forms.Button
    Friend WithEvents lcAddRemoveReportControl As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents mnuSaveAs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmValidation As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmUpload As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmExport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmSaveCIDTemplate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmRemoveCID As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmWorkspaceCID As DevExpress.XtraBars.PopupMenu
    Friend WithEvents cmWorkspaceSCD As DevExpress.XtraBars.PopupMenu
    Friend WithEvents cmTemplateCID As DevExpress.XtraBars.PopupMenu
    Friend WithEvents cmWorkspaceOther As DevExpress.XtraBars.PopupMenu
    Friend WithEvents cmTemplateOther As DevExpress.XtraBars.PopupMenu
    Friend WithEvents cmRemoveSCD As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmAddTemplateCIDToWorkspace As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmRemoveTemplateCID As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmAddSCLOther As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmWorkspaceRefresh As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmTemplateRefresh As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmLog As DevExpress.XtraBars.PopupMenu
    Friend WithEvents cmDevLog As DevExpress.XtraBars.PopupMenu
    Friend WithEvents tsClearLog As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents tsDevLogClear As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents tabDataset As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents lcDataset As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lcFCDA As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lcAddRemoveDataset As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents barCheckUpdates As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents uiInternalUpdateAvailable As DevExpress.XtraBars.BarLargeButtonItem
    Friend WithEvents barCheckUpdateSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents EmptySpaceItem2 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents lciDeviceInfoApplicationVersion As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents uiIEDApplicationVersion As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents uiConfigRev As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlGroup3 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents lciDeviceInfoConfigRev As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents tabDeadbands As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents pnlEditDeadbands As System.Windows.Forms.Panel
    Friend WithEvents btnEditDeadbands As System.Windows.Forms.Button
    Friend WithEvents dgvDeadbandDetails As DevExpress.XtraGrid.GridControl
End Class
