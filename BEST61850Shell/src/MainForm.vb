' Declares the form's fields: a read-only controller reference, two Boolean flags, a set of
' excluded characters, and DevExpress grid, layout and menu controls.
Imports Basler.BESTCOMS.CustomControls
Imports Basler.DeviceCommunication

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Eight characters kept in one string: hyphen, dollar sign, space, slash, period, equals and
    ''' both angle brackets.
    ''' </summary>
    Private Const INVALIDIEDNAMECHARACERS As String = "-$ /.=<>"


#Region "Locals"

#Region "Objects"

    ''' <summary>
    ''' ReadOnly means this can be assigned only here or in a constructor, so the reference stays
    ''' fixed for the form's lifetime.
    ''' </summary>
    Private ReadOnly _controller As MainFormController

#End Region

#Region "Fields"

    ''' <summary>
    ''' Visual Basic initialises Boolean fields to False, so both flags start False.
    ''' </summary>
    Private _updateIEDProperties As Boolean

    Private _gettingWorkspaceFocus As Boolean

#End Region


#End Region

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, and assigning a new instance moves
    ''' those handlers to it.
    ''' </summary>
    Friend WithEvents gvDeadbandDetails As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents dgvLNwithDeadbands As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvLNwithDeadbands As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents lcDeadbandDetails As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents uiToolsMenu As DevExpress.XtraBars.BarSubItem
    Friend WithEvents uiCompareFiles As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents uiToolsEventLogSubItem As DevExpress.XtraBars.BarSubItem
    Friend WithEvents uiToolsViewEventLog As DevExpress.XtraBars.BarCheckItem
    Friend WithEvents uiToolsAcceptedDevices As DevExpress.XtraBars.BarButtonItem

End Class
