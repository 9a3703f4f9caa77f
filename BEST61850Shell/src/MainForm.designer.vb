Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.uiBarManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.uiMainMenu = New DevExpress.XtraBars.Bar()
        Me.uiFileMenu = New DevExpress.XtraBars.BarSubItem()
        Me.mnuNewWorkspace = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuOpenWorkspace = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuSaveWorkspace = New DevExpress.XtraBars.BarButtonItem()
        Me.mnuSaveAs = New DevExpress.XtraBars.BarButtonItem()
        Me.barOpenSCL = New DevExpress.XtraBars.BarButtonItem()
        Me.barExit = New DevExpress.XtraBars.BarButtonItem()
        Me.uiViewMenu = New DevExpress.XtraBars.BarSubItem()
        Me.uiViewWorkSpace = New DevExpress.XtraBars.BarCheckItem()
        Me.uiViewStatus = New DevExpress.XtraBars.BarCheckItem()
        Me.uiDefaultLayout = New DevExpress.XtraBars.BarButtonItem()
        Me.uiCommMenu = New DevExpress.XtraBars.BarSubItem()
        Me.uiDownloadCID = New DevExpress.XtraBars.BarButtonItem()
        Me.uiToolsMenu = New DevExpress.XtraBars.BarSubItem()
        Me.uiCompareFiles = New DevExpress.XtraBars.BarButtonItem()
        Me.uiToolsEventLogSubItem = New DevExpress.XtraBars.BarSubItem()
        Me.uiToolsViewEventLog = New DevExpress.XtraBars.BarCheckItem()
        Me.uiHelp = New DevExpress.XtraBars.BarSubItem()
        Me.barCheckUpdates = New DevExpress.XtraBars.BarButtonItem()
        Me.barCheckUpdateSettings = New DevExpress.XtraBars.BarButtonItem()
        Me.barAbout = New DevExpress.XtraBars.BarButtonItem()
        Me.uiInternalUpdateAvailable = New DevExpress.XtraBars.BarLargeButtonItem()
        Me.barStatus = New DevExpress.XtraBars.Bar()
        Me.barFileStatus = New DevExpress.XtraBars.BarStaticItem()
        Me.BarAndDockingController1 = New DevExpress.XtraBars.BarAndDockingController(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.uiDockManager = New DevExpress.XtraBars.Docking.DockManager(Me.components)
        Me.uiWorkSpacePanel = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel2_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.spltCntnrWorkSpace = New DevExpress.XtraEditors.SplitContainerControl()
        Me.tabWorkSpace = New DevExpress.XtraTab.XtraTabControl()
        Me.pgWorkSpace = New DevExpress.XtraTab.XtraTabPage()
        Me.uiWorkSpaceTreeList = New DevExpress.XtraTreeList.TreeList()
        Me.FileName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.ImageIndex = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.IsBaslerIED = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.uiLedImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.grpTemplates = New DevExpress.XtraEditors.GroupControl()
        Me.uiTemplatesTreeList = New DevExpress.XtraTreeList.TreeList()
        Me.TemplateFileName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TemplateImageIndex = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TemplateIsBaslerIED = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TemplateEditable = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TemplateMultipleTemplates = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.uiStatusPanel = New DevExpress.XtraBars.Docking.DockPanel()
        Me.DockPanel1_Container = New DevExpress.XtraBars.Docking.ControlContainer()
        Me.tabEvents = New DevExpress.XtraTab.XtraTabControl()
        Me.pgLog = New DevExpress.XtraTab.XtraTabPage()
        Me.txtLog = New System.Windows.Forms.RichTextBox()
        Me.pgDev = New DevExpress.XtraTab.XtraTabPage()
        Me.txtDev = New System.Windows.Forms.RichTextBox()
        Me.cmValidation = New DevExpress.XtraBars.BarButtonItem()
        Me.cmUpload = New DevExpress.XtraBars.BarButtonItem()
        Me.cmExport = New DevExpress.XtraBars.BarButtonItem()
        Me.cmSaveCIDTemplate = New DevExpress.XtraBars.BarButtonItem()
        Me.cmRemoveCID = New DevExpress.XtraBars.BarButtonItem()
        Me.cmRemoveSCD = New DevExpress.XtraBars.BarButtonItem()
        Me.cmAddTemplateCIDToWorkspace = New DevExpress.XtraBars.BarButtonItem()
        Me.cmRemoveTemplateCID = New DevExpress.XtraBars.BarButtonItem()
        Me.cmAddSCLOther = New DevExpress.XtraBars.BarButtonItem()
        Me.cmWorkspaceRefresh = New DevExpress.XtraBars.BarButtonItem()
        Me.cmTemplateRefresh = New DevExpress.XtraBars.BarButtonItem()
        Me.tsClearLog = New DevExpress.XtraBars.BarButtonItem()
        Me.tsDevLogClear = New DevExpress.XtraBars.BarButtonItem()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.cmLog = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.cmDevLog = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.spltCntnrFileViewer = New DevExpress.XtraEditors.SplitContainerControl()
        Me.PanelControl2 = New DevExpress.XtraEditors.PanelControl()
        Me.tlstXmlFileView = New DevExpress.XtraTreeList.TreeList()
        Me.colName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colAttributes = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.SplitterControlLeftSide = New DevExpress.XtraEditors.SplitterControl()
        Me.pcFileViewerNodes = New DevExpress.XtraEditors.PanelControl()
        Me.lblFileViewerNodes = New System.Windows.Forms.Label()
        Me.PanelControl4 = New DevExpress.XtraEditors.PanelControl()
        Me.dgvAttributes = New DevExpress.XtraGrid.GridControl()
        Me.gvAttributes = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SplitterControlRightSide = New DevExpress.XtraEditors.SplitterControl()
        Me.pcFileViewerAttributes = New DevExpress.XtraEditors.PanelControl()
        Me.lblFileViewerAttributes = New System.Windows.Forms.Label()
        Me.Form61850ConvertedLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.pnlEditDeadbands = New System.Windows.Forms.Panel()
        Me.btnEditDeadbands = New System.Windows.Forms.Button()
        Me.dgvDeadbandDetails = New DevExpress.XtraGrid.GridControl()
        Me.gvDeadbandDetails = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.dgvLNwithDeadbands = New DevExpress.XtraGrid.GridControl()
        Me.gvLNwithDeadbands = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.pnlAddRemoveReportControl = New System.Windows.Forms.Panel()
        Me.btnRemoveReportControl = New System.Windows.Forms.Button()
        Me.btnAddReportControl = New System.Windows.Forms.Button()
        Me.dgvReportControls = New DevExpress.XtraGrid.GridControl()
        Me.gvReportControls = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.pnlAddRemoveSubcribedGoose = New System.Windows.Forms.Panel()
        Me.btnRemoveGooseSubscribe = New System.Windows.Forms.Button()
        Me.btnAddGooseSubscribe = New System.Windows.Forms.Button()
        Me.dgvDataset = New DevExpress.XtraGrid.GridControl()
        Me.gvDataset = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.pnlModifyPublishedGoose = New System.Windows.Forms.Panel()
        Me.btnRemovePublishedGoose = New System.Windows.Forms.Button()
        Me.btnAddPublishedGoose = New System.Windows.Forms.Button()
        Me.dgvDatasetDetails = New DevExpress.XtraGrid.GridControl()
        Me.gvDatasetDetails = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.dgvFCDA = New DevExpress.XtraGrid.GridControl()
        Me.gvFCDA = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.lcgDeviceInfo = New DevExpress.XtraLayout.LayoutControl()
        Me.uiConfigRev = New DevExpress.XtraEditors.TextEdit()
        Me.uiSubnet = New DevExpress.XtraEditors.TextEdit()
        Me.uiGateway = New DevExpress.XtraEditors.TextEdit()
        Me.uiIPAddress = New DevExpress.XtraEditors.TextEdit()
        Me.uiIEDType = New DevExpress.XtraEditors.TextEdit()
        Me.uiIEDDesc = New DevExpress.XtraEditors.TextEdit()
        Me.uiIEDModelNumber = New DevExpress.XtraEditors.TextEdit()
        Me.uiIEDManufacturer = New DevExpress.XtraEditors.TextEdit()
        Me.uiIEDName = New DevExpress.XtraEditors.TextEdit()
        Me.uiIEDApplicationVersion = New DevExpress.XtraEditors.ButtonEdit()
        Me.LayoutControlGroup7 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lciDeviceInfoName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciDeviceInfoManufacturer = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciDeviceInfoDescription = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciDeviceInfoModelNumber = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciDeviceInfoType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.uiNetworkGB = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lciDeviceInfoDefaultGateway = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciDeviceInfoSubnetMask = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciDeviceInfoIPAddress = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem2 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.lciDeviceInfoApplicationVersion = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup3 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lciDeviceInfoConfigRev = New DevExpress.XtraLayout.LayoutControlItem()
        Me.dgvSubscribedGooseSource = New DevExpress.XtraGrid.GridControl()
        Me.gvSubscribedGooseSourceView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.pnlAddRemoveDataset = New System.Windows.Forms.Panel()
        Me.btnRemoveDataset = New System.Windows.Forms.Button()
        Me.btnAddDataset = New System.Windows.Forms.Button()
        Me.dgvSubscribedGooseDestination = New DevExpress.XtraGrid.GridControl()
        Me.gvSubscribedGooseDestinationView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.dgvPublishedGoose = New DevExpress.XtraGrid.GridControl()
        Me.gvPublishedGoose = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.tabIEDInfo = New DevExpress.XtraLayout.TabbedControlGroup()
        Me.tabDeviceInfo = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lcDeviceInfo = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lcDeviceInfoIEDProperties = New DevExpress.XtraLayout.LayoutControlItem()
        Me.tabDataset = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lcDataset = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lcFCDA = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lcAddRemoveDataset = New DevExpress.XtraLayout.LayoutControlItem()
        Me.tabPublishedIEDGoose = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lcDatasetDetails = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lcPublishedGoose = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lcAddRemovePublishedGoose = New DevExpress.XtraLayout.LayoutControlItem()
        Me.tabSubscribedIEDGoose = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.lcSubscribedSource = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lcSubscribedMappedTo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SplitterItem2 = New DevExpress.XtraLayout.SplitterItem()
        Me.lcAddRemoveSubscribedGoose = New DevExpress.XtraLayout.LayoutControlItem()
        Me.tabReportControl = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem13 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lcAddRemoveReportControl = New DevExpress.XtraLayout.LayoutControlItem()
        Me.tabDeadbands = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lcDeadbandDetails = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.tabFileViewer = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.spltCntnrFileVieweritem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlGroup8 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.AdvBandedGridView1 = New DevExpress.XtraGrid.Views.BandedGrid.AdvBandedGridView()
        Me.LayoutControlGroup4 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SplitterItem3 = New DevExpress.XtraLayout.SplitterItem()
        Me.LayoutControlItem11 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.cmWorkspaceCID = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.cmWorkspaceSCD = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.cmTemplateCID = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.cmWorkspaceOther = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.cmTemplateOther = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.uiToolsAcceptedDevices = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.uiBarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiDockManager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uiWorkSpacePanel.SuspendLayout()
        Me.DockPanel2_Container.SuspendLayout()
        CType(Me.spltCntnrWorkSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltCntnrWorkSpace.SuspendLayout()
        CType(Me.tabWorkSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabWorkSpace.SuspendLayout()
        Me.pgWorkSpace.SuspendLayout()
        CType(Me.uiWorkSpaceTreeList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiLedImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpTemplates, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTemplates.SuspendLayout()
        CType(Me.uiTemplatesTreeList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uiStatusPanel.SuspendLayout()
        Me.DockPanel1_Container.SuspendLayout()
        CType(Me.tabEvents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabEvents.SuspendLayout()
        Me.pgLog.SuspendLayout()
        Me.pgDev.SuspendLayout()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmLog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmDevLog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spltCntnrFileViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltCntnrFileViewer.SuspendLayout()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl2.SuspendLayout()
        CType(Me.tlstXmlFileView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pcFileViewerNodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pcFileViewerNodes.SuspendLayout()
        CType(Me.PanelControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl4.SuspendLayout()
        CType(Me.dgvAttributes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvAttributes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pcFileViewerAttributes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pcFileViewerAttributes.SuspendLayout()
        CType(Me.Form61850ConvertedLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Form61850ConvertedLayout.SuspendLayout()
        Me.pnlEditDeadbands.SuspendLayout()
        CType(Me.dgvDeadbandDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvDeadbandDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvLNwithDeadbands, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvLNwithDeadbands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAddRemoveReportControl.SuspendLayout()
        CType(Me.dgvReportControls, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvReportControls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAddRemoveSubcribedGoose.SuspendLayout()
        CType(Me.dgvDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlModifyPublishedGoose.SuspendLayout()
        CType(Me.dgvDatasetDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvDatasetDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvFCDA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvFCDA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcgDeviceInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.lcgDeviceInfo.SuspendLayout()
        CType(Me.uiConfigRev.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiSubnet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiGateway.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiIPAddress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiIEDType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiIEDDesc.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiIEDModelNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiIEDManufacturer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiIEDName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiIEDApplicationVersion.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoManufacturer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoModelNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uiNetworkGB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoDefaultGateway, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoSubnetMask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoIPAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoApplicationVersion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciDeviceInfoConfigRev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvSubscribedGooseSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvSubscribedGooseSourceView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlAddRemoveDataset.SuspendLayout()
        CType(Me.dgvSubscribedGooseDestination, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvSubscribedGooseDestinationView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvPublishedGoose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvPublishedGoose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabIEDInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabDeviceInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcDeviceInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcDeviceInfoIEDProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcFCDA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcAddRemoveDataset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabPublishedIEDGoose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcDatasetDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcPublishedGoose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcAddRemovePublishedGoose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabSubscribedIEDGoose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcSubscribedSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcSubscribedMappedTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitterItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcAddRemoveSubscribedGoose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabReportControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcAddRemoveReportControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabDeadbands, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lcDeadbandDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabFileViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spltCntnrFileVieweritem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AdvBandedGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitterItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmWorkspaceCID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmWorkspaceSCD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmTemplateCID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmWorkspaceOther, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmTemplateOther, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'uiBarManager
        '
        Me.uiBarManager.AllowCustomization = False
        Me.uiBarManager.AllowQuickCustomization = False
        Me.uiBarManager.AllowShowToolbarsPopup = False
        Me.uiBarManager.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.uiMainMenu, Me.barStatus})
        Me.uiBarManager.Categories.AddRange(New DevExpress.XtraBars.BarManagerCategory() {New DevExpress.XtraBars.BarManagerCategory("OPEN", New System.Guid("7f98df7c-d7b7-4ec8-9895-cdcae41befa6"))})
        Me.uiBarManager.Controller = Me.BarAndDockingController1
        Me.uiBarManager.DockControls.Add(Me.barDockControlTop)
        Me.uiBarManager.DockControls.Add(Me.barDockControlBottom)
        Me.uiBarManager.DockControls.Add(Me.barDockControlLeft)
        Me.uiBarManager.DockControls.Add(Me.barDockControlRight)
        Me.uiBarManager.DockManager = Me.uiDockManager
        Me.uiBarManager.Form = Me
        Me.uiBarManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.uiFileMenu, Me.barOpenSCL, Me.barFileStatus, Me.mnuNewWorkspace, Me.mnuOpenWorkspace, Me.mnuSaveWorkspace, Me.uiViewMenu, Me.uiViewWorkSpace, Me.uiViewStatus, Me.barExit, Me.uiDefaultLayout, Me.uiCommMenu, Me.uiHelp, Me.barAbout, Me.uiDownloadCID, Me.mnuSaveAs, Me.cmValidation, Me.cmUpload, Me.cmExport, Me.cmSaveCIDTemplate, Me.cmRemoveCID, Me.cmRemoveSCD, Me.cmAddTemplateCIDToWorkspace, Me.cmRemoveTemplateCID, Me.cmAddSCLOther, Me.cmWorkspaceRefresh, Me.cmTemplateRefresh, Me.tsClearLog, Me.tsDevLogClear, Me.barCheckUpdates, Me.uiInternalUpdateAvailable, Me.barCheckUpdateSettings, Me.uiToolsMenu, Me.uiCompareFiles, Me.uiToolsEventLogSubItem, Me.uiToolsViewEventLog, Me.uiToolsAcceptedDevices})
        Me.uiBarManager.MainMenu = Me.uiMainMenu
        Me.uiBarManager.MaxItemId = 83
        Me.uiBarManager.RegistryPath = "Software\\Basler Electric\\BEST61850"
        Me.uiBarManager.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEdit1})
        Me.uiBarManager.ShowFullMenus = True
        Me.uiBarManager.StatusBar = Me.barStatus
        '
        'uiMainMenu
        '
        Me.uiMainMenu.BarName = "Main menu"
        Me.uiMainMenu.DockCol = 0
        Me.uiMainMenu.DockRow = 0
        Me.uiMainMenu.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.uiMainMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.uiFileMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.uiViewMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.uiCommMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.uiToolsMenu), New DevExpress.XtraBars.LinkPersistInfo(Me.uiHelp), New DevExpress.XtraBars.LinkPersistInfo(Me.uiInternalUpdateAvailable)})
        Me.uiMainMenu.OptionsBar.AllowQuickCustomization = False
        Me.uiMainMenu.OptionsBar.DisableClose = True
        Me.uiMainMenu.OptionsBar.DisableCustomization = True
        Me.uiMainMenu.OptionsBar.DrawDragBorder = False
        Me.uiMainMenu.OptionsBar.UseWholeRow = True
        Me.uiMainMenu.Text = "Main menu"
        '
        'uiFileMenu
        '
        Me.uiFileMenu.Caption = "&File"
        Me.uiFileMenu.Id = 0
        Me.uiFileMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.None, Me.mnuNewWorkspace, "", False, False, True, 0), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.None, Me.mnuOpenWorkspace, "", False, False, True, 0), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.None, Me.mnuSaveWorkspace, "", False, False, True, 0), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuSaveAs), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.None, Me.barOpenSCL, "", True, False, True, 0), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.None, Me.barExit, "", True, False, True, 0)})
        Me.uiFileMenu.Name = "uiFileMenu"
        '
        'mnuNewWorkspace
        '
        Me.mnuNewWorkspace.Caption = "&New Workspace"
        Me.mnuNewWorkspace.Id = 15
        Me.mnuNewWorkspace.Name = "mnuNewWorkspace"
        '
        'mnuOpenWorkspace
        '
        Me.mnuOpenWorkspace.Caption = "&Open Workspace"
        Me.mnuOpenWorkspace.CategoryGuid = New System.Guid("7f98df7c-d7b7-4ec8-9895-cdcae41befa6")
        Me.mnuOpenWorkspace.Id = 17
        Me.mnuOpenWorkspace.Name = "mnuOpenWorkspace"
        '
        'mnuSaveWorkspace
        '
        Me.mnuSaveWorkspace.Caption = "&Save Workspace"
        Me.mnuSaveWorkspace.Id = 18
        Me.mnuSaveWorkspace.Name = "mnuSaveWorkspace"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Caption = "Save Workspace &As"
        Me.mnuSaveAs.Id = 46
        Me.mnuSaveAs.Name = "mnuSaveAs"
        '
        'barOpenSCL
        '
        Me.barOpenSCL.Caption = "Open SCL File"
        Me.barOpenSCL.CategoryGuid = New System.Guid("7f98df7c-d7b7-4ec8-9895-cdcae41befa6")
        Me.barOpenSCL.Id = 10
        Me.barOpenSCL.Name = "barOpenSCL"
        '
        'barExit
        '
        Me.barExit.Caption = "&Exit"
        Me.barExit.Id = 31
        Me.barExit.Name = "barExit"
        '
        'uiViewMenu
        '
        Me.uiViewMenu.Caption = "&View"
        Me.uiViewMenu.Id = 23
        Me.uiViewMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.None, Me.uiViewWorkSpace, "", False, False, True, 0), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.None, Me.uiViewStatus, "", False, False, True, 0), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.Caption, Me.uiDefaultLayout, "Default Layout", True)})
        Me.uiViewMenu.Name = "uiViewMenu"
        '
        'uiViewWorkSpace
        '
        Me.uiViewWorkSpace.Caption = "&Workspace"
        Me.uiViewWorkSpace.Checked = True
        Me.uiViewWorkSpace.Id = 24
        Me.uiViewWorkSpace.Name = "uiViewWorkSpace"
        '
        'uiViewStatus
        '
        Me.uiViewStatus.Caption = "&Status"
        Me.uiViewStatus.Checked = True
        Me.uiViewStatus.Id = 25
        Me.uiViewStatus.Name = "uiViewStatus"
        '
        'uiDefaultLayout
        '
        Me.uiDefaultLayout.Caption = "&Default Layout"
        Me.uiDefaultLayout.Id = 35
        Me.uiDefaultLayout.Name = "uiDefaultLayout"
        '
        'uiCommMenu
        '
        Me.uiCommMenu.Caption = "&Communication"
        Me.uiCommMenu.Id = 36
        Me.uiCommMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.uiDownloadCID)})
        Me.uiCommMenu.Name = "uiCommMenu"
        '
        'uiDownloadCID
        '
        Me.uiDownloadCID.Caption = "&Download CID From Device"
        Me.uiDownloadCID.Id = 43
        Me.uiDownloadCID.Name = "uiDownloadCID"
        '
        'uiToolsMenu
        '
        Me.uiToolsMenu.Caption = "&Tools"
        Me.uiToolsMenu.Id = 77
        Me.uiToolsMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.uiCompareFiles), New DevExpress.XtraBars.LinkPersistInfo(Me.uiToolsEventLogSubItem), New DevExpress.XtraBars.LinkPersistInfo(Me.uiToolsAcceptedDevices)})
        Me.uiToolsMenu.Name = "uiToolsMenu"
        '
        'uiCompareFiles
        '
        Me.uiCompareFiles.Caption = "&Compare Files"
        Me.uiCompareFiles.Id = 79
        Me.uiCompareFiles.Name = "uiCompareFiles"
        '
        'uiToolsEventLogSubItem
        '
        Me.uiToolsEventLogSubItem.Caption = "Event Log"
        Me.uiToolsEventLogSubItem.Id = 80
        Me.uiToolsEventLogSubItem.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.uiToolsViewEventLog)})
        Me.uiToolsEventLogSubItem.Name = "uiToolsEventLogSubItem"
        '
        'uiToolsViewEventLog
        '
        Me.uiToolsViewEventLog.Caption = "View"
        Me.uiToolsViewEventLog.Id = 81
        Me.uiToolsViewEventLog.Name = "uiToolsViewEventLog"
        '
        'uiHelp
        '
        Me.uiHelp.Caption = "&Help"
        Me.uiHelp.Id = 40
        Me.uiHelp.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.barCheckUpdates, True), New DevExpress.XtraBars.LinkPersistInfo(Me.barCheckUpdateSettings), New DevExpress.XtraBars.LinkPersistInfo(Me.barAbout, True)})
        Me.uiHelp.Name = "uiHelp"
        '
        'barCheckUpdates
        '
        Me.barCheckUpdates.Caption = "&Check for Updates"
        Me.barCheckUpdates.Id = 71
        Me.barCheckUpdates.Name = "barCheckUpdates"
        '
        'barCheckUpdateSettings
        '
        Me.barCheckUpdateSettings.Caption = "Check for Update &Settings"
        Me.barCheckUpdateSettings.Id = 76
        Me.barCheckUpdateSettings.Name = "barCheckUpdateSettings"
        '
        'barAbout
        '
        Me.barAbout.Caption = "&About..."
        Me.barAbout.Id = 42
        Me.barAbout.Name = "barAbout"
        '
        'uiInternalUpdateAvailable
        '
        Me.uiInternalUpdateAvailable.Border = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.uiInternalUpdateAvailable.Caption = "New Test Version Available"
        Me.uiInternalUpdateAvailable.Id = 75
        Me.uiInternalUpdateAvailable.ItemAppearance.Hovered.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.uiInternalUpdateAvailable.ItemAppearance.Hovered.ForeColor = System.Drawing.Color.Red
        Me.uiInternalUpdateAvailable.ItemAppearance.Hovered.Options.UseFont = True
        Me.uiInternalUpdateAvailable.ItemAppearance.Hovered.Options.UseForeColor = True
        Me.uiInternalUpdateAvailable.ItemAppearance.Normal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.uiInternalUpdateAvailable.ItemAppearance.Normal.ForeColor = System.Drawing.Color.Red
        Me.uiInternalUpdateAvailable.ItemAppearance.Normal.Options.UseFont = True
        Me.uiInternalUpdateAvailable.ItemAppearance.Normal.Options.UseForeColor = True
        Me.uiInternalUpdateAvailable.ItemAppearance.Pressed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.uiInternalUpdateAvailable.ItemAppearance.Pressed.ForeColor = System.Drawing.Color.Red
        Me.uiInternalUpdateAvailable.ItemAppearance.Pressed.Options.UseFont = True
        Me.uiInternalUpdateAvailable.ItemAppearance.Pressed.Options.UseForeColor = True
        Me.uiInternalUpdateAvailable.Name = "uiInternalUpdateAvailable"
        Me.uiInternalUpdateAvailable.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'barStatus
        '
        Me.barStatus.BarName = "Status bar"
        Me.barStatus.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.barStatus.DockCol = 0
        Me.barStatus.DockRow = 0
        Me.barStatus.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.barStatus.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.barFileStatus, True)})
        Me.barStatus.OptionsBar.AllowQuickCustomization = False
        Me.barStatus.OptionsBar.DrawDragBorder = False
        Me.barStatus.OptionsBar.DrawSizeGrip = True
        Me.barStatus.OptionsBar.UseWholeRow = True
        Me.barStatus.Text = "Status bar"
        '
        'barFileStatus
        '
        Me.barFileStatus.AutoSize = DevExpress.XtraBars.BarStaticItemSize.Spring
        Me.barFileStatus.Id = 14
        Me.barFileStatus.Name = "barFileStatus"
        Me.barFileStatus.TextAlignment = System.Drawing.StringAlignment.Near
        Me.barFileStatus.Width = 32
        '
        'BarAndDockingController1
        '
        Me.BarAndDockingController1.PropertiesBar.AllowLinkLighting = False
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(1078, 22)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 688)
        Me.barDockControlBottom.Size = New System.Drawing.Size(1078, 21)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 22)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 666)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1078, 22)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 666)
        '
        'uiDockManager
        '
        Me.uiDockManager.Form = Me
        Me.uiDockManager.MenuManager = Me.uiBarManager
        Me.uiDockManager.RootPanels.AddRange(New DevExpress.XtraBars.Docking.DockPanel() {Me.uiWorkSpacePanel, Me.uiStatusPanel})
        Me.uiDockManager.TopZIndexControls.AddRange(New String() {"DevExpress.XtraBars.BarDockControl", "DevExpress.XtraBars.StandaloneBarDockControl", "System.Windows.Forms.StatusBar", "DevExpress.XtraBars.Ribbon.RibbonStatusBar", "DevExpress.XtraBars.Ribbon.RibbonControl"})
        '
        'uiWorkSpacePanel
        '
        Me.uiWorkSpacePanel.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.uiWorkSpacePanel.Appearance.Options.UseBackColor = True
        Me.uiWorkSpacePanel.Controls.Add(Me.DockPanel2_Container)
        Me.uiWorkSpacePanel.Dock = DevExpress.XtraBars.Docking.DockingStyle.Left
        Me.uiWorkSpacePanel.ID = New System.Guid("82225518-5f81-4744-afaf-81d53893a3c2")
        Me.uiWorkSpacePanel.Location = New System.Drawing.Point(0, 22)
        Me.uiWorkSpacePanel.Name = "uiWorkSpacePanel"
        Me.uiWorkSpacePanel.Options.AllowDockBottom = False
        Me.uiWorkSpacePanel.Options.AllowDockFill = False
        Me.uiWorkSpacePanel.Options.AllowDockTop = False
        Me.uiWorkSpacePanel.OriginalSize = New System.Drawing.Size(218, 479)
        Me.uiWorkSpacePanel.Size = New System.Drawing.Size(218, 666)
        Me.uiWorkSpacePanel.Text = "Work Area"
        '
        'DockPanel2_Container
        '
        Me.DockPanel2_Container.Controls.Add(Me.spltCntnrWorkSpace)
        Me.DockPanel2_Container.Location = New System.Drawing.Point(3, 27)
        Me.DockPanel2_Container.Name = "DockPanel2_Container"
        Me.DockPanel2_Container.Size = New System.Drawing.Size(212, 636)
        Me.DockPanel2_Container.TabIndex = 0
        '
        'spltCntnrWorkSpace
        '
        Me.spltCntnrWorkSpace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltCntnrWorkSpace.Horizontal = False
        Me.spltCntnrWorkSpace.Location = New System.Drawing.Point(0, 0)
        Me.spltCntnrWorkSpace.Name = "spltCntnrWorkSpace"
        Me.spltCntnrWorkSpace.Panel1.Controls.Add(Me.tabWorkSpace)
        Me.spltCntnrWorkSpace.Panel1.Text = "Panel1"
        Me.spltCntnrWorkSpace.Panel2.Controls.Add(Me.grpTemplates)
        Me.spltCntnrWorkSpace.Panel2.Text = "Panel2"
        Me.spltCntnrWorkSpace.Size = New System.Drawing.Size(212, 636)
        Me.spltCntnrWorkSpace.SplitterPosition = 228
        Me.spltCntnrWorkSpace.TabIndex = 1
        Me.spltCntnrWorkSpace.Text = "SplitContainerControl3"
        '
        'tabWorkSpace
        '
        Me.tabWorkSpace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabWorkSpace.Location = New System.Drawing.Point(0, 0)
        Me.tabWorkSpace.Name = "tabWorkSpace"
        Me.tabWorkSpace.SelectedTabPage = Me.pgWorkSpace
        Me.tabWorkSpace.Size = New System.Drawing.Size(204, 224)
        Me.tabWorkSpace.TabIndex = 1
        Me.tabWorkSpace.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pgWorkSpace})
        '
        'pgWorkSpace
        '
        Me.pgWorkSpace.Controls.Add(Me.uiWorkSpaceTreeList)
        Me.pgWorkSpace.Name = "pgWorkSpace"
        Me.pgWorkSpace.Size = New System.Drawing.Size(196, 196)
        Me.pgWorkSpace.Text = "Workspace"
        '
        'uiWorkSpaceTreeList
        '
        Me.uiWorkSpaceTreeList.AllowDrop = True
        Me.uiWorkSpaceTreeList.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.FileName, Me.ImageIndex, Me.IsBaslerIED})
        Me.uiWorkSpaceTreeList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uiWorkSpaceTreeList.Location = New System.Drawing.Point(0, 0)
        Me.uiWorkSpaceTreeList.Name = "uiWorkSpaceTreeList"
        Me.uiWorkSpaceTreeList.OptionsDragAndDrop.CanCloneNodesOnDrop = True
        Me.uiWorkSpaceTreeList.OptionsBehavior.Editable = False
        Me.uiWorkSpaceTreeList.OptionsBehavior.ShowEditorOnMouseUp = True
        Me.uiWorkSpaceTreeList.OptionsMenu.EnableColumnMenu = False
        Me.uiWorkSpaceTreeList.OptionsMenu.EnableFooterMenu = False
        Me.uiWorkSpaceTreeList.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.uiWorkSpaceTreeList.OptionsView.ShowColumns = False
        Me.uiWorkSpaceTreeList.OptionsView.ShowIndicator = False
        Me.uiWorkSpaceTreeList.OptionsView.ShowVertLines = False
        Me.uiWorkSpaceTreeList.SelectImageList = Me.uiLedImageCollection
        Me.uiWorkSpaceTreeList.Size = New System.Drawing.Size(196, 196)
        Me.uiWorkSpaceTreeList.TabIndex = 1
        Me.uiWorkSpaceTreeList.TabStop = False
        '
        'FileName
        '
        Me.FileName.Caption = "File Name"
        Me.FileName.FieldName = "File Name"
        Me.FileName.MinWidth = 35
        Me.FileName.Name = "FileName"
        Me.FileName.Visible = True
        Me.FileName.VisibleIndex = 0
        Me.FileName.Width = 94
        '
        'ImageIndex
        '
        Me.ImageIndex.Caption = "Image Index"
        Me.ImageIndex.FieldName = "ImageIndex"
        Me.ImageIndex.Name = "ImageIndex"
        '
        'IsBaslerIED
        '
        Me.IsBaslerIED.Caption = "IsBaslerIED"
        Me.IsBaslerIED.FieldName = "IsBaslerIED"
        Me.IsBaslerIED.Name = "IsBaslerIED"
        Me.IsBaslerIED.UnboundType = DevExpress.XtraTreeList.Data.UnboundColumnType.[Boolean]
        '
        'uiLedImageCollection
        '
        Me.uiLedImageCollection.ImageSize = New System.Drawing.Size(18, 18)
        Me.uiLedImageCollection.ImageStream = CType(resources.GetObject("uiLedImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.uiLedImageCollection.Images.SetKeyName(0, "BaslerIcon_2013.ico")
        Me.uiLedImageCollection.Images.SetKeyName(1, "green.png")
        Me.uiLedImageCollection.Images.SetKeyName(2, "yellow.png")
        Me.uiLedImageCollection.Images.SetKeyName(3, "Red.png")
        Me.uiLedImageCollection.Images.SetKeyName(4, "LED-Gray.png")
        '
        'grpTemplates
        '
        Me.grpTemplates.Controls.Add(Me.uiTemplatesTreeList)
        Me.grpTemplates.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpTemplates.Location = New System.Drawing.Point(0, 0)
        Me.grpTemplates.Name = "grpTemplates"
        Me.grpTemplates.Size = New System.Drawing.Size(204, 396)
        Me.grpTemplates.TabIndex = 1
        Me.grpTemplates.Text = "SCL Templates"
        '
        'uiTemplatesTreeList
        '
        Me.uiTemplatesTreeList.AllowDrop = True
        Me.uiTemplatesTreeList.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.TemplateFileName, Me.TemplateImageIndex, Me.TemplateIsBaslerIED, Me.TemplateEditable, Me.TemplateMultipleTemplates})
        Me.uiTemplatesTreeList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uiTemplatesTreeList.Location = New System.Drawing.Point(4, 19)
        Me.uiTemplatesTreeList.Name = "uiTemplatesTreeList"
        Me.uiTemplatesTreeList.OptionsBehavior.Editable = False
        Me.uiTemplatesTreeList.OptionsBehavior.ShowEditorOnMouseUp = True
        Me.uiTemplatesTreeList.OptionsMenu.EnableColumnMenu = False
        Me.uiTemplatesTreeList.OptionsMenu.EnableFooterMenu = False
        Me.uiTemplatesTreeList.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.uiTemplatesTreeList.OptionsView.ShowColumns = False
        Me.uiTemplatesTreeList.OptionsView.ShowIndicator = False
        Me.uiTemplatesTreeList.OptionsView.ShowVertLines = False
        Me.uiTemplatesTreeList.SelectImageList = Me.uiLedImageCollection
        Me.uiTemplatesTreeList.Size = New System.Drawing.Size(196, 372)
        Me.uiTemplatesTreeList.TabIndex = 0
        Me.uiTemplatesTreeList.TabStop = False
        '
        'TemplateFileName
        '
        Me.TemplateFileName.Caption = "TreeListColumn1"
        Me.TemplateFileName.FieldName = "TreeListColumn1"
        Me.TemplateFileName.MinWidth = 35
        Me.TemplateFileName.Name = "TemplateFileName"
        Me.TemplateFileName.Visible = True
        Me.TemplateFileName.VisibleIndex = 0
        Me.TemplateFileName.Width = 94
        '
        'TemplateImageIndex
        '
        Me.TemplateImageIndex.Caption = "TreeListColumn2"
        Me.TemplateImageIndex.FieldName = "ImageIndex"
        Me.TemplateImageIndex.Name = "TemplateImageIndex"
        '
        'TemplateIsBaslerIED
        '
        Me.TemplateIsBaslerIED.Caption = "TreeListColumn3"
        Me.TemplateIsBaslerIED.FieldName = "TreeListColumn3"
        Me.TemplateIsBaslerIED.Name = "TemplateIsBaslerIED"
        '
        'TemplateEditable
        '
        Me.TemplateEditable.Caption = "TreeListColumn1"
        Me.TemplateEditable.FieldName = "TreeListColumn1"
        Me.TemplateEditable.Name = "TemplateEditable"
        '
        'TemplateMultipleTemplates
        '
        Me.TemplateMultipleTemplates.Caption = "TemplateMultipleTemplates"
        Me.TemplateMultipleTemplates.FieldName = "TemplateMultipleTemplates"
        Me.TemplateMultipleTemplates.Name = "TemplateMultipleTemplates"
        '
        'uiStatusPanel
        '
        Me.uiStatusPanel.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.uiStatusPanel.Appearance.Options.UseBackColor = True
        Me.uiStatusPanel.Controls.Add(Me.DockPanel1_Container)
        Me.uiStatusPanel.Dock = DevExpress.XtraBars.Docking.DockingStyle.Bottom
        Me.uiStatusPanel.FloatVertical = True
        Me.uiStatusPanel.ID = New System.Guid("11a63961-059a-4b4a-bb98-1d137607d168")
        Me.uiStatusPanel.Location = New System.Drawing.Point(218, 529)
        Me.uiStatusPanel.Name = "uiStatusPanel"
        Me.uiStatusPanel.Options.AllowDockFill = False
        Me.uiStatusPanel.Options.AllowDockLeft = False
        Me.uiStatusPanel.Options.AllowDockRight = False
        Me.uiStatusPanel.OriginalSize = New System.Drawing.Size(194, 159)
        Me.uiStatusPanel.Size = New System.Drawing.Size(860, 159)
        Me.uiStatusPanel.Text = "Status"
        '
        'DockPanel1_Container
        '
        Me.DockPanel1_Container.Controls.Add(Me.tabEvents)
        Me.DockPanel1_Container.Location = New System.Drawing.Point(3, 27)
        Me.DockPanel1_Container.Name = "DockPanel1_Container"
        Me.DockPanel1_Container.Size = New System.Drawing.Size(854, 129)
        Me.DockPanel1_Container.TabIndex = 0
        '
        'tabEvents
        '
        Me.tabEvents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabEvents.Location = New System.Drawing.Point(0, 0)
        Me.tabEvents.Name = "tabEvents"
        Me.tabEvents.SelectedTabPage = Me.pgLog
        Me.tabEvents.Size = New System.Drawing.Size(854, 129)
        Me.tabEvents.TabIndex = 3
        Me.tabEvents.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pgLog, Me.pgDev})
        '
        'pgLog
        '
        Me.pgLog.Controls.Add(Me.txtLog)
        Me.pgLog.Name = "pgLog"
        Me.pgLog.Size = New System.Drawing.Size(846, 101)
        Me.pgLog.Text = "Log"
        '
        'txtLog
        '
        Me.txtLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtLog.Location = New System.Drawing.Point(0, 0)
        Me.txtLog.Name = "txtLog"
        Me.uiBarManager.SetPopupContextMenu(Me.txtLog, Me.cmLog)
        Me.txtLog.ReadOnly = True
        Me.txtLog.Size = New System.Drawing.Size(846, 101)
        Me.txtLog.TabIndex = 0
        Me.txtLog.Text = ""
        '
        'pgDev
        '
        Me.pgDev.Controls.Add(Me.txtDev)
        Me.pgDev.Name = "pgDev"
        Me.pgDev.PageVisible = False
        Me.pgDev.Size = New System.Drawing.Size(846, 101)
        Me.pgDev.Text = "dev"
        '
        'txtDev
        '
        Me.txtDev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDev.Location = New System.Drawing.Point(0, 0)
        Me.txtDev.Name = "txtDev"
        Me.uiBarManager.SetPopupContextMenu(Me.txtDev, Me.cmDevLog)
        Me.txtDev.ReadOnly = True
        Me.txtDev.Size = New System.Drawing.Size(846, 101)
        Me.txtDev.TabIndex = 0
        Me.txtDev.Text = ""
        '
        'cmValidation
        '
        Me.cmValidation.Caption = "Validate"
        Me.cmValidation.Id = 55
        Me.cmValidation.Name = "cmValidation"
        '
        'cmUpload
        '
        Me.cmUpload.Caption = "Upload"
        Me.cmUpload.Id = 57
        Me.cmUpload.Name = "cmUpload"
        '
        'cmExport
        '
        Me.cmExport.Caption = "Save CID"
        Me.cmExport.Id = 58
        Me.cmExport.Name = "cmExport"
        '
        'cmSaveCIDTemplate
        '
        Me.cmSaveCIDTemplate.Caption = "Save As Template"
        Me.cmSaveCIDTemplate.Id = 59
        Me.cmSaveCIDTemplate.Name = "cmSaveCIDTemplate"
        '
        'cmRemoveCID
        '
        Me.cmRemoveCID.Caption = "Remove From Workspace"
        Me.cmRemoveCID.Id = 60
        Me.cmRemoveCID.Name = "cmRemoveCID"
        '
        'cmRemoveSCD
        '
        Me.cmRemoveSCD.Caption = "Remove From Workspace"
        Me.cmRemoveSCD.Id = 61
        Me.cmRemoveSCD.Name = "cmRemoveSCD"
        '
        'cmAddTemplateCIDToWorkspace
        '
        Me.cmAddTemplateCIDToWorkspace.Caption = "Add To Workspace"
        Me.cmAddTemplateCIDToWorkspace.Id = 62
        Me.cmAddTemplateCIDToWorkspace.Name = "cmAddTemplateCIDToWorkspace"
        '
        'cmRemoveTemplateCID
        '
        Me.cmRemoveTemplateCID.Caption = "Remove Template"
        Me.cmRemoveTemplateCID.Id = 64
        Me.cmRemoveTemplateCID.Name = "cmRemoveTemplateCID"
        '
        'cmAddSCLOther
        '
        Me.cmAddSCLOther.Caption = "Add SCL File"
        Me.cmAddSCLOther.Id = 65
        Me.cmAddSCLOther.Name = "cmAddSCLOther"
        '
        'cmWorkspaceRefresh
        '
        Me.cmWorkspaceRefresh.Caption = "Refresh Tree"
        Me.cmWorkspaceRefresh.Id = 67
        Me.cmWorkspaceRefresh.Name = "cmWorkspaceRefresh"
        '
        'cmTemplateRefresh
        '
        Me.cmTemplateRefresh.Caption = "Refresh Tree"
        Me.cmTemplateRefresh.Id = 68
        Me.cmTemplateRefresh.Name = "cmTemplateRefresh"
        '
        'tsClearLog
        '
        Me.tsClearLog.Caption = "Clear"
        Me.tsClearLog.Id = 69
        Me.tsClearLog.Name = "tsClearLog"
        '
        'tsDevLogClear
        '
        Me.tsDevLogClear.Caption = "Clear"
        Me.tsDevLogClear.Id = 70
        Me.tsDevLogClear.Name = "tsDevLogClear"
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'cmLog
        '
        Me.cmLog.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.tsClearLog)})
        Me.cmLog.Manager = Me.uiBarManager
        Me.cmLog.Name = "cmLog"
        '
        'cmDevLog
        '
        Me.cmDevLog.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.tsDevLogClear)})
        Me.cmDevLog.Manager = Me.uiBarManager
        Me.cmDevLog.Name = "cmDevLog"
        '
        'spltCntnrFileViewer
        '
        Me.spltCntnrFileViewer.Location = New System.Drawing.Point(13, 33)
        Me.spltCntnrFileViewer.Name = "spltCntnrFileViewer"
        Me.spltCntnrFileViewer.Panel1.Controls.Add(Me.PanelControl2)
        Me.spltCntnrFileViewer.Panel1.Controls.Add(Me.SplitterControlLeftSide)
        Me.spltCntnrFileViewer.Panel1.Controls.Add(Me.pcFileViewerNodes)
        Me.spltCntnrFileViewer.Panel1.Text = "Panel1"
        Me.spltCntnrFileViewer.Panel2.Controls.Add(Me.PanelControl4)
        Me.spltCntnrFileViewer.Panel2.Controls.Add(Me.SplitterControlRightSide)
        Me.spltCntnrFileViewer.Panel2.Controls.Add(Me.pcFileViewerAttributes)
        Me.spltCntnrFileViewer.Panel2.Text = "Panel2"
        Me.spltCntnrFileViewer.Size = New System.Drawing.Size(834, 461)
        Me.spltCntnrFileViewer.SplitterPosition = 283
        Me.spltCntnrFileViewer.TabIndex = 4
        Me.spltCntnrFileViewer.Text = "SplitContainerControl1"
        '
        'PanelControl2
        '
        Me.PanelControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl2.Controls.Add(Me.tlstXmlFileView)
        Me.PanelControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl2.Location = New System.Drawing.Point(0, 24)
        Me.PanelControl2.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelControl2.Name = "PanelControl2"
        Me.PanelControl2.Size = New System.Drawing.Size(279, 429)
        Me.PanelControl2.TabIndex = 3
        '
        'tlstXmlFileView
        '
        Me.tlstXmlFileView.Appearance.OddRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.tlstXmlFileView.Appearance.OddRow.Options.UseBackColor = True
        Me.tlstXmlFileView.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.colName, Me.colAttributes})
        Me.tlstXmlFileView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlstXmlFileView.Location = New System.Drawing.Point(0, 0)
        Me.tlstXmlFileView.Name = "tlstXmlFileView"
        Me.tlstXmlFileView.OptionsBehavior.Editable = False
        Me.tlstXmlFileView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.tlstXmlFileView.OptionsSelection.UseIndicatorForSelection = True
        Me.tlstXmlFileView.OptionsView.ShowColumns = False
        Me.tlstXmlFileView.OptionsView.ShowHorzLines = False
        Me.tlstXmlFileView.OptionsView.ShowIndicator = False
        Me.tlstXmlFileView.Size = New System.Drawing.Size(279, 429)
        Me.tlstXmlFileView.TabIndex = 1
        '
        'colName
        '
        Me.colName.Caption = "Name"
        Me.colName.FieldName = "Name"
        Me.colName.Name = "colName"
        Me.colName.OptionsColumn.AllowMove = False
        Me.colName.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.colName.OptionsColumn.AllowSize = False
        Me.colName.OptionsColumn.AllowSort = False
        Me.colName.Visible = True
        Me.colName.VisibleIndex = 0
        Me.colName.Width = 200
        '
        'colAttributes
        '
        Me.colAttributes.Caption = "Attributes"
        Me.colAttributes.FieldName = "Attributes"
        Me.colAttributes.Name = "colAttributes"
        '
        'SplitterControlLeftSide
        '
        Me.SplitterControlLeftSide.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.SplitterControlLeftSide.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterControlLeftSide.Location = New System.Drawing.Point(0, 20)
        Me.SplitterControlLeftSide.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitterControlLeftSide.Name = "SplitterControlLeftSide"
        Me.SplitterControlLeftSide.Size = New System.Drawing.Size(279, 4)
        Me.SplitterControlLeftSide.TabIndex = 2
        Me.SplitterControlLeftSide.TabStop = False
        Me.SplitterControlLeftSide.Visible = False
        '
        'pcFileViewerNodes
        '
        Me.pcFileViewerNodes.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pcFileViewerNodes.Controls.Add(Me.lblFileViewerNodes)
        Me.pcFileViewerNodes.Dock = System.Windows.Forms.DockStyle.Top
        Me.pcFileViewerNodes.Location = New System.Drawing.Point(0, 0)
        Me.pcFileViewerNodes.Name = "pcFileViewerNodes"
        Me.pcFileViewerNodes.Size = New System.Drawing.Size(279, 20)
        Me.pcFileViewerNodes.TabIndex = 1
        '
        'lblFileViewerNodes
        '
        Me.lblFileViewerNodes.Location = New System.Drawing.Point(9, 6)
        Me.lblFileViewerNodes.Name = "lblFileViewerNodes"
        Me.lblFileViewerNodes.Size = New System.Drawing.Size(261, 23)
        Me.lblFileViewerNodes.TabIndex = 0
        Me.lblFileViewerNodes.Text = "XML Within File"
        Me.lblFileViewerNodes.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PanelControl4
        '
        Me.PanelControl4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl4.Controls.Add(Me.dgvAttributes)
        Me.PanelControl4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl4.Location = New System.Drawing.Point(0, 24)
        Me.PanelControl4.Name = "PanelControl4"
        Me.PanelControl4.Size = New System.Drawing.Size(539, 429)
        Me.PanelControl4.TabIndex = 3
        '
        'dgvAttributes
        '
        Me.dgvAttributes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvAttributes.Location = New System.Drawing.Point(0, 0)
        Me.dgvAttributes.MainView = Me.gvAttributes
        Me.dgvAttributes.MenuManager = Me.uiBarManager
        Me.dgvAttributes.Name = "dgvAttributes"
        Me.dgvAttributes.Size = New System.Drawing.Size(539, 429)
        Me.dgvAttributes.TabIndex = 0
        Me.dgvAttributes.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvAttributes})
        '
        'gvAttributes
        '
        Me.gvAttributes.ActiveFilterEnabled = False
        Me.gvAttributes.GridControl = Me.dgvAttributes
        Me.gvAttributes.OptionsView.GroupFooterShowMode = DevExpress.XtraGrid.Views.Grid.GroupFooterShowMode.Hidden
        Me.gvAttributes.Name = "gvAttributes"
        Me.gvAttributes.OptionsBehavior.Editable = False
        Me.gvAttributes.OptionsCustomization.AllowColumnMoving = False
        Me.gvAttributes.OptionsCustomization.AllowFilter = False
        Me.gvAttributes.OptionsCustomization.AllowGroup = False
        Me.gvAttributes.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvAttributes.OptionsFilter.AllowColumnMRUFilterList = False
        Me.gvAttributes.OptionsFilter.AllowFilterEditor = False
        Me.gvAttributes.OptionsFilter.AllowMRUFilterList = False
        Me.gvAttributes.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvAttributes.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvAttributes.OptionsSelection.EnableAppearanceHideSelection = False
        Me.gvAttributes.OptionsSelection.UseIndicatorForSelection = False
        Me.gvAttributes.OptionsView.ShowGroupExpandCollapseButtons = False
        Me.gvAttributes.OptionsView.ShowGroupPanel = False
        Me.gvAttributes.OptionsView.ShowIndicator = False
        '
        'SplitterControlRightSide
        '
        Me.SplitterControlRightSide.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.SplitterControlRightSide.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterControlRightSide.Location = New System.Drawing.Point(0, 20)
        Me.SplitterControlRightSide.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitterControlRightSide.Name = "SplitterControlRightSide"
        Me.SplitterControlRightSide.Size = New System.Drawing.Size(539, 4)
        Me.SplitterControlRightSide.TabIndex = 2
        Me.SplitterControlRightSide.TabStop = False
        Me.SplitterControlRightSide.Visible = False
        '
        'pcFileViewerAttributes
        '
        Me.pcFileViewerAttributes.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pcFileViewerAttributes.Controls.Add(Me.lblFileViewerAttributes)
        Me.pcFileViewerAttributes.Dock = System.Windows.Forms.DockStyle.Top
        Me.pcFileViewerAttributes.Location = New System.Drawing.Point(0, 0)
        Me.pcFileViewerAttributes.Name = "pcFileViewerAttributes"
        Me.pcFileViewerAttributes.Size = New System.Drawing.Size(539, 20)
        Me.pcFileViewerAttributes.TabIndex = 1
        '
        'lblFileViewerAttributes
        '
        Me.lblFileViewerAttributes.Location = New System.Drawing.Point(9, 6)
        Me.lblFileViewerAttributes.Name = "lblFileViewerAttributes"
        Me.lblFileViewerAttributes.Size = New System.Drawing.Size(218, 23)
        Me.lblFileViewerAttributes.TabIndex = 1
        Me.lblFileViewerAttributes.Text = "Attributes for Selected Item from Left"
        Me.lblFileViewerAttributes.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Form61850ConvertedLayout
        '
        Me.Form61850ConvertedLayout.AllowCustomization = False
        Me.Form61850ConvertedLayout.Controls.Add(Me.pnlEditDeadbands)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvDeadbandDetails)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvLNwithDeadbands)
        Me.Form61850ConvertedLayout.Controls.Add(Me.pnlAddRemoveReportControl)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvReportControls)
        Me.Form61850ConvertedLayout.Controls.Add(Me.pnlAddRemoveSubcribedGoose)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvDataset)
        Me.Form61850ConvertedLayout.Controls.Add(Me.pnlModifyPublishedGoose)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvDatasetDetails)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvFCDA)
        Me.Form61850ConvertedLayout.Controls.Add(Me.lcgDeviceInfo)
        Me.Form61850ConvertedLayout.Controls.Add(Me.spltCntnrFileViewer)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvSubscribedGooseSource)
        Me.Form61850ConvertedLayout.Controls.Add(Me.pnlAddRemoveDataset)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvSubscribedGooseDestination)
        Me.Form61850ConvertedLayout.Controls.Add(Me.dgvPublishedGoose)
        Me.Form61850ConvertedLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Form61850ConvertedLayout.Location = New System.Drawing.Point(218, 22)
        Me.Form61850ConvertedLayout.Name = "Form61850ConvertedLayout"
        Me.Form61850ConvertedLayout.Root = Me.LayoutControlGroup1
        Me.Form61850ConvertedLayout.Size = New System.Drawing.Size(860, 507)
        Me.Form61850ConvertedLayout.TabIndex = 8
        '
        'pnlEditDeadbands
        '
        Me.pnlEditDeadbands.Controls.Add(Me.btnEditDeadbands)
        Me.pnlEditDeadbands.Location = New System.Drawing.Point(13, 447)
        Me.pnlEditDeadbands.Name = "pnlEditDeadbands"
        Me.pnlEditDeadbands.Size = New System.Drawing.Size(834, 47)
        Me.pnlEditDeadbands.TabIndex = 21
        '
        'btnEditDeadbands
        '
        Me.btnEditDeadbands.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditDeadbands.Location = New System.Drawing.Point(703, 21)
        Me.btnEditDeadbands.Name = "btnEditDeadbands"
        Me.btnEditDeadbands.Size = New System.Drawing.Size(131, 23)
        Me.btnEditDeadbands.TabIndex = 0
        Me.btnEditDeadbands.Text = "Edit Deadbands"
        Me.btnEditDeadbands.UseVisualStyleBackColor = True
        '
        'dgvDeadbandDetails
        '
        Me.dgvDeadbandDetails.Location = New System.Drawing.Point(13, 275)
        Me.dgvDeadbandDetails.MainView = Me.gvDeadbandDetails
        Me.dgvDeadbandDetails.MenuManager = Me.uiBarManager
        Me.dgvDeadbandDetails.Name = "dgvDeadbandDetails"
        Me.dgvDeadbandDetails.Size = New System.Drawing.Size(834, 162)
        Me.dgvDeadbandDetails.TabIndex = 20
        Me.dgvDeadbandDetails.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvDeadbandDetails})
        '
        'gvDeadbandDetails
        '
        Me.gvDeadbandDetails.GridControl = Me.dgvDeadbandDetails
        Me.gvDeadbandDetails.Name = "gvDeadbandDetails"
        Me.gvDeadbandDetails.OptionsBehavior.Editable = False
        Me.gvDeadbandDetails.OptionsCustomization.AllowColumnMoving = False
        Me.gvDeadbandDetails.OptionsCustomization.AllowFilter = False
        Me.gvDeadbandDetails.OptionsCustomization.AllowGroup = False
        Me.gvDeadbandDetails.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvDeadbandDetails.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvDeadbandDetails.OptionsView.ShowGroupPanel = False
        Me.gvDeadbandDetails.OptionsView.ShowIndicator = False
        '
        'dgvLNwithDeadbands
        '
        Me.dgvLNwithDeadbands.Location = New System.Drawing.Point(13, 33)
        Me.dgvLNwithDeadbands.MainView = Me.gvLNwithDeadbands
        Me.dgvLNwithDeadbands.MenuManager = Me.uiBarManager
        Me.dgvLNwithDeadbands.Name = "dgvLNwithDeadbands"
        Me.dgvLNwithDeadbands.Size = New System.Drawing.Size(834, 214)
        Me.dgvLNwithDeadbands.TabIndex = 19
        Me.dgvLNwithDeadbands.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvLNwithDeadbands})
        '
        'gvLNwithDeadbands
        '
        Me.gvLNwithDeadbands.GridControl = Me.dgvLNwithDeadbands
        Me.gvLNwithDeadbands.Name = "gvLNwithDeadbands"
        Me.gvLNwithDeadbands.OptionsBehavior.Editable = False
        Me.gvLNwithDeadbands.OptionsCustomization.AllowColumnMoving = False
        Me.gvLNwithDeadbands.OptionsCustomization.AllowFilter = False
        Me.gvLNwithDeadbands.OptionsCustomization.AllowGroup = False
        Me.gvLNwithDeadbands.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvLNwithDeadbands.OptionsFilter.AllowColumnMRUFilterList = False
        Me.gvLNwithDeadbands.OptionsFilter.AllowFilterEditor = False
        Me.gvLNwithDeadbands.OptionsFilter.AllowMRUFilterList = False
        Me.gvLNwithDeadbands.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvLNwithDeadbands.OptionsView.ShowGroupPanel = False
        Me.gvLNwithDeadbands.OptionsView.ShowIndicator = False
        '
        'pnlAddRemoveReportControl
        '
        Me.pnlAddRemoveReportControl.Controls.Add(Me.btnRemoveReportControl)
        Me.pnlAddRemoveReportControl.Controls.Add(Me.btnAddReportControl)
        Me.pnlAddRemoveReportControl.Location = New System.Drawing.Point(13, 447)
        Me.pnlAddRemoveReportControl.Name = "pnlAddRemoveReportControl"
        Me.pnlAddRemoveReportControl.Size = New System.Drawing.Size(834, 47)
        Me.pnlAddRemoveReportControl.TabIndex = 18
        '
        'btnRemoveReportControl
        '
        Me.btnRemoveReportControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveReportControl.AutoSize = True
        Me.btnRemoveReportControl.Location = New System.Drawing.Point(0, 21)
        Me.btnRemoveReportControl.Name = "btnRemoveReportControl"
        Me.btnRemoveReportControl.Size = New System.Drawing.Size(108, 23)
        Me.btnRemoveReportControl.TabIndex = 1
        Me.btnRemoveReportControl.Text = "Remove Selected"
        Me.btnRemoveReportControl.UseVisualStyleBackColor = True
        '
        'btnAddReportControl
        '
        Me.btnAddReportControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddReportControl.AutoSize = True
        Me.btnAddReportControl.Location = New System.Drawing.Point(703, 21)
        Me.btnAddReportControl.Name = "btnAddReportControl"
        Me.btnAddReportControl.Size = New System.Drawing.Size(131, 23)
        Me.btnAddReportControl.TabIndex = 0
        Me.btnAddReportControl.Text = "New Report Control"
        Me.btnAddReportControl.UseVisualStyleBackColor = True
        '
        'dgvReportControls
        '
        Me.dgvReportControls.Location = New System.Drawing.Point(13, 33)
        Me.dgvReportControls.MainView = Me.gvReportControls
        Me.dgvReportControls.MenuManager = Me.uiBarManager
        Me.dgvReportControls.Name = "dgvReportControls"
        Me.dgvReportControls.Size = New System.Drawing.Size(834, 404)
        Me.dgvReportControls.TabIndex = 12
        Me.dgvReportControls.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvReportControls})
        '
        'gvReportControls
        '
        Me.gvReportControls.GridControl = Me.dgvReportControls
        Me.gvReportControls.Name = "gvReportControls"
        Me.gvReportControls.OptionsBehavior.Editable = False
        Me.gvReportControls.OptionsCustomization.AllowColumnMoving = False
        Me.gvReportControls.OptionsCustomization.AllowFilter = False
        Me.gvReportControls.OptionsCustomization.AllowGroup = False
        Me.gvReportControls.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvReportControls.OptionsFilter.AllowColumnMRUFilterList = False
        Me.gvReportControls.OptionsFilter.AllowFilterEditor = False
        Me.gvReportControls.OptionsFilter.AllowMRUFilterList = False
        Me.gvReportControls.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvReportControls.OptionsView.ColumnAutoWidth = False
        Me.gvReportControls.OptionsView.ShowGroupPanel = False
        Me.gvReportControls.OptionsView.ShowIndicator = False
        '
        'pnlAddRemoveSubcribedGoose
        '
        Me.pnlAddRemoveSubcribedGoose.Controls.Add(Me.btnRemoveGooseSubscribe)
        Me.pnlAddRemoveSubcribedGoose.Controls.Add(Me.btnAddGooseSubscribe)
        Me.pnlAddRemoveSubcribedGoose.Location = New System.Drawing.Point(13, 445)
        Me.pnlAddRemoveSubcribedGoose.Name = "pnlAddRemoveSubcribedGoose"
        Me.pnlAddRemoveSubcribedGoose.Size = New System.Drawing.Size(834, 49)
        Me.pnlAddRemoveSubcribedGoose.TabIndex = 17
        '
        'btnRemoveGooseSubscribe
        '
        Me.btnRemoveGooseSubscribe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveGooseSubscribe.AutoSize = True
        Me.btnRemoveGooseSubscribe.Location = New System.Drawing.Point(0, 23)
        Me.btnRemoveGooseSubscribe.Name = "btnRemoveGooseSubscribe"
        Me.btnRemoveGooseSubscribe.Size = New System.Drawing.Size(102, 23)
        Me.btnRemoveGooseSubscribe.TabIndex = 1
        Me.btnRemoveGooseSubscribe.Text = "Remove Selected"
        Me.btnRemoveGooseSubscribe.UseVisualStyleBackColor = True
        '
        'btnAddGooseSubscribe
        '
        Me.btnAddGooseSubscribe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddGooseSubscribe.AutoSize = True
        Me.btnAddGooseSubscribe.Location = New System.Drawing.Point(700, 23)
        Me.btnAddGooseSubscribe.Name = "btnAddGooseSubscribe"
        Me.btnAddGooseSubscribe.Size = New System.Drawing.Size(134, 23)
        Me.btnAddGooseSubscribe.TabIndex = 0
        Me.btnAddGooseSubscribe.Text = "New GOOSE Subscribe"
        Me.btnAddGooseSubscribe.UseVisualStyleBackColor = True
        '
        'dgvDataset
        '
        Me.dgvDataset.Location = New System.Drawing.Point(13, 33)
        Me.dgvDataset.MainView = Me.gvDataset
        Me.dgvDataset.MenuManager = Me.uiBarManager
        Me.dgvDataset.Name = "dgvDataset"
        Me.dgvDataset.Size = New System.Drawing.Size(834, 214)
        Me.dgvDataset.TabIndex = 14
        Me.dgvDataset.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvDataset})
        '
        'gvDataset
        '
        Me.gvDataset.GridControl = Me.dgvDataset
        Me.gvDataset.Name = "gvDataset"
        Me.gvDataset.OptionsBehavior.Editable = False
        Me.gvDataset.OptionsCustomization.AllowColumnMoving = False
        Me.gvDataset.OptionsCustomization.AllowFilter = False
        Me.gvDataset.OptionsCustomization.AllowGroup = False
        Me.gvDataset.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvDataset.OptionsFilter.AllowColumnMRUFilterList = False
        Me.gvDataset.OptionsFilter.AllowFilterEditor = False
        Me.gvDataset.OptionsFilter.AllowMRUFilterList = False
        Me.gvDataset.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvDataset.OptionsView.ShowGroupPanel = False
        Me.gvDataset.OptionsView.ShowIndicator = False
        '
        'pnlModifyPublishedGoose
        '
        Me.pnlModifyPublishedGoose.Controls.Add(Me.btnRemovePublishedGoose)
        Me.pnlModifyPublishedGoose.Controls.Add(Me.btnAddPublishedGoose)
        Me.pnlModifyPublishedGoose.Location = New System.Drawing.Point(13, 448)
        Me.pnlModifyPublishedGoose.Name = "pnlModifyPublishedGoose"
        Me.pnlModifyPublishedGoose.Size = New System.Drawing.Size(834, 46)
        Me.pnlModifyPublishedGoose.TabIndex = 13
        '
        'btnRemovePublishedGoose
        '
        Me.btnRemovePublishedGoose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemovePublishedGoose.AutoSize = True
        Me.btnRemovePublishedGoose.Location = New System.Drawing.Point(3, 20)
        Me.btnRemovePublishedGoose.Name = "btnRemovePublishedGoose"
        Me.btnRemovePublishedGoose.Size = New System.Drawing.Size(116, 23)
        Me.btnRemovePublishedGoose.TabIndex = 1
        Me.btnRemovePublishedGoose.Text = "Remove Selected"
        Me.btnRemovePublishedGoose.UseVisualStyleBackColor = True
        '
        'btnAddPublishedGoose
        '
        Me.btnAddPublishedGoose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPublishedGoose.AutoSize = True
        Me.btnAddPublishedGoose.Location = New System.Drawing.Point(703, 20)
        Me.btnAddPublishedGoose.Name = "btnAddPublishedGoose"
        Me.btnAddPublishedGoose.Size = New System.Drawing.Size(131, 23)
        Me.btnAddPublishedGoose.TabIndex = 0
        Me.btnAddPublishedGoose.Text = "New GOOSE Publish"
        Me.btnAddPublishedGoose.UseVisualStyleBackColor = True
        '
        'dgvDatasetDetails
        '
        Me.dgvDatasetDetails.Location = New System.Drawing.Point(13, 289)
        Me.dgvDatasetDetails.MainView = Me.gvDatasetDetails
        Me.dgvDatasetDetails.MenuManager = Me.uiBarManager
        Me.dgvDatasetDetails.Name = "dgvDatasetDetails"
        Me.dgvDatasetDetails.Size = New System.Drawing.Size(834, 149)
        Me.dgvDatasetDetails.TabIndex = 12
        Me.dgvDatasetDetails.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvDatasetDetails})
        '
        'gvDatasetDetails
        '
        Me.gvDatasetDetails.GridControl = Me.dgvDatasetDetails
        Me.gvDatasetDetails.Name = "gvDatasetDetails"
        Me.gvDatasetDetails.OptionsBehavior.Editable = False
        Me.gvDatasetDetails.OptionsCustomization.AllowColumnMoving = False
        Me.gvDatasetDetails.OptionsCustomization.AllowFilter = False
        Me.gvDatasetDetails.OptionsCustomization.AllowGroup = False
        Me.gvDatasetDetails.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvDatasetDetails.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvDatasetDetails.OptionsView.ShowGroupPanel = False
        Me.gvDatasetDetails.OptionsView.ShowIndicator = False
        '
        'dgvFCDA
        '
        Me.dgvFCDA.Location = New System.Drawing.Point(13, 275)
        Me.dgvFCDA.MainView = Me.gvFCDA
        Me.dgvFCDA.MenuManager = Me.uiBarManager
        Me.dgvFCDA.Name = "dgvFCDA"
        Me.dgvFCDA.Size = New System.Drawing.Size(834, 162)
        Me.dgvFCDA.TabIndex = 15
        Me.dgvFCDA.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvFCDA})
        '
        'gvFCDA
        '
        Me.gvFCDA.GridControl = Me.dgvFCDA
        Me.gvFCDA.Name = "gvFCDA"
        Me.gvFCDA.OptionsBehavior.Editable = False
        Me.gvFCDA.OptionsCustomization.AllowColumnMoving = False
        Me.gvFCDA.OptionsCustomization.AllowFilter = False
        Me.gvFCDA.OptionsCustomization.AllowGroup = False
        Me.gvFCDA.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvFCDA.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.gvFCDA.OptionsView.ShowGroupPanel = False
        Me.gvFCDA.OptionsView.ShowIndicator = False
        '
        'lcgDeviceInfo
        '
        Me.lcgDeviceInfo.AllowCustomization = False
        Me.lcgDeviceInfo.Controls.Add(Me.uiConfigRev)
        Me.lcgDeviceInfo.Controls.Add(Me.uiSubnet)
        Me.lcgDeviceInfo.Controls.Add(Me.uiGateway)
        Me.lcgDeviceInfo.Controls.Add(Me.uiIPAddress)
        Me.lcgDeviceInfo.Controls.Add(Me.uiIEDType)
        Me.lcgDeviceInfo.Controls.Add(Me.uiIEDDesc)
        Me.lcgDeviceInfo.Controls.Add(Me.uiIEDModelNumber)
        Me.lcgDeviceInfo.Controls.Add(Me.uiIEDManufacturer)
        Me.lcgDeviceInfo.Controls.Add(Me.uiIEDName)
        Me.lcgDeviceInfo.Controls.Add(Me.uiIEDApplicationVersion)
        Me.lcgDeviceInfo.Location = New System.Drawing.Point(17, 54)
        Me.lcgDeviceInfo.Name = "lcgDeviceInfo"
        Me.lcgDeviceInfo.Root = Me.LayoutControlGroup7
        Me.lcgDeviceInfo.Size = New System.Drawing.Size(624, 435)
        Me.lcgDeviceInfo.TabIndex = 5
        Me.lcgDeviceInfo.Text = "LayoutControl1"
        '
        'uiConfigRev
        '
        Me.uiConfigRev.Location = New System.Drawing.Point(108, 322)
        Me.uiConfigRev.MenuManager = Me.uiBarManager
        Me.uiConfigRev.Name = "uiConfigRev"
        Me.uiConfigRev.Size = New System.Drawing.Size(507, 20)
        Me.uiConfigRev.StyleController = Me.lcgDeviceInfo
        Me.uiConfigRev.TabIndex = 14
        '
        'uiSubnet
        '
        Me.uiSubnet.Location = New System.Drawing.Point(108, 236)
        Me.uiSubnet.MenuManager = Me.uiBarManager
        Me.uiSubnet.Name = "uiSubnet"
        Me.uiSubnet.Properties.Mask.EditMask = resources.GetString("uiSubnet.Properties.Mask.EditMask")
        Me.uiSubnet.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.uiSubnet.Size = New System.Drawing.Size(507, 20)
        Me.uiSubnet.StyleController = Me.lcgDeviceInfo
        Me.uiSubnet.TabIndex = 12
        '
        'uiGateway
        '
        Me.uiGateway.Location = New System.Drawing.Point(108, 266)
        Me.uiGateway.MenuManager = Me.uiBarManager
        Me.uiGateway.Name = "uiGateway"
        Me.uiGateway.Properties.Mask.EditMask = resources.GetString("uiGateway.Properties.Mask.EditMask")
        Me.uiGateway.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.uiGateway.Size = New System.Drawing.Size(507, 20)
        Me.uiGateway.StyleController = Me.lcgDeviceInfo
        Me.uiGateway.TabIndex = 11
        '
        'uiIPAddress
        '
        Me.uiIPAddress.Location = New System.Drawing.Point(108, 206)
        Me.uiIPAddress.MenuManager = Me.uiBarManager
        Me.uiIPAddress.Name = "uiIPAddress"
        Me.uiIPAddress.Properties.Mask.EditMask = resources.GetString("uiIPAddress.Properties.Mask.EditMask")
        Me.uiIPAddress.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.uiIPAddress.Size = New System.Drawing.Size(507, 20)
        Me.uiIPAddress.StyleController = Me.lcgDeviceInfo
        Me.uiIPAddress.TabIndex = 8
        '
        'uiIEDType
        '
        Me.uiIEDType.Location = New System.Drawing.Point(104, 65)
        Me.uiIEDType.MenuManager = Me.uiBarManager
        Me.uiIEDType.Name = "uiIEDType"
        Me.uiIEDType.Size = New System.Drawing.Size(515, 20)
        Me.uiIEDType.StyleController = Me.lcgDeviceInfo
        Me.uiIEDType.TabIndex = 7
        '
        'uiIEDDesc
        '
        Me.uiIEDDesc.Location = New System.Drawing.Point(104, 95)
        Me.uiIEDDesc.MenuManager = Me.uiBarManager
        Me.uiIEDDesc.Name = "uiIEDDesc"
        Me.uiIEDDesc.Properties.MaxLength = 255
        Me.uiIEDDesc.Size = New System.Drawing.Size(515, 20)
        Me.uiIEDDesc.StyleController = Me.lcgDeviceInfo
        Me.uiIEDDesc.TabIndex = 6
        '
        'uiIEDModelNumber
        '
        Me.uiIEDModelNumber.Location = New System.Drawing.Point(104, 125)
        Me.uiIEDModelNumber.MenuManager = Me.uiBarManager
        Me.uiIEDModelNumber.Name = "uiIEDModelNumber"
        Me.uiIEDModelNumber.Properties.MaxLength = 255
        Me.uiIEDModelNumber.Size = New System.Drawing.Size(515, 20)
        Me.uiIEDModelNumber.StyleController = Me.lcgDeviceInfo
        Me.uiIEDModelNumber.TabIndex = 6
        '
        'uiIEDManufacturer
        '
        Me.uiIEDManufacturer.Location = New System.Drawing.Point(104, 35)
        Me.uiIEDManufacturer.MenuManager = Me.uiBarManager
        Me.uiIEDManufacturer.Name = "uiIEDManufacturer"
        Me.uiIEDManufacturer.Size = New System.Drawing.Size(515, 20)
        Me.uiIEDManufacturer.StyleController = Me.lcgDeviceInfo
        Me.uiIEDManufacturer.TabIndex = 5
        '
        'uiIEDName
        '
        Me.uiIEDName.Location = New System.Drawing.Point(104, 5)
        Me.uiIEDName.MenuManager = Me.uiBarManager
        Me.uiIEDName.Name = "uiIEDName"
        Me.uiIEDName.Properties.MaxLength = 32
        Me.uiIEDName.Size = New System.Drawing.Size(475, 20)
        Me.uiIEDName.StyleController = Me.lcgDeviceInfo
        Me.uiIEDName.TabIndex = 4
        '
        'uiIEDApplicationVersion
        '
        Me.uiIEDApplicationVersion.Location = New System.Drawing.Point(104, 155)
        Me.uiIEDApplicationVersion.MenuManager = Me.uiBarManager
        Me.uiIEDApplicationVersion.Name = "uiIEDApplicationVersion"
        Me.uiIEDApplicationVersion.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "Select Application Version", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleLeft, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, "", Nothing, Nothing, True)})
        Me.uiIEDApplicationVersion.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.uiIEDApplicationVersion.Size = New System.Drawing.Size(515, 22)
        Me.uiIEDApplicationVersion.StyleController = Me.lcgDeviceInfo
        Me.uiIEDApplicationVersion.TabIndex = 13
        '
        'LayoutControlGroup7
        '
        Me.LayoutControlGroup7.CustomizationFormText = "LayoutControlGroup7"
        Me.LayoutControlGroup7.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup7.GroupBordersVisible = False
        Me.LayoutControlGroup7.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lciDeviceInfoName, Me.lciDeviceInfoManufacturer, Me.lciDeviceInfoDescription, Me.lciDeviceInfoModelNumber, Me.lciDeviceInfoType, Me.uiNetworkGB, Me.EmptySpaceItem2, Me.lciDeviceInfoApplicationVersion, Me.LayoutControlGroup3})
        Me.LayoutControlGroup7.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup7.Name = "Root"
        Me.LayoutControlGroup7.OptionsItemText.TextToControlDistance = 5
        Me.LayoutControlGroup7.Size = New System.Drawing.Size(624, 435)
        Me.LayoutControlGroup7.Text = "Root"
        '
        'lciDeviceInfoName
        '
        Me.lciDeviceInfoName.Control = Me.uiIEDName
        Me.lciDeviceInfoName.CustomizationFormText = "IED Name:"
        Me.lciDeviceInfoName.Location = New System.Drawing.Point(0, 0)
        Me.lciDeviceInfoName.MaxSize = New System.Drawing.Size(584, 30)
        Me.lciDeviceInfoName.MinSize = New System.Drawing.Size(384, 30)
        Me.lciDeviceInfoName.Name = "lciDeviceInfoName"
        Me.lciDeviceInfoName.Size = New System.Drawing.Size(624, 30)
        Me.lciDeviceInfoName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoName.Text = "IED Name:"
        Me.lciDeviceInfoName.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoName.TextToControlDistance = 5
        '
        'lciDeviceInfoManufacturer
        '
        Me.lciDeviceInfoManufacturer.Control = Me.uiIEDManufacturer
        Me.lciDeviceInfoManufacturer.CustomizationFormText = "IED Manufacturer:"
        Me.lciDeviceInfoManufacturer.Location = New System.Drawing.Point(0, 30)
        Me.lciDeviceInfoManufacturer.MaxSize = New System.Drawing.Size(0, 30)
        Me.lciDeviceInfoManufacturer.MinSize = New System.Drawing.Size(134, 30)
        Me.lciDeviceInfoManufacturer.Name = "lciDeviceInfoManufacturer"
        Me.lciDeviceInfoManufacturer.Size = New System.Drawing.Size(624, 30)
        Me.lciDeviceInfoManufacturer.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoManufacturer.Text = "Manufacturer:"
        Me.lciDeviceInfoManufacturer.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoManufacturer.TextToControlDistance = 5
        '
        'lciDeviceInfoDescription
        '
        Me.lciDeviceInfoDescription.Control = Me.uiIEDDesc
        Me.lciDeviceInfoDescription.CustomizationFormText = "IED Description"
        Me.lciDeviceInfoDescription.Location = New System.Drawing.Point(0, 90)
        Me.lciDeviceInfoDescription.MaxSize = New System.Drawing.Size(0, 30)
        Me.lciDeviceInfoDescription.MinSize = New System.Drawing.Size(134, 30)
        Me.lciDeviceInfoDescription.Name = "lciDeviceInfoDescription"
        Me.lciDeviceInfoDescription.Size = New System.Drawing.Size(624, 30)
        Me.lciDeviceInfoDescription.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoDescription.Text = "Description:"
        Me.lciDeviceInfoDescription.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoDescription.TextToControlDistance = 5
        '
        'lciDeviceInfoModelNumber
        '
        Me.lciDeviceInfoModelNumber.Control = Me.uiIEDModelNumber
        Me.lciDeviceInfoModelNumber.CustomizationFormText = "IED ModelNumber"
        Me.lciDeviceInfoModelNumber.Location = New System.Drawing.Point(0, 120)
        Me.lciDeviceInfoModelNumber.MaxSize = New System.Drawing.Size(0, 30)
        Me.lciDeviceInfoModelNumber.MinSize = New System.Drawing.Size(134, 30)
        Me.lciDeviceInfoModelNumber.Name = "lciDeviceInfoModelNumber"
        Me.lciDeviceInfoModelNumber.Size = New System.Drawing.Size(624, 30)
        Me.lciDeviceInfoModelNumber.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoModelNumber.Text = "Model Number:"
        Me.lciDeviceInfoModelNumber.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoModelNumber.TextToControlDistance = 5
        '
        'lciDeviceInfoType
        '
        Me.lciDeviceInfoType.Control = Me.uiIEDType
        Me.lciDeviceInfoType.CustomizationFormText = "IED Type:"
        Me.lciDeviceInfoType.Location = New System.Drawing.Point(0, 60)
        Me.lciDeviceInfoType.MaxSize = New System.Drawing.Size(0, 30)
        Me.lciDeviceInfoType.MinSize = New System.Drawing.Size(134, 30)
        Me.lciDeviceInfoType.Name = "lciDeviceInfoType"
        Me.lciDeviceInfoType.Size = New System.Drawing.Size(624, 30)
        Me.lciDeviceInfoType.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoType.Text = "Type:"
        Me.lciDeviceInfoType.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoType.TextToControlDistance = 5
        '
        'uiNetworkGB
        '
        Me.uiNetworkGB.CustomizationFormText = "IED Network Settings"
        Me.uiNetworkGB.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lciDeviceInfoDefaultGateway, Me.lciDeviceInfoSubnetMask, Me.lciDeviceInfoIPAddress})
        Me.uiNetworkGB.Location = New System.Drawing.Point(0, 180)
        Me.uiNetworkGB.Name = "uiNetworkGB"
        Me.uiNetworkGB.OptionsItemText.TextToControlDistance = 5
        Me.uiNetworkGB.Size = New System.Drawing.Size(624, 116)
        Me.uiNetworkGB.Text = "IED Network Settings"
        '
        'lciDeviceInfoDefaultGateway
        '
        Me.lciDeviceInfoDefaultGateway.Control = Me.uiGateway
        Me.lciDeviceInfoDefaultGateway.CustomizationFormText = "Default Gateway:"
        Me.lciDeviceInfoDefaultGateway.Location = New System.Drawing.Point(0, 60)
        Me.lciDeviceInfoDefaultGateway.MaxSize = New System.Drawing.Size(0, 30)
        Me.lciDeviceInfoDefaultGateway.MinSize = New System.Drawing.Size(134, 30)
        Me.lciDeviceInfoDefaultGateway.Name = "lciDeviceInfoDefaultGateway"
        Me.lciDeviceInfoDefaultGateway.Size = New System.Drawing.Size(616, 30)
        Me.lciDeviceInfoDefaultGateway.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoDefaultGateway.Text = "Default Gateway:"
        Me.lciDeviceInfoDefaultGateway.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoDefaultGateway.TextToControlDistance = 5
        '
        'lciDeviceInfoSubnetMask
        '
        Me.lciDeviceInfoSubnetMask.Control = Me.uiSubnet
        Me.lciDeviceInfoSubnetMask.CustomizationFormText = "Subnet:"
        Me.lciDeviceInfoSubnetMask.Location = New System.Drawing.Point(0, 30)
        Me.lciDeviceInfoSubnetMask.MaxSize = New System.Drawing.Size(0, 30)
        Me.lciDeviceInfoSubnetMask.MinSize = New System.Drawing.Size(134, 30)
        Me.lciDeviceInfoSubnetMask.Name = "lciDeviceInfoSubnetMask"
        Me.lciDeviceInfoSubnetMask.Size = New System.Drawing.Size(616, 30)
        Me.lciDeviceInfoSubnetMask.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoSubnetMask.Text = "Subnet Mask:"
        Me.lciDeviceInfoSubnetMask.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoSubnetMask.TextToControlDistance = 5
        '
        'lciDeviceInfoIPAddress
        '
        Me.lciDeviceInfoIPAddress.Control = Me.uiIPAddress
        Me.lciDeviceInfoIPAddress.CustomizationFormText = "IP Address:"
        Me.lciDeviceInfoIPAddress.Location = New System.Drawing.Point(0, 0)
        Me.lciDeviceInfoIPAddress.MaxSize = New System.Drawing.Size(0, 30)
        Me.lciDeviceInfoIPAddress.MinSize = New System.Drawing.Size(134, 30)
        Me.lciDeviceInfoIPAddress.Name = "lciDeviceInfoIPAddress"
        Me.lciDeviceInfoIPAddress.Size = New System.Drawing.Size(616, 30)
        Me.lciDeviceInfoIPAddress.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoIPAddress.Text = "IP Address:"
        Me.lciDeviceInfoIPAddress.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoIPAddress.TextToControlDistance = 5
        '
        'EmptySpaceItem2
        '
        Me.EmptySpaceItem2.AllowHotTrack = False
        Me.EmptySpaceItem2.CustomizationFormText = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Location = New System.Drawing.Point(0, 352)
        Me.EmptySpaceItem2.Name = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Size = New System.Drawing.Size(624, 83)
        Me.EmptySpaceItem2.Text = "EmptySpaceItem2"
        Me.EmptySpaceItem2.TextSize = New System.Drawing.Size(0, 0)
        '
        'lciDeviceInfoApplicationVersion
        '
        Me.lciDeviceInfoApplicationVersion.Control = Me.uiIEDApplicationVersion
        Me.lciDeviceInfoApplicationVersion.CustomizationFormText = "Application Version:"
        Me.lciDeviceInfoApplicationVersion.Location = New System.Drawing.Point(0, 150)
        Me.lciDeviceInfoApplicationVersion.MaxSize = New System.Drawing.Size(0, 30)
        Me.lciDeviceInfoApplicationVersion.MinSize = New System.Drawing.Size(50, 25)
        Me.lciDeviceInfoApplicationVersion.Name = "lciDeviceInfoApplicationVersion"
        Me.lciDeviceInfoApplicationVersion.Size = New System.Drawing.Size(624, 30)
        Me.lciDeviceInfoApplicationVersion.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.lciDeviceInfoApplicationVersion.Text = "Application Version:"
        Me.lciDeviceInfoApplicationVersion.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoApplicationVersion.TextToControlDistance = 5
        '
        'LayoutControlGroup3
        '
        Me.LayoutControlGroup3.CustomizationFormText = "LayoutControlGroup3"
        Me.LayoutControlGroup3.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lciDeviceInfoConfigRev})
        Me.LayoutControlGroup3.Location = New System.Drawing.Point(0, 296)
        Me.LayoutControlGroup3.Name = "LayoutControlGroup3"
        Me.LayoutControlGroup3.OptionsItemText.TextToControlDistance = 5
        Me.LayoutControlGroup3.Size = New System.Drawing.Size(624, 56)
        Me.LayoutControlGroup3.Text = "Configuration Revision (LLN0$NamPlt$configRev)"
        '
        'lciDeviceInfoConfigRev
        '
        Me.lciDeviceInfoConfigRev.Control = Me.uiConfigRev
        Me.lciDeviceInfoConfigRev.CustomizationFormText = "Revision:"
        Me.lciDeviceInfoConfigRev.Location = New System.Drawing.Point(0, 0)
        Me.lciDeviceInfoConfigRev.Name = "lciDeviceInfoConfigRev"
        Me.lciDeviceInfoConfigRev.Size = New System.Drawing.Size(616, 30)
        Me.lciDeviceInfoConfigRev.Text = "Revision:"
        Me.lciDeviceInfoConfigRev.TextSize = New System.Drawing.Size(94, 13)
        Me.lciDeviceInfoConfigRev.TextToControlDistance = 5
        '
        'dgvSubscribedGooseSource
        '
        Me.dgvSubscribedGooseSource.Location = New System.Drawing.Point(13, 51)
        Me.dgvSubscribedGooseSource.MainView = Me.gvSubscribedGooseSourceView
        Me.dgvSubscribedGooseSource.MenuManager = Me.uiBarManager
        Me.dgvSubscribedGooseSource.Name = "dgvSubscribedGooseSource"
        Me.dgvSubscribedGooseSource.Size = New System.Drawing.Size(378, 384)
        Me.dgvSubscribedGooseSource.TabIndex = 11
        Me.dgvSubscribedGooseSource.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvSubscribedGooseSourceView})
        '
        'gvSubscribedGooseSourceView
        '
        Me.gvSubscribedGooseSourceView.Appearance.FocusedCell.BackColor = System.Drawing.SystemColors.Highlight
        Me.gvSubscribedGooseSourceView.Appearance.FocusedCell.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.gvSubscribedGooseSourceView.Appearance.FocusedCell.Options.UseBackColor = True
        Me.gvSubscribedGooseSourceView.Appearance.FocusedCell.Options.UseForeColor = True
        Me.gvSubscribedGooseSourceView.GridControl = Me.dgvSubscribedGooseSource
        Me.gvSubscribedGooseSourceView.Name = "gvSubscribedGooseSourceView"
        Me.gvSubscribedGooseSourceView.OptionsBehavior.Editable = False
        Me.gvSubscribedGooseSourceView.OptionsCustomization.AllowColumnMoving = False
        Me.gvSubscribedGooseSourceView.OptionsCustomization.AllowFilter = False
        Me.gvSubscribedGooseSourceView.OptionsCustomization.AllowGroup = False
        Me.gvSubscribedGooseSourceView.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvSubscribedGooseSourceView.OptionsCustomization.AllowSort = False
        Me.gvSubscribedGooseSourceView.OptionsFilter.AllowColumnMRUFilterList = False
        Me.gvSubscribedGooseSourceView.OptionsFilter.AllowFilterEditor = False
        Me.gvSubscribedGooseSourceView.OptionsFilter.AllowMRUFilterList = False
        Me.gvSubscribedGooseSourceView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvSubscribedGooseSourceView.OptionsView.ShowGroupPanel = False
        Me.gvSubscribedGooseSourceView.OptionsView.ShowIndicator = False
        Me.gvSubscribedGooseSourceView.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'pnlAddRemoveDataset
        '
        Me.pnlAddRemoveDataset.Controls.Add(Me.btnRemoveDataset)
        Me.pnlAddRemoveDataset.Controls.Add(Me.btnAddDataset)
        Me.pnlAddRemoveDataset.Location = New System.Drawing.Point(13, 447)
        Me.pnlAddRemoveDataset.Name = "pnlAddRemoveDataset"
        Me.pnlAddRemoveDataset.Size = New System.Drawing.Size(834, 47)
        Me.pnlAddRemoveDataset.TabIndex = 16
        '
        'btnRemoveDataset
        '
        Me.btnRemoveDataset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveDataset.AutoSize = True
        Me.btnRemoveDataset.Location = New System.Drawing.Point(0, 21)
        Me.btnRemoveDataset.Name = "btnRemoveDataset"
        Me.btnRemoveDataset.Size = New System.Drawing.Size(108, 23)
        Me.btnRemoveDataset.TabIndex = 1
        Me.btnRemoveDataset.Text = "Remove Selected"
        Me.btnRemoveDataset.UseVisualStyleBackColor = True
        '
        'btnAddDataset
        '
        Me.btnAddDataset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddDataset.AutoSize = True
        Me.btnAddDataset.Location = New System.Drawing.Point(703, 21)
        Me.btnAddDataset.Name = "btnAddDataset"
        Me.btnAddDataset.Size = New System.Drawing.Size(131, 23)
        Me.btnAddDataset.TabIndex = 0
        Me.btnAddDataset.Text = "New Dataset"
        Me.btnAddDataset.UseVisualStyleBackColor = True
        '
        'dgvSubscribedGooseDestination
        '
        Me.dgvSubscribedGooseDestination.Location = New System.Drawing.Point(407, 51)
        Me.dgvSubscribedGooseDestination.MainView = Me.gvSubscribedGooseDestinationView
        Me.dgvSubscribedGooseDestination.Name = "dgvSubscribedGooseDestination"
        Me.dgvSubscribedGooseDestination.Size = New System.Drawing.Size(440, 384)
        Me.dgvSubscribedGooseDestination.TabIndex = 11
        Me.dgvSubscribedGooseDestination.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvSubscribedGooseDestinationView})
        '
        'gvSubscribedGooseDestinationView
        '
        Me.gvSubscribedGooseDestinationView.Appearance.FocusedCell.BackColor = System.Drawing.SystemColors.Highlight
        Me.gvSubscribedGooseDestinationView.Appearance.FocusedCell.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.gvSubscribedGooseDestinationView.Appearance.FocusedCell.Options.UseBackColor = True
        Me.gvSubscribedGooseDestinationView.Appearance.FocusedCell.Options.UseForeColor = True
        Me.gvSubscribedGooseDestinationView.GridControl = Me.dgvSubscribedGooseDestination
        Me.gvSubscribedGooseDestinationView.Name = "gvSubscribedGooseDestinationView"
        Me.gvSubscribedGooseDestinationView.OptionsBehavior.Editable = False
        Me.gvSubscribedGooseDestinationView.OptionsCustomization.AllowColumnMoving = False
        Me.gvSubscribedGooseDestinationView.OptionsCustomization.AllowFilter = False
        Me.gvSubscribedGooseDestinationView.OptionsCustomization.AllowGroup = False
        Me.gvSubscribedGooseDestinationView.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvSubscribedGooseDestinationView.OptionsCustomization.AllowSort = False
        Me.gvSubscribedGooseDestinationView.OptionsFilter.AllowColumnMRUFilterList = False
        Me.gvSubscribedGooseDestinationView.OptionsFilter.AllowFilterEditor = False
        Me.gvSubscribedGooseDestinationView.OptionsFilter.AllowMRUFilterList = False
        Me.gvSubscribedGooseDestinationView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvSubscribedGooseDestinationView.OptionsView.ShowGroupPanel = False
        Me.gvSubscribedGooseDestinationView.OptionsView.ShowIndicator = False
        '
        'dgvPublishedGoose
        '
        Me.dgvPublishedGoose.Location = New System.Drawing.Point(13, 33)
        Me.dgvPublishedGoose.MainView = Me.gvPublishedGoose
        Me.dgvPublishedGoose.MenuManager = Me.uiBarManager
        Me.dgvPublishedGoose.Name = "dgvPublishedGoose"
        Me.dgvPublishedGoose.Size = New System.Drawing.Size(834, 228)
        Me.dgvPublishedGoose.TabIndex = 6
        Me.dgvPublishedGoose.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvPublishedGoose})
        '
        'gvPublishedGoose
        '
        Me.gvPublishedGoose.GridControl = Me.dgvPublishedGoose
        Me.gvPublishedGoose.Name = "gvPublishedGoose"
        Me.gvPublishedGoose.OptionsBehavior.Editable = False
        Me.gvPublishedGoose.OptionsCustomization.AllowColumnMoving = False
        Me.gvPublishedGoose.OptionsCustomization.AllowFilter = False
        Me.gvPublishedGoose.OptionsCustomization.AllowGroup = False
        Me.gvPublishedGoose.OptionsCustomization.AllowQuickHideColumns = False
        Me.gvPublishedGoose.OptionsFilter.AllowColumnMRUFilterList = False
        Me.gvPublishedGoose.OptionsFilter.AllowFilterEditor = False
        Me.gvPublishedGoose.OptionsFilter.AllowMRUFilterList = False
        Me.gvPublishedGoose.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvPublishedGoose.OptionsView.ShowGroupPanel = False
        Me.gvPublishedGoose.OptionsView.ShowIndicator = False
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.CustomizationFormText = "LayoutControlGroup1"
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.tabIEDInfo})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "Root"
        Me.LayoutControlGroup1.OptionsItemText.TextToControlDistance = 5
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(3, 3, 3, 3)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(860, 507)
        Me.LayoutControlGroup1.Text = "Root"
        Me.LayoutControlGroup1.TextVisible = False
        '
        'tabIEDInfo
        '
        Me.tabIEDInfo.CustomizationFormText = "tabVieweritem"
        Me.tabIEDInfo.Location = New System.Drawing.Point(0, 0)
        Me.tabIEDInfo.Name = "tabIEDInfo"
        Me.tabIEDInfo.SelectedTabPage = Me.tabDeviceInfo
        Me.tabIEDInfo.SelectedTabPageIndex = 0
        Me.tabIEDInfo.Size = New System.Drawing.Size(854, 501)
        Me.tabIEDInfo.TabPages.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.tabDeviceInfo, Me.tabDataset, Me.tabPublishedIEDGoose, Me.tabSubscribedIEDGoose, Me.tabReportControl, Me.tabDeadbands, Me.tabFileViewer})
        Me.tabIEDInfo.Text = "tabIEDInfo"
        '
        'tabDeviceInfo
        '
        Me.tabDeviceInfo.CustomizationFormText = "Device Info"
        Me.tabDeviceInfo.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lcDeviceInfo})
        Me.tabDeviceInfo.Location = New System.Drawing.Point(0, 0)
        Me.tabDeviceInfo.Name = "tabDeviceInfo"
        Me.tabDeviceInfo.OptionsItemText.TextToControlDistance = 5
        Me.tabDeviceInfo.Size = New System.Drawing.Size(844, 471)
        Me.tabDeviceInfo.Text = "Device Info"
        '
        'lcDeviceInfo
        '
        Me.lcDeviceInfo.CustomizationFormText = "LayoutControlGroup9"
        Me.lcDeviceInfo.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lcDeviceInfoIEDProperties})
        Me.lcDeviceInfo.Location = New System.Drawing.Point(0, 0)
        Me.lcDeviceInfo.Name = "lcDeviceInfo"
        Me.lcDeviceInfo.OptionsItemText.TextToControlDistance = 5
        Me.lcDeviceInfo.Size = New System.Drawing.Size(844, 471)
        Me.lcDeviceInfo.Text = "IED Properties"
        '
        'lcDeviceInfoIEDProperties
        '
        Me.lcDeviceInfoIEDProperties.Control = Me.lcgDeviceInfo
        Me.lcDeviceInfoIEDProperties.CustomizationFormText = "Device Info"
        Me.lcDeviceInfoIEDProperties.Location = New System.Drawing.Point(0, 0)
        Me.lcDeviceInfoIEDProperties.Name = "lcDeviceInfoIEDProperties"
        Me.lcDeviceInfoIEDProperties.Size = New System.Drawing.Size(836, 445)
        Me.lcDeviceInfoIEDProperties.Text = "Device Info"
        Me.lcDeviceInfoIEDProperties.TextLocation = DevExpress.Utils.Locations.Left
        Me.lcDeviceInfoIEDProperties.TextSize = New System.Drawing.Size(0, 0)
        Me.lcDeviceInfoIEDProperties.TextToControlDistance = 0
        Me.lcDeviceInfoIEDProperties.TextVisible = False
        '
        'tabDataset
        '
        Me.tabDataset.CustomizationFormText = "Datasets"
        Me.tabDataset.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lcDataset, Me.lcFCDA, Me.lcAddRemoveDataset})
        Me.tabDataset.Location = New System.Drawing.Point(0, 0)
        Me.tabDataset.Name = "tabDataset"
        Me.tabDataset.OptionsItemText.TextToControlDistance = 5
        Me.tabDataset.Size = New System.Drawing.Size(844, 471)
        Me.tabDataset.Text = "Datasets"
        '
        'lcDataset
        '
        Me.lcDataset.Control = Me.dgvDataset
        Me.lcDataset.CustomizationFormText = "LayoutControlItem4"
        Me.lcDataset.Location = New System.Drawing.Point(0, 0)
        Me.lcDataset.Name = "lcDataset"
        Me.lcDataset.Size = New System.Drawing.Size(844, 224)
        Me.lcDataset.Text = "Dataset"
        Me.lcDataset.TextSize = New System.Drawing.Size(0, 0)
        Me.lcDataset.TextToControlDistance = 0
        Me.lcDataset.TextVisible = False
        '
        'lcFCDA
        '
        Me.lcFCDA.Control = Me.dgvFCDA
        Me.lcFCDA.CustomizationFormText = "LayoutControlItem13"
        Me.lcFCDA.Location = New System.Drawing.Point(0, 224)
        Me.lcFCDA.Name = "lcFCDA"
        Me.lcFCDA.Size = New System.Drawing.Size(844, 190)
        Me.lcFCDA.Text = "FCDA Details"
        Me.lcFCDA.TextLocation = DevExpress.Utils.Locations.Left
        Me.lcFCDA.TextSize = New System.Drawing.Size(73, 13)
        Me.lcFCDA.TextToControlDistance = 5
        '
        'lcAddRemoveDataset
        '
        Me.lcAddRemoveDataset.Control = Me.pnlAddRemoveDataset
        Me.lcAddRemoveDataset.CustomizationFormText = "LayoutControlItem10"
        Me.lcAddRemoveDataset.Location = New System.Drawing.Point(0, 414)
        Me.lcAddRemoveDataset.Name = "lcAddRemoveDataset"
        Me.lcAddRemoveDataset.Size = New System.Drawing.Size(844, 57)
        Me.lcAddRemoveDataset.Text = "lcAddRemoveDataset"
        Me.lcAddRemoveDataset.TextSize = New System.Drawing.Size(0, 0)
        Me.lcAddRemoveDataset.TextToControlDistance = 0
        Me.lcAddRemoveDataset.TextVisible = False
        '
        'tabPublishedIEDGoose
        '
        Me.tabPublishedIEDGoose.CustomizationFormText = "Published GOOSE"
        Me.tabPublishedIEDGoose.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lcDatasetDetails, Me.lcPublishedGoose, Me.lcAddRemovePublishedGoose})
        Me.tabPublishedIEDGoose.Location = New System.Drawing.Point(0, 0)
        Me.tabPublishedIEDGoose.Name = "tabPublishedIEDGoose"
        Me.tabPublishedIEDGoose.OptionsItemText.TextToControlDistance = 5
        Me.tabPublishedIEDGoose.Size = New System.Drawing.Size(844, 471)
        Me.tabPublishedIEDGoose.Text = "Published IED GOOSE"
        '
        'lcDatasetDetails
        '
        Me.lcDatasetDetails.Control = Me.dgvDatasetDetails
        Me.lcDatasetDetails.CustomizationFormText = "LayoutControlItem14"
        Me.lcDatasetDetails.Location = New System.Drawing.Point(0, 238)
        Me.lcDatasetDetails.Name = "lcDatasetDetails"
        Me.lcDatasetDetails.Size = New System.Drawing.Size(844, 177)
        Me.lcDatasetDetails.Text = "Dataset Details"
        Me.lcDatasetDetails.TextLocation = DevExpress.Utils.Locations.Left
        Me.lcDatasetDetails.TextSize = New System.Drawing.Size(73, 13)
        Me.lcDatasetDetails.TextToControlDistance = 5
        '
        'lcPublishedGoose
        '
        Me.lcPublishedGoose.Control = Me.dgvPublishedGoose
        Me.lcPublishedGoose.CustomizationFormText = "LayoutControlItem15"
        Me.lcPublishedGoose.Location = New System.Drawing.Point(0, 0)
        Me.lcPublishedGoose.Name = "lcPublishedGoose"
        Me.lcPublishedGoose.Size = New System.Drawing.Size(844, 238)
        Me.lcPublishedGoose.Text = "Dataset"
        Me.lcPublishedGoose.TextLocation = DevExpress.Utils.Locations.Left
        Me.lcPublishedGoose.TextSize = New System.Drawing.Size(0, 0)
        Me.lcPublishedGoose.TextToControlDistance = 0
        Me.lcPublishedGoose.TextVisible = False
        '
        'lcAddRemovePublishedGoose
        '
        Me.lcAddRemovePublishedGoose.Control = Me.pnlModifyPublishedGoose
        Me.lcAddRemovePublishedGoose.CustomizationFormText = "LayoutControlItem16"
        Me.lcAddRemovePublishedGoose.Location = New System.Drawing.Point(0, 415)
        Me.lcAddRemovePublishedGoose.Name = "lcAddRemovePublishedGoose"
        Me.lcAddRemovePublishedGoose.Size = New System.Drawing.Size(844, 56)
        Me.lcAddRemovePublishedGoose.Text = "lcAddRemovePublishedGoose"
        Me.lcAddRemovePublishedGoose.TextSize = New System.Drawing.Size(0, 0)
        Me.lcAddRemovePublishedGoose.TextToControlDistance = 0
        Me.lcAddRemovePublishedGoose.TextVisible = False
        '
        'tabSubscribedIEDGoose
        '
        Me.tabSubscribedIEDGoose.CustomizationFormText = "Subscribed GOOSE"
        Me.tabSubscribedIEDGoose.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.lcSubscribedSource, Me.lcSubscribedMappedTo, Me.SplitterItem2, Me.lcAddRemoveSubscribedGoose})
        Me.tabSubscribedIEDGoose.Location = New System.Drawing.Point(0, 0)
        Me.tabSubscribedIEDGoose.Name = "tabSubscribedIEDGoose"
        Me.tabSubscribedIEDGoose.OptionsItemText.TextToControlDistance = 5
        Me.tabSubscribedIEDGoose.Size = New System.Drawing.Size(844, 471)
        Me.tabSubscribedIEDGoose.Text = "Subscribed IED GOOSE"
        '
        'lcSubscribedSource
        '
        Me.lcSubscribedSource.Control = Me.dgvSubscribedGooseSource
        Me.lcSubscribedSource.CustomizationFormText = "LayoutControlItem5"
        Me.lcSubscribedSource.Location = New System.Drawing.Point(0, 0)
        Me.lcSubscribedSource.Name = "lcSubscribedSource"
        Me.lcSubscribedSource.Size = New System.Drawing.Size(388, 412)
        Me.lcSubscribedSource.Text = "Source"
        Me.lcSubscribedSource.TextLocation = DevExpress.Utils.Locations.Left
        Me.lcSubscribedSource.TextSize = New System.Drawing.Size(73, 13)
        Me.lcSubscribedSource.TextToControlDistance = 5
        '
        'lcSubscribedMappedTo
        '
        Me.lcSubscribedMappedTo.Control = Me.dgvSubscribedGooseDestination
        Me.lcSubscribedMappedTo.CustomizationFormText = "LayoutControlItem6"
        Me.lcSubscribedMappedTo.Location = New System.Drawing.Point(394, 0)
        Me.lcSubscribedMappedTo.Name = "lcSubscribedMappedTo"
        Me.lcSubscribedMappedTo.Size = New System.Drawing.Size(450, 412)
        Me.lcSubscribedMappedTo.Text = "Mapped To"
        Me.lcSubscribedMappedTo.TextLocation = DevExpress.Utils.Locations.Left
        Me.lcSubscribedMappedTo.TextSize = New System.Drawing.Size(73, 13)
        Me.lcSubscribedMappedTo.TextToControlDistance = 5
        '
        'SplitterItem2
        '
        Me.SplitterItem2.AllowHotTrack = True
        Me.SplitterItem2.CustomizationFormText = "SplitterItem2"
        Me.SplitterItem2.Location = New System.Drawing.Point(388, 0)
        Me.SplitterItem2.Name = "SplitterItem2"
        Me.SplitterItem2.Size = New System.Drawing.Size(6, 412)
        '
        'lcAddRemoveSubscribedGoose
        '
        Me.lcAddRemoveSubscribedGoose.Control = Me.pnlAddRemoveSubcribedGoose
        Me.lcAddRemoveSubscribedGoose.CustomizationFormText = "LayoutControlItem4"
        Me.lcAddRemoveSubscribedGoose.Location = New System.Drawing.Point(0, 412)
        Me.lcAddRemoveSubscribedGoose.Name = "lcAddRemoveSubscribedGoose"
        Me.lcAddRemoveSubscribedGoose.Size = New System.Drawing.Size(844, 59)
        Me.lcAddRemoveSubscribedGoose.Text = "lcAddRemoveSubscribedGoose"
        Me.lcAddRemoveSubscribedGoose.TextSize = New System.Drawing.Size(0, 0)
        Me.lcAddRemoveSubscribedGoose.TextToControlDistance = 0
        Me.lcAddRemoveSubscribedGoose.TextVisible = False
        '
        'tabReportControl
        '
        Me.tabReportControl.CustomizationFormText = "Report Controls"
        Me.tabReportControl.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem13, Me.lcAddRemoveReportControl})
        Me.tabReportControl.Location = New System.Drawing.Point(0, 0)
        Me.tabReportControl.Name = "tabReportControl"
        Me.tabReportControl.OptionsItemText.TextToControlDistance = 5
        Me.tabReportControl.Size = New System.Drawing.Size(844, 471)
        Me.tabReportControl.Text = "Report Controls"
        '
        'LayoutControlItem13
        '
        Me.LayoutControlItem13.Control = Me.dgvReportControls
        Me.LayoutControlItem13.CustomizationFormText = "LayoutControlItem13"
        Me.LayoutControlItem13.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem13.Name = "LayoutControlItem13"
        Me.LayoutControlItem13.Size = New System.Drawing.Size(844, 414)
        Me.LayoutControlItem13.Text = "LayoutControlItem13"
        Me.LayoutControlItem13.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem13.TextToControlDistance = 0
        Me.LayoutControlItem13.TextVisible = False
        '
        'lcAddRemoveReportControl
        '
        Me.lcAddRemoveReportControl.Control = Me.pnlAddRemoveReportControl
        Me.lcAddRemoveReportControl.CustomizationFormText = "LayoutControlItem14"
        Me.lcAddRemoveReportControl.Location = New System.Drawing.Point(0, 414)
        Me.lcAddRemoveReportControl.Name = "lcAddRemoveReportControl"
        Me.lcAddRemoveReportControl.Size = New System.Drawing.Size(844, 57)
        Me.lcAddRemoveReportControl.Text = "lcAddRemoveReportControl"
        Me.lcAddRemoveReportControl.TextSize = New System.Drawing.Size(0, 0)
        Me.lcAddRemoveReportControl.TextToControlDistance = 0
        Me.lcAddRemoveReportControl.TextVisible = False
        '
        'tabDeadbands
        '
        Me.tabDeadbands.CustomizationFormText = "Deadbands"
        Me.tabDeadbands.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.lcDeadbandDetails, Me.LayoutControlItem3})
        Me.tabDeadbands.Location = New System.Drawing.Point(0, 0)
        Me.tabDeadbands.Name = "tabDeadbands"
        Me.tabDeadbands.OptionsItemText.TextToControlDistance = 5
        Me.tabDeadbands.Size = New System.Drawing.Size(844, 471)
        Me.tabDeadbands.Text = "Deadbands"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.dgvLNwithDeadbands
        Me.LayoutControlItem1.CustomizationFormText = "LN with Deadbands"
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(844, 224)
        Me.LayoutControlItem1.Text = "LN with Deadbands"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextToControlDistance = 0
        Me.LayoutControlItem1.TextVisible = False
        '
        'lcDeadbandDetails
        '
        Me.lcDeadbandDetails.Control = Me.dgvDeadbandDetails
        Me.lcDeadbandDetails.CustomizationFormText = "Details"
        Me.lcDeadbandDetails.Location = New System.Drawing.Point(0, 224)
        Me.lcDeadbandDetails.Name = "lcDeadbandDetails"
        Me.lcDeadbandDetails.Size = New System.Drawing.Size(844, 190)
        Me.lcDeadbandDetails.Text = "Details"
        Me.lcDeadbandDetails.TextLocation = DevExpress.Utils.Locations.Left
        Me.lcDeadbandDetails.TextSize = New System.Drawing.Size(73, 13)
        Me.lcDeadbandDetails.TextToControlDistance = 5
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.pnlEditDeadbands
        Me.LayoutControlItem3.CustomizationFormText = "LayoutControlItem3"
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 414)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(844, 57)
        Me.LayoutControlItem3.Text = "LayoutControlItem3"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextToControlDistance = 0
        Me.LayoutControlItem3.TextVisible = False
        '
        'tabFileViewer
        '
        Me.tabFileViewer.CustomizationFormText = "File Viewer"
        Me.tabFileViewer.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.spltCntnrFileVieweritem})
        Me.tabFileViewer.Location = New System.Drawing.Point(0, 0)
        Me.tabFileViewer.Name = "tabFileViewer"
        Me.tabFileViewer.OptionsItemText.TextToControlDistance = 5
        Me.tabFileViewer.Size = New System.Drawing.Size(844, 471)
        Me.tabFileViewer.Text = "File Viewer"
        '
        'spltCntnrFileVieweritem
        '
        Me.spltCntnrFileVieweritem.Control = Me.spltCntnrFileViewer
        Me.spltCntnrFileVieweritem.CustomizationFormText = "spltCntnrFileVieweritem"
        Me.spltCntnrFileVieweritem.Location = New System.Drawing.Point(0, 0)
        Me.spltCntnrFileVieweritem.Name = "spltCntnrFileVieweritem"
        Me.spltCntnrFileVieweritem.Size = New System.Drawing.Size(844, 471)
        Me.spltCntnrFileVieweritem.Text = "spltCntnrFileVieweritem"
        Me.spltCntnrFileVieweritem.TextSize = New System.Drawing.Size(0, 0)
        Me.spltCntnrFileVieweritem.TextToControlDistance = 0
        Me.spltCntnrFileVieweritem.TextVisible = False
        '
        'DefaultLookAndFeel1
        '
        Me.DefaultLookAndFeel1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Style3D
        Me.DefaultLookAndFeel1.LookAndFeel.UseWindowsXPTheme = True
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.CustomizationFormText = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 0)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(10, 316)
        Me.EmptySpaceItem1.Text = "EmptySpaceItem1"
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlGroup8
        '
        Me.LayoutControlGroup8.CustomizationFormText = "LayoutControlGroup8"
        Me.LayoutControlGroup8.Location = New System.Drawing.Point(0, 90)
        Me.LayoutControlGroup8.Name = "LayoutControlGroup8"
        Me.LayoutControlGroup8.OptionsItemText.TextToControlDistance = 5
        Me.LayoutControlGroup8.Size = New System.Drawing.Size(548, 193)
        Me.LayoutControlGroup8.Text = "LayoutControlGroup8"
        '
        'AdvBandedGridView1
        '
        Me.AdvBandedGridView1.Name = "AdvBandedGridView1"
        Me.AdvBandedGridView1.VertScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'LayoutControlGroup4
        '
        Me.LayoutControlGroup4.CustomizationFormText = "Subscribed GOOSE"
        Me.LayoutControlGroup4.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup4.Name = "LayoutControlGroup5"
        Me.LayoutControlGroup4.OptionsItemText.TextToControlDistance = 5
        Me.LayoutControlGroup4.Size = New System.Drawing.Size(541, 327)
        Me.LayoutControlGroup4.Text = "Subscribed IED GOOSE"
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.uiSubnet
        Me.LayoutControlItem7.CustomizationFormText = "LayoutControlItem7"
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(514, 30)
        Me.LayoutControlItem7.Text = "LayoutControlItem7"
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(69, 13)
        Me.LayoutControlItem7.TextToControlDistance = 5
        '
        'SplitterItem3
        '
        Me.SplitterItem3.AllowHotTrack = True
        Me.SplitterItem3.CustomizationFormText = "SplitterItem1"
        Me.SplitterItem3.Location = New System.Drawing.Point(0, 191)
        Me.SplitterItem3.Name = "SplitterItem1"
        Me.SplitterItem3.Size = New System.Drawing.Size(538, 6)
        '
        'LayoutControlItem11
        '
        Me.LayoutControlItem11.Control = Me.dgvFCDA
        Me.LayoutControlItem11.CustomizationFormText = "Dataset Details"
        Me.LayoutControlItem11.Location = New System.Drawing.Point(0, 197)
        Me.LayoutControlItem11.Name = "lblDataSetDetails"
        Me.LayoutControlItem11.Size = New System.Drawing.Size(538, 305)
        Me.LayoutControlItem11.Text = "Dataset Details"
        Me.LayoutControlItem11.TextLocation = DevExpress.Utils.Locations.Left
        Me.LayoutControlItem11.TextSize = New System.Drawing.Size(73, 13)
        Me.LayoutControlItem11.TextToControlDistance = 5
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.CustomizationFormText = "Published GOOSE"
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem11, Me.SplitterItem3})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "tabPublishedIEDGoose"
        Me.LayoutControlGroup2.OptionsItemText.TextToControlDistance = 5
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(546, 337)
        Me.LayoutControlGroup2.Text = "Published IED GOOSE"
        '
        'cmWorkspaceCID
        '
        Me.cmWorkspaceCID.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.cmValidation), New DevExpress.XtraBars.LinkPersistInfo(Me.cmUpload), New DevExpress.XtraBars.LinkPersistInfo(Me.cmExport), New DevExpress.XtraBars.LinkPersistInfo(Me.cmSaveCIDTemplate), New DevExpress.XtraBars.LinkPersistInfo(Me.cmRemoveCID)})
        Me.cmWorkspaceCID.Manager = Me.uiBarManager
        Me.cmWorkspaceCID.Name = "cmWorkspaceCID"
        '
        'cmWorkspaceSCD
        '
        Me.cmWorkspaceSCD.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.cmRemoveSCD)})
        Me.cmWorkspaceSCD.Manager = Me.uiBarManager
        Me.cmWorkspaceSCD.Name = "cmWorkspaceSCD"
        '
        'cmTemplateCID
        '
        Me.cmTemplateCID.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.cmAddTemplateCIDToWorkspace), New DevExpress.XtraBars.LinkPersistInfo(Me.cmRemoveTemplateCID)})
        Me.cmTemplateCID.Manager = Me.uiBarManager
        Me.cmTemplateCID.Name = "cmTemplateCID"
        '
        'cmWorkspaceOther
        '
        Me.cmWorkspaceOther.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.cmAddSCLOther), New DevExpress.XtraBars.LinkPersistInfo(Me.cmWorkspaceRefresh)})
        Me.cmWorkspaceOther.Manager = Me.uiBarManager
        Me.cmWorkspaceOther.Name = "cmWorkspaceOther"
        '
        'cmTemplateOther
        '
        Me.cmTemplateOther.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.cmTemplateRefresh)})
        Me.cmTemplateOther.Manager = Me.uiBarManager
        Me.cmTemplateOther.Name = "cmTemplateOther"
        '
        'uiToolsAcceptedDevices
        '
        Me.uiToolsAcceptedDevices.Caption = "Accepted Devices"
        Me.uiToolsAcceptedDevices.Id = 82
        Me.uiToolsAcceptedDevices.Name = "uiToolsAcceptedDevices"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1078, 709)
        Me.Controls.Add(Me.Form61850ConvertedLayout)
        Me.Controls.Add(Me.uiStatusPanel)
        Me.Controls.Add(Me.uiWorkSpacePanel)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.KeyPreview = True
        Me.Name = "MainForm"
        Me.Text = "BEST61850™"
        CType(Me.uiBarManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarAndDockingController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiDockManager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uiWorkSpacePanel.ResumeLayout(False)
        Me.DockPanel2_Container.ResumeLayout(False)
        CType(Me.spltCntnrWorkSpace, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltCntnrWorkSpace.ResumeLayout(False)
        CType(Me.tabWorkSpace, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabWorkSpace.ResumeLayout(False)
        Me.pgWorkSpace.ResumeLayout(False)
        CType(Me.uiWorkSpaceTreeList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiLedImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpTemplates, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTemplates.ResumeLayout(False)
        CType(Me.uiTemplatesTreeList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uiStatusPanel.ResumeLayout(False)
        Me.DockPanel1_Container.ResumeLayout(False)
        CType(Me.tabEvents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabEvents.ResumeLayout(False)
        Me.pgLog.ResumeLayout(False)
        Me.pgDev.ResumeLayout(False)
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmDevLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spltCntnrFileViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltCntnrFileViewer.ResumeLayout(False)
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        CType(Me.tlstXmlFileView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pcFileViewerNodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pcFileViewerNodes.ResumeLayout(False)
        CType(Me.PanelControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl4.ResumeLayout(False)
        CType(Me.dgvAttributes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvAttributes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pcFileViewerAttributes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pcFileViewerAttributes.ResumeLayout(False)
        CType(Me.Form61850ConvertedLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Form61850ConvertedLayout.ResumeLayout(False)
        Me.pnlEditDeadbands.ResumeLayout(False)
        CType(Me.dgvDeadbandDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvDeadbandDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvLNwithDeadbands, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvLNwithDeadbands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAddRemoveReportControl.ResumeLayout(False)
        Me.pnlAddRemoveReportControl.PerformLayout()
        CType(Me.dgvReportControls, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvReportControls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAddRemoveSubcribedGoose.ResumeLayout(False)
        Me.pnlAddRemoveSubcribedGoose.PerformLayout()
        CType(Me.dgvDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvDataset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlModifyPublishedGoose.ResumeLayout(False)
        Me.pnlModifyPublishedGoose.PerformLayout()
        CType(Me.dgvDatasetDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvDatasetDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvFCDA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvFCDA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcgDeviceInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.lcgDeviceInfo.ResumeLayout(False)
        CType(Me.uiConfigRev.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiSubnet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiGateway.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiIPAddress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiIEDType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiIEDDesc.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiIEDModelNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiIEDManufacturer.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiIEDName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiIEDApplicationVersion.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoManufacturer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoModelNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uiNetworkGB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoDefaultGateway, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoSubnetMask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoIPAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoApplicationVersion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciDeviceInfoConfigRev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvSubscribedGooseSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvSubscribedGooseSourceView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlAddRemoveDataset.ResumeLayout(False)
        Me.pnlAddRemoveDataset.PerformLayout()
        CType(Me.dgvSubscribedGooseDestination, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvSubscribedGooseDestinationView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvPublishedGoose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvPublishedGoose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabIEDInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabDeviceInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcDeviceInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcDeviceInfoIEDProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcFCDA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcAddRemoveDataset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabPublishedIEDGoose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcDatasetDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcPublishedGoose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcAddRemovePublishedGoose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabSubscribedIEDGoose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcSubscribedSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcSubscribedMappedTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitterItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcAddRemoveSubscribedGoose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabReportControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcAddRemoveReportControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabDeadbands, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lcDeadbandDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabFileViewer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spltCntnrFileVieweritem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdvBandedGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitterItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmWorkspaceCID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmWorkspaceSCD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmTemplateCID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmWorkspaceOther, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmTemplateOther, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
