Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents uiBarManager As DevExpress.XtraBars.BarManager
    Friend WithEvents uiMainMenu As DevExpress.XtraBars.Bar
    Friend WithEvents uiFileMenu As DevExpress.XtraBars.BarSubItem
    Friend WithEvents barStatus As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barOpenSCL As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents barFileStatus As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents mnuNewWorkspace As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuOpenWorkspace As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuSaveWorkspace As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents uiLedImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents DockPanel1_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents DockPanel2_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents Form61850ConvertedLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents spltCntnrFileViewer As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents tabIEDInfo As DevExpress.XtraLayout.TabbedControlGroup
    Friend WithEvents tabEvents As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pgDev As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pgLog As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents spltCntnrWorkSpace As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents tabWorkSpace As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pgWorkSpace As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents grpTemplates As DevExpress.XtraEditors.GroupControl
    Friend WithEvents uiTemplatesTreeList As DevExpress.XtraTreeList.TreeList
    Friend WithEvents DefaultLookAndFeel1 As DevExpress.LookAndFeel.DefaultLookAndFeel
    Friend WithEvents BarAndDockingController1 As DevExpress.XtraBars.BarAndDockingController
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents uiViewMenu As DevExpress.XtraBars.BarSubItem
    Friend WithEvents uiViewWorkSpace As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents uiViewStatus As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents tabFileViewer As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents spltCntnrFileVieweritem As DevExpress.XtraLayout.LayoutControlItem
    Public WithEvents uiDockManager As DevExpress.XtraBars.Docking.DockManager
    Public WithEvents uiStatusPanel As DevExpress.XtraBars.Docking.DockPanel
    Public WithEvents uiWorkSpacePanel As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents FileName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents ImageIndex As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents tabDeviceInfo As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem

    Friend WithEvents lcgDeviceInfo As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents LayoutControlGroup7 As DevExpress.XtraLayout.LayoutControlGroup
End Class
