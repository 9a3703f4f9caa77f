Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents uiIEDManufacturer As DevExpress.XtraEditors.TextEdit
    Friend WithEvents uiIEDName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lciDeviceInfoName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciDeviceInfoManufacturer As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents uiIEDDesc As DevExpress.XtraEditors.TextEdit
    Friend WithEvents uiIEDModelNumber As DevExpress.XtraEditors.TextEdit
    Friend WithEvents uiIEDType As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lciDeviceInfoDescription As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciDeviceInfoModelNumber As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lciDeviceInfoType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup8 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents uiIPAddress As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lciDeviceInfoIPAddress As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents uiGateway As DevExpress.XtraEditors.TextEdit
    Friend WithEvents uiNetworkGB As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents lciDeviceInfoDefaultGateway As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents uiWorkSpaceTreeList As DevExpress.XtraTreeList.TreeList
    Friend WithEvents tabPublishedIEDGoose As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents AdvBandedGridView1 As DevExpress.XtraGrid.Views.BandedGrid.AdvBandedGridView
    Friend WithEvents LayoutControlGroup4 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents dgvPublishedGoose As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvPublishedGoose As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents dgvSubscribedGooseSource As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvSubscribedGooseSourceView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents tabSubscribedIEDGoose As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents tlstXmlFileView As DevExpress.XtraTreeList.TreeList
    Friend WithEvents SplitterControlLeftSide As DevExpress.XtraEditors.SplitterControl
    Friend WithEvents pcFileViewerNodes As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SplitterControlRightSide As DevExpress.XtraEditors.SplitterControl
    Friend WithEvents pcFileViewerAttributes As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelControl4 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblFileViewerNodes As System.Windows.Forms.Label
    Friend WithEvents lblFileViewerAttributes As System.Windows.Forms.Label
    Friend WithEvents colName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents dgvAttributes As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvAttributes As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colAttributes As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents IsBaslerIED As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents txtDev As System.Windows.Forms.RichTextBox
End Class
