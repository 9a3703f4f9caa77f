' Wires the main window's tree lists, menus, drag-and-drop and IED property editors to a
' MainFormController, which does the actual workspace, template and SCL work. Most handlers read
' the focused node of the workspace or templates tree and pass it to the controller. The form
' itself keeps only small pieces of edit state: the old template cell name, the IED-property dirty
' flag, the focus re-entry flag and the saved log RTF. Focus changes in either tree rebuild the
' controller's CurrentlyDisplayedTreeNode and refresh the IED info panel, and the IED editors then
' write changes back through the controller. Drag-and-drop between the two trees is decided by
' text payloads that start with the controller's DragGUID followed by a kind tag such as
' BaslerTemplate: or UserTemplate:.
Imports DevExpress.Utils
Imports System.IO
Imports Basler.BESTCOMS.CustomControls
Imports DevExpress.XtraTreeList
Imports Basler.BESTCOMS
Imports DevExpress.XtraTreeList.Nodes
Imports System.Collections.ObjectModel
Imports Basler.TracerX
Imports DevExpress.XtraBars.Docking
Imports System.Threading
Imports DevExpress.XtraLayout
Imports DevExpress.XtraBars
Imports Basler.BEST61850.Logic
Imports Basler.BEST61850.Logic61850Toolkit
Imports Basler.Utilities
Imports DevExpress.XtraEditors
Imports Basler.BESTCOMS.Communications
Imports DevExpress.LookAndFeel.Helpers
Imports Basler.BEST61850.Interface
Imports System.ComponentModel


Partial Public Class MainForm
    Inherits Form

#Region " Member Variables "


    ''' <summary>
    ''' Named logger for this form; here it only traces the updater setup in MainForm_Shown.
    ''' </summary>
    ReadOnly log As Logger = Logger.GetLogger("BEST61850Shell.MainForm")
    ' Rich text to hold the log text for MTE log.
    Private _logRtfText As String = ""
    ''' <summary>
    ''' Name of the template node being renamed. It is captured on the first CellValueChanging of an
    ''' edit and used by CellValueChanged to restore or rename. An empty value means no edit is in
    ''' progress, so it must be cleared after every change.
    ''' </summary>
    Private _oldEditValue As String = String.Empty

    'This is to define which character is not allowed in IED Name
    'Please note - if space is added in the group of invalid character and the user changes IED name, the whole IED name will be erased from the treelist and textbox,
    'but the item itself will be present in the Substation tab, even if opetated on pane displayed. To remove it, the check and modify for editbox has to be moved. 
#End Region

#Region " Properties "
    ' Event log viewer window.
    Private WithEvents _eventViewer As EventLogView


    ' Program version.
    Public Shared Property Version() As String
        Get
            ' The version is stored on the shared App instance, so every caller of this shared
            ' property reads and writes the same value.
            Return App.Instance.ProgramVersion
        End Get
        Set(ByVal value As String)
            App.Instance.ProgramVersion = value
        End Set
    End Property

#End Region

#Region " Constructors "
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Icon = ResourceUtilities.GetEmbeddedIcon("BaslerIcon_2013.ico")
        ' The controller is created only after InitializeComponent, so events raised during
        ' designer setup find _controller Nothing; the view and docking handlers below check for
        ' that.
        _controller = New MainFormController(Me)

        ' Appending text raises TextChanged, which also seeds _logRtfText with the welcome line.
        txtLog.AppendText("Welcome to BEST61850")

        ' The form always starts with a fresh workspace; a workspace named on the command line is
        ' opened over it later by ProcessCommandLine.
        _controller.CreateNewWorkspace(True)
    End Sub
#End Region


#Region " Initialization "

    ''' <summary>
    ''' Fills the attributes grid for the node focused in the XML file view. With no focused node
    ''' the grid is unbound and the controller is not called.
    ''' </summary>
    Public Sub PopulateNodeAttributes()

        Dim currentNode As TreeListNode = tlstXmlFileView.FocusedNode

        If currentNode Is Nothing Then
            dgvAttributes.DataSource = Nothing
            Exit Sub
        End If

        _controller.PopulateNodeAttributes(currentNode)

    End Sub

    ' Handles any command line arguments and opens them into the workspace.
    Public Sub ProcessCommandLine(ByVal args As ReadOnlyCollection(Of String))
        ' Only the f switch is read; its value is the workspace path handed to the controller.
        Dim cmd As CommandLineParser = New CommandLineParser(args)
        ' Any failure while opening the command-line workspace is caught and dropped, so start-up
        ' continues with the workspace created in the constructor.
        Try

            If Not cmd("f") Is Nothing Then
                _controller.OpenWorkspace(cmd("f"), True)
            End If

        Catch ex As Exception

        End Try

    End Sub


#End Region
#Region " IED Node View Related Methods "

#End Region
#Region " Menu Item Actions "

#Region " DockingPanel Visibility "

    ' Handler when a View menu item is checked or unchecked:
    Private Sub uiViews_CheckedChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles uiViewWorkSpace.CheckedChanged, _
   uiViewStatus.CheckedChanged
        ' The item name tells the controller which docking panel to show or hide; one handler
        ' serves both the workspace and status view items.
        Dim name As String = e.Item.Name
        If _controller IsNot Nothing Then

            _controller.ViewsCheckedChanged(name)

        End If

    End Sub

    ' Handlers for when a docking panel is docked or floated:
    Private Sub PanelChangedState(ByVal sender As Object, ByVal e As VisibilityChangedEventArgs) Handles uiDockManager.VisibilityChanged
        Dim state As DockVisibility = e.Visibility
        Dim name As String = e.Panel.Name

        ' The check covers visibility events raised while the form is still being built, before
        ' the controller exists.
        If _controller IsNot Nothing Then
            _controller.PanelStateChanged(name, state)
        End If

    End Sub
#End Region


#End Region


#Region " Device TreeListNode Drag and Drop "

#Region " Drag and Drop "

    ''' <summary>
    ''' Drag image index 0 shows the plus icon and -1 shows none. Only nodes whose parent has Id 0
    ''' can show the plus. Even then an SCDBaslerICDWorkspace payload hides it, matching DragOver,
    ''' which gives that payload no drop effect.
    ''' </summary>
    Private Sub uiWorkSpaceTreeList_CalcNodeDragImageIndex(ByVal sender As Object, ByVal e As CalcNodeDragImageIndexEventArgs) Handles uiWorkSpaceTreeList.CalcNodeDragImageIndex
        'Show a validation icon while dragging
        If e.Node.ParentNode IsNot Nothing AndAlso e.Node.ParentNode.Id = 0 Then

            'The + icon
            e.ImageIndex = 0

            ' AndAlso keeps GetData from being called when no text is present.
            If e.DragArgs.Data.GetDataPresent(DataFormats.Text) AndAlso e.DragArgs.Data.GetData(DataFormats.Text).ToString.StartsWith(String.Format("{0}SCDBaslerICDWorkspace:", _controller.DragGUID)) Then
                e.ImageIndex = -1
            End If

        Else
            e.ImageIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Same scheme for the templates tree, keyed to parent Id 1. The plus is hidden for
    ''' BaslerTemplate, SCDHeaderWorkspace and NonBaslerICDWorkspace payloads, none of which
    ''' uiTemplatesTreeList_DragOver gives a copy or move effect.
    ''' </summary>
    Private Sub uiTemplatesTreeList_CalcNodeDragImageIndex(ByVal sender As Object, ByVal e As CalcNodeDragImageIndexEventArgs) Handles uiTemplatesTreeList.CalcNodeDragImageIndex
        'Show a validation icon while dragging
        If e.Node.ParentNode IsNot Nothing AndAlso e.Node.ParentNode.Id = 1 Then

            'The + icon
            e.ImageIndex = 0

            If (e.DragArgs.Data.GetDataPresent(DataFormats.Text)) Then
                Dim data As String = e.DragArgs.Data.GetData(DataFormats.Text).ToString
                If data.StartsWith(String.Format("{0}BaslerTemplate:", _controller.DragGUID)) OrElse _
                    data.StartsWith(String.Format("{0}SCDHeaderWorkspace:", _controller.DragGUID)) OrElse _
                    data.StartsWith(String.Format("{0}NonBaslerICDWorkspace:", _controller.DragGUID)) Then
                    e.ImageIndex = -1
                End If
            End If
        Else
            e.ImageIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Sets the drop effect from the node under the cursor and the payload tag. Drops are allowed
    ''' only onto empty space or onto nodes whose parent has Id 0; root-level nodes and nodes under
    ''' any other parent are refused. Basler and user templates are copied in, and the three
    ''' workspace item tags are moved. SCDBaslerICDWorkspace is refused. A payload with no known tag
    ''' leaves Effect as it was.
    ''' </summary>
    Private Sub uiWorkSpaceTreeList_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles uiWorkSpaceTreeList.DragOver
        If (e.Data.GetDataPresent(DataFormats.Text)) Then

            'Cast as a string
            Dim data As String = e.Data.GetData(DataFormats.Text).ToString

            ' Retrieve the source client  
            Dim workspaceTreeList As TreeList = CType(sender, TreeList)
            ' DragEventArgs carries screen coordinates, so they are converted to the tree's client
            ' area before hit testing.
            Dim targetPoint As Point = workspaceTreeList.PointToClient(New Point(e.X, e.Y))
            ' The row is then found from the hit point's Y by integer division by the row height,
            ' counted from the top visible node. For example, TopVisibleNodeIndex 5, Y 47 and
            ' RowHeight 18 give 47 \ 18 = 2, so the visible index is 7. When no node is found
            ' there, the drop counts as onto empty space.
            Dim hitInfo As TreeListHitInfo = workspaceTreeList.CalcHitInfo(targetPoint)

            ' Get the node under the mouse cursor and check its depth level  
            Dim node As TreeListNode = workspaceTreeList.GetNodeByVisibleIndex(workspaceTreeList.TopVisibleNodeIndex + hitInfo.MousePoint.Y \ workspaceTreeList.ViewInfo.RowHeight)
            Dim canDrop As Boolean

            ' If the mouse is not hovering over a node  
            If node Is Nothing Then
                canDrop = True
            ElseIf node.Level = 0 Then
                'Do not allow drop
                canDrop = False
            ElseIf node.ParentNode IsNot Nothing AndAlso node.ParentNode.Id <> 0 Then
                'Do not allow drop
                canDrop = False
            Else
                canDrop = True
            End If

            If canDrop Then
                If data.StartsWith(String.Format("{0}BaslerTemplate:", _controller.DragGUID)) OrElse _
                    data.StartsWith(String.Format("{0}UserTemplate:", _controller.DragGUID)) Then
                    'If we have data (templates) being dragged over
                    'Do copy
                    e.Effect = DragDropEffects.Copy
                ElseIf data.StartsWith(String.Format("{0}BaslerICDWorkspace:", _controller.DragGUID)) OrElse _
                    data.StartsWith(String.Format("{0}SCDHeaderWorkspace:", _controller.DragGUID)) OrElse _
                    data.StartsWith(String.Format("{0}NonBaslerICDWorkspace:", _controller.DragGUID)) Then
                    'If we have nodes being dragged over
                    'Do move
                    e.Effect = DragDropEffects.Move
                ElseIf data.StartsWith(String.Format("{0}SCDBaslerICDWorkspace:", _controller.DragGUID)) Then
                    'No CID templates should be dragged (copied or moved) to the workspace
                    e.Effect = DragDropEffects.None
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub uiWorkSpaceTreeList_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles uiWorkSpaceTreeList.DragDrop
        ' DragOver sets Copy only for template payloads; the SCDBaslerICDWorkspace check here is a
        ' second guard that turns such a drop into a no-op.
        If e.Effect = DragDropEffects.Copy Then
            If e.Data.GetData(DataFormats.Text).ToString.StartsWith(String.Format("{0}SCDBaslerICDWorkspace:", _controller.DragGUID)) Then
                e.Effect = DragDropEffects.None
            Else
                _controller.CopyTemplateToWorkspace(sender, e)
            End If
        ElseIf e.Effect = DragDropEffects.Move Then
            ' Move covers workspace payloads; the controller repositions the node using the same
            ' sender and event data.
            _controller.MoveWorkspaceNode(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Templates tree drop rules. Basler templates can never be dropped here. Otherwise the node
    ''' test mirrors the workspace one, but against parent Id 1. User templates are moved within the
    ''' list, and BaslerICDWorkspace and SCDBaslerICDWorkspace payloads are copied in. Other tags
    ''' leave Effect as it was.
    ''' </summary>
    Private Sub uiTemplatesTreeList_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles uiTemplatesTreeList.DragOver
        If (e.Data.GetDataPresent(DataFormats.Text)) Then

            'Cast as a string
            Dim data As String = e.Data.GetData(DataFormats.Text).ToString

            ' Retrieve the source client  
            Dim templatesTreeList As TreeList = CType(sender, TreeList)
            Dim targetPoint As Point = templatesTreeList.PointToClient(New Point(e.X, e.Y))
            ' Same row-from-Y calculation as in the workspace DragOver.
            Dim hitInfo As TreeListHitInfo = templatesTreeList.CalcHitInfo(targetPoint)

            ' Get the node under the mouse cursor and check its depth level  
            Dim node As TreeListNode = templatesTreeList.GetNodeByVisibleIndex(templatesTreeList.TopVisibleNodeIndex + hitInfo.MousePoint.Y \ templatesTreeList.ViewInfo.RowHeight)
            Dim canDrop As Boolean

            ' This test runs before the node checks, so a Basler template is refused even over
            ' empty space.
            If data.StartsWith(String.Format("{0}BaslerTemplate:", _controller.DragGUID)) Then
                canDrop = False
            ElseIf node Is Nothing Then
                ' The mouse is not hovering over a node
                canDrop = True
            ElseIf node.Level = 0 Then
                'Do not allow drop
                canDrop = False
            ElseIf node.ParentNode IsNot Nothing AndAlso node.ParentNode.Id <> 1 Then
                'Do not allow drop
                canDrop = False
            Else
                canDrop = True
            End If

            If canDrop Then
                If data.StartsWith(String.Format("{0}UserTemplate:", _controller.DragGUID)) Then
                    'If we have templates being dragged over
                    ' Triggers the MoveTemplateNode() method.
                    e.Effect = DragDropEffects.Move
                ElseIf data.StartsWith(String.Format("{0}BaslerICDWorkspace:", _controller.DragGUID)) OrElse _
                    data.StartsWith(String.Format("{0}SCDBaslerICDWorkspace:", _controller.DragGUID)) Then
                    'If we have nodes being dragged over
                    'Do copy
                    e.Effect = DragDropEffects.Copy
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub uiTemplatesTreeList_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles uiTemplatesTreeList.DragDrop

        ' Copy means a workspace ICD is saved as a template. Any other effect that reaches the
        ' drop is treated as a template move.
        If e.Effect = DragDropEffects.Copy Then
            _controller.SaveTemplate(sender, e)
        Else
            _controller.MoveTemplateNode(sender, e)
        End If

    End Sub

    Private Sub uiWorkspaceTreeList_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles uiWorkSpaceTreeList.MouseDown
        ' Raw mouse events from both trees are forwarded so the controller can track presses and
        ' movement; the drag payloads checked above all carry the controller's DragGUID prefix.
        _controller.WorkspaceMouseDown(e)
    End Sub

    Private Sub uiWorkspaceTreeList_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles uiWorkSpaceTreeList.MouseMove
        _controller.WorkspaceMouseMove(e)
    End Sub

    Private Sub uiTemplatesTreeList_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles uiTemplatesTreeList.MouseDown
        _controller.TemplatesMouseDown(e)
    End Sub

    Private Sub uiTemplatesTreeList_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles uiTemplatesTreeList.MouseMove
        _controller.TemplatesMouseMove(e)
    End Sub


#End Region
#Region " Toolbar / Button Bar "


#End Region
#End Region
    ''' <summary>
    ''' Pressing the status caption with Ctrl and Shift held and both left and right buttons down
    ''' starts a copy drag of the text Test. From then on tabEvents accepts drops, which its
    ''' DragEnter and DragDrop handlers filter by key state.
    ''' </summary>
    Private Sub barFileStatus_ItemPress(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barFileStatus.ItemPress
        If tabEvents.AllowDrop = False Then
            tabEvents.AllowDrop = True
        End If
        If ModifierKeys = (Keys.Control Or Keys.Shift) AndAlso MouseButtons = (MouseButtons.Left Or MouseButtons.Right) Then
            DoDragDrop("Test", DragDropEffects.Copy)
        End If

    End Sub

    Private Sub tabEvents_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles tabEvents.DragDrop

        ' When every bit of the mask 12 is set in the key state at drop time, the dev page is
        ' shown and the controller enters dev mode; any other drop does nothing.
        If (e.KeyState And 12) = 12 Then
            pgDev.PageVisible = True
            _controller.InDevMode = True
            Exit Sub
        End If

    End Sub


    Private Sub tabEvents_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles tabEvents.DragEnter
        ' The copy effect is granted only when all bits of the mask 14 are set in the key state.
        If (e.KeyState And 14) = 14 Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub


    ''' <summary>
    ''' Validate checks the control that last lost focus, such as the IED name box. If its
    ''' Validating handler cancels, the open menu is closed, so no menu command runs on an edit that
    ''' was not accepted.
    ''' </summary>
    Private Sub MenuTopItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles _
        uiFileMenu.ItemClick, _
        uiViewMenu.ItemClick, _
        uiCommMenu.ItemClick, _
        uiHelp.ItemClick


        If Not Validate() Then
            'cancel action if validation failed. 
            uiBarManager.CloseMenus()
        End If
    End Sub

    ''' <summary>
    ''' ItemPress gets the same check as ItemClick, so neither route opens a menu past a failed
    ''' validation.
    ''' </summary>
    Private Sub MenuTopItem_ItemPress(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles _
        uiFileMenu.ItemPress, _
        uiViewMenu.ItemPress, _
        uiCommMenu.ItemPress, _
        uiHelp.ItemPress

        If Not Validate() Then
            'cancel action if validation failed. 
            uiBarManager.CloseMenus()
        End If
    End Sub


#Region " Tree View (Left Hand Bar) Contents "

    ''' <summary>
    ''' Save and Save As share one controller call and differ only in the flag passed.
    ''' </summary>
    Private Sub mnuSaveWorkSpace_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSaveWorkspace.ItemClick
        _controller.SaveWorkspace(False)
    End Sub


    Private Sub mnuSaveAs_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuSaveAs.ItemClick
        _controller.SaveWorkspace(True)
    End Sub

    Private Sub mnuOpenWorkSpace_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuOpenWorkspace.ItemClick

        _controller.OpenWorkspaceDialog()

    End Sub

    Private Sub mnuNewWorkSpace_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles mnuNewWorkspace.ItemClick
        _controller.CreateNewWorkspace(True)
    End Sub

    Private Sub barOpenSCL_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barOpenSCL.ItemClick
        ' OpenSCL returns Nothing when nothing was added. Otherwise the tree is expanded so the
        ' new node is visible, then the node is focused. Focusing raises FocusedNodeChanged, which
        ' refreshes the IED panel through GetWorkspaceFocus.
        Dim addedNode As TreeListNode = _controller.OpenSCL()

        If addedNode IsNot Nothing Then
            uiWorkSpaceTreeList.ExpandAll()
            uiWorkSpaceTreeList.FocusedNode = addedNode
        End If
    End Sub

    ''' <summary>
    ''' Me.Close sends exit through MainForm_FormClosing, so the unsaved-workspace check runs just
    ''' as when the window is closed.
    ''' </summary>
    Private Sub barExit_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barExit.ItemClick

        'need to go nicely through the shutdown process to prevent the application from trying to process win shutdown.
        'this prevents the VB and Windows messages fighting over the shutdown process causing a timeout and delayed shutdown.
        Me.Close()
    End Sub

    Private Sub uiDefaultLayout_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles uiDefaultLayout.ItemClick
        ' Restores the default layout.
        _controller.DefaultLayout()
    End Sub

    Private Sub uiDownloadCID_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles uiDownloadCID.ItemClick
        ' A failed download yields Nothing, and AddBaslerCID can also return Nothing. In either
        ' case the later steps are skipped and the tree is left untouched.
        Dim downloadedScl As Basler.BEST61850.Logic.SCL = _controller.DownloadCID()
        Dim node As TreeListNode = Nothing

        If downloadedScl IsNot Nothing Then
            node = _controller.AddBaslerCID(downloadedScl, Nothing, True)
        End If

        If node IsNot Nothing Then
            uiWorkSpaceTreeList.ExpandAll()
            uiWorkSpaceTreeList.FocusedNode = node
        End If
    End Sub
#End Region
    Private Sub uiCompareFiles_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles uiCompareFiles.ItemClick
        _controller.ShowFileCompare()
    End Sub

#Region " Help Menu Bar Buttons "
    Private Sub CheckUpdates_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barCheckUpdates.ItemClick, uiInternalUpdateAvailable.ItemClick
        ' Shared by the Help menu item and the internal-update item that InternalUpdateFound makes
        ' visible.
        Basler.SparkleDotNET.SUUpdater.SharedUpdater().CheckForUpdates()
    End Sub

    Private Sub barCheckUpdatesSettings_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barCheckUpdateSettings.ItemClick
        Basler.SparkleDotNET.SUUpdater.SharedUpdater().UpdateUserSettings()
    End Sub


    ''' <summary>
    ''' Shows the About view.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BarAbout_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles barAbout.ItemClick
        _controller.OpenAboutView()
    End Sub
#End Region

#Region " Left Hand Bar Context Menus "

    ' Event handler for the SCL's Workspace Refresh context menu item.
    Private Sub cmWorkspaceRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmWorkspaceRefresh.ItemClick
        _controller.RefreshWorkspaceNodes()
    End Sub

#End Region
#Region " Event Log "
    ''' <summary>
    ''' Checking opens a new 800 by 600 event log window and subscribes to its FormClosed event.
    ''' Unchecking tears the window down through CloseEventViewer.
    ''' </summary>
    Private Sub uiToolsViewEventLog_CheckedChanged(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles uiToolsViewEventLog.CheckedChanged

        If uiToolsViewEventLog.Checked Then
            _eventViewer = New EventLogView With {.Size = New Size(800, 600)}
            AddHandler _eventViewer.FormClosed, AddressOf EventViewer_Closed
            _eventViewer.Show()
        Else
            CloseEventViewer()
        End If

    End Sub

#End Region
#Region " Other "

    ''' <summary>
    ''' Modal view of acceptable devices.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub uiToolsAcceptedDevices_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles uiToolsAcceptedDevices.ItemClick
        ' Using disposes the modal dialog once ShowDialog returns.
        Using dialog As New AcceptedDevices
            dialog.ShowDialog()
        End Using
    End Sub

#Region " EventViewer Related Methods "

    ''' <summary>
    ''' The FormClosed handler is removed before Close. Without that, closing from the menu would
    ''' re-enter EventViewer_Closed and click the menu item again. The form is then disposed and the
    ''' field cleared, so the next check creates a fresh window.
    ''' </summary>
    Private Sub CloseEventViewer()

        If _eventViewer IsNot Nothing Then
            RemoveHandler _eventViewer.FormClosed, AddressOf EventViewer_Closed
            _eventViewer.Close()
            _eventViewer.Dispose()
            _eventViewer = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Runs when the user closes the viewer window itself. Clicking the menu item in code unchecks
    ''' it, and its CheckedChanged then calls CloseEventViewer to release the form.
    ''' </summary>
    Private Sub EventViewer_Closed(ByVal sender As Object, ByVal e As FormClosedEventArgs)

        ' Trigger View EventLog Menu button.
        uiToolsViewEventLog.PerformClick()

    End Sub

#End Region

#End Region


#Region " Context Menu Actions "
#Region " Workspace Context Menu Actions "

    Private Sub uiWorkSpaceTreeList_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles uiWorkSpaceTreeList.MouseClick
        _controller.WorkspaceMouseClick(e)
    End Sub

    Private Sub uiTemplatesTreeList_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles uiTemplatesTreeList.MouseClick
        _controller.TemplateMouseClick(e)
    End Sub

    Private Sub uiTemplatesTreeList_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles uiTemplatesTreeList.MouseDoubleClick

        _controller.TemplateMouseDoubleClick(e)

    End Sub

    Private Sub cmValidation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmValidation.ItemClick
        ' Validation, export, upload and removal all act on the workspace tree's focused node.
        _controller.ValidateCurrentNode(uiWorkSpaceTreeList.FocusedNode)
    End Sub


    Private Sub cmAddSCL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmAddSCLOther.ItemClick
        Dim addedNode As TreeListNode = _controller.OpenSCL()

        If addedNode IsNot Nothing Then
            uiWorkSpaceTreeList.ExpandAll()
            uiWorkSpaceTreeList.FocusedNode = addedNode
        End If
    End Sub

    Private Sub cmExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmExport.ItemClick
        ' Export always passes the node as a Basler ICD instance.
        _controller.ExportCurrentNode(uiWorkSpaceTreeList.FocusedNode, SCLManager.IEDType.BaslerICD, SCLManager.TemplateType.Instance)
    End Sub

    Private Sub cmUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmUpload.ItemClick
        _controller.ValidateThenUploadCurrentNode(uiWorkSpaceTreeList.FocusedNode)
    End Sub


    Private Sub cmRemoveCID_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmRemoveCID.ItemClick
        _controller.RemoveWorkspaceCID(uiWorkSpaceTreeList.FocusedNode, True)
    End Sub

    Private Sub cmRemoveSCD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmRemoveSCD.ItemClick
        _controller.RemoveWorkspaceSCD(uiWorkSpaceTreeList.FocusedNode, True)
    End Sub

#End Region


#Region " Template Context Menu Actions "

    ' Deletes a cid file from the template list.
    Private Sub cmRemoveTemplateCID_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmRemoveTemplateCID.ItemClick
        _controller.RemoveTemplateCID(uiTemplatesTreeList.FocusedNode)
    End Sub

    ' Saves a template into the template folder.
    Private Sub cmSaveCIDTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmSaveCIDTemplate.ItemClick
        ' The value -1 marks no position. If the controller sets index, the returned template node
        ' is moved to that slot in the templates tree; otherwise the tree's order is left alone.
        Dim index As Integer = -1
        Dim templateNode As TreeListNode = _controller.SaveCIDTemplate(uiWorkSpaceTreeList.FocusedNode, index)

        If index <> -1 Then
            uiTemplatesTreeList.SetNodeIndex(templateNode, index)
        End If

    End Sub

    Private Sub cmTemplateRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmTemplateRefresh.ItemClick
        _controller.RefreshTemplateNodes()
    End Sub

    Private Sub cmAddTemplateCIDToWorkspace_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmAddTemplateCIDToWorkspace.ItemClick

        ' Copy the selected CID to the workspace
        Dim workspaceCID As TreeListNode = _controller.CopyCIDTemplateToWorkspace(uiTemplatesTreeList.FocusedNode)

        ' Focusing the copied node raises FocusedNodeChanged, so GetWorkspaceFocus switches the
        ' IED panel to it.
        If (Not workspaceCID Is Nothing) Then
            uiWorkSpaceTreeList.FocusedNode = workspaceCID
        End If

    End Sub

#End Region

#End Region

#Region " Controller Status Updates From Tree List Focus "

    ''' <summary>
    ''' Both a focus change and the tree gaining focus refresh the display, so clicking back into
    ''' the tree re-shows its node even when the focused node has not changed.
    ''' </summary>
    Private Sub uiWorkspaceTreeList_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles uiWorkSpaceTreeList.FocusedNodeChanged
        GetWorkspaceFocus()
    End Sub

    Private Sub uiWorkSpaceTreeList_GotFocus(sender As Object, e As EventArgs) Handles uiWorkSpaceTreeList.GotFocus
        GetWorkspaceFocus()
    End Sub

    ''' <summary>
    ''' Rebuilds CurrentlyDisplayedTreeNode and the IED panel from the workspace tree's focused
    ''' node. The node must also report Focused; otherwise only an empty SelectedTreeNode is set and
    ''' the panel is not repopulated.
    ''' </summary>
    Private Sub GetWorkspaceFocus()

        'Needed to prevent recusion between when the focus changes, this causes...
        'a call to PopulateIEDInfo() within this routine. 
        If _gettingWorkspaceFocus = True Then Exit Sub
        ' The flag blocks re-entry while PopulateIEDInfo runs and is cleared at the end of the
        ' method.
        _gettingWorkspaceFocus = True

        Dim selectedNode As TreeListNode = uiWorkSpaceTreeList.FocusedNode
        If selectedNode IsNot Nothing AndAlso selectedNode.Focused Then

            Dim deviceName As String = Nothing
            Dim scdName As String = Nothing
            ' Read-only starts True and is cleared for folders, for the root and for anything
            ' deeper than level 1. A leaf directly under the root, for example IED1, keeps
            ' read-only True, gets a device name and has no SCD. A leaf at level 2 under Sub1 gets
            ' scdName Sub1 and is editable.
            Dim [readOnly] As Boolean = True

            ' If this is not the root node
            If selectedNode.Level > 0 Then

                ' Set the device name if it's not a folder.
                If selectedNode.Nodes.Count > 0 Then
                    ' A node with children is a folder: it has no device name and is editable.
                    deviceName = Nothing
                    [readOnly] = False
                Else
                    deviceName = selectedNode.GetDisplayText(0)
                End If

                ' Find the name of the parent SCD file
                If selectedNode.ParentNode.Level <> 0 Then
                    ' The parent's column 0 holds the SCD name shown to the controller.
                    scdName = selectedNode.ParentNode.GetValue(0).ToString
                    [readOnly] = False
                End If

                ' Every workspace selection is recorded as a Basler ICD instance.
                Dim deviceNode As New MainFormController.SelectedTreeNode(selectedNode, SCLManager.IEDType.BaslerICD, SCLManager.TemplateType.Instance, [readOnly])

                _controller.CurrentlyDisplayedTreeNode = deviceNode

            Else
                [readOnly] = False
                ' The root gets an empty selection, yet PopulateIEDInfo still runs below with no
                ' device name.
                _controller.CurrentlyDisplayedTreeNode = New MainFormController.SelectedTreeNode()
            End If

            _controller.PopulateIEDInfo(deviceName, SCLManager.IEDType.BaslerICD, SCLManager.TemplateType.Instance, [readOnly], scdName)
            ' Folders and the root show nothing after the prefix.
            barFileStatus.Caption = $"Workspace: {deviceName}"

        Else
            _controller.CurrentlyDisplayedTreeNode = New MainFormController.SelectedTreeNode()
        End If

        _gettingWorkspaceFocus = False

    End Sub

    Private Sub uiTemplatesTreeList_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles uiTemplatesTreeList.FocusedNodeChanged
        ' While the workspace tree holds focus, focus moves inside the templates tree do not take
        ' over the panel. The templates tree's GotFocus still refreshes when the user clicks into
        ' it.
        If uiWorkSpaceTreeList.Focused Then Exit Sub
        GetTemplateFocus()
    End Sub

    Private Sub uiTemplatesTreeList_GotFocus(sender As Object, e As EventArgs) Handles uiTemplatesTreeList.GotFocus
        GetTemplateFocus()
    End Sub

    ''' <summary>
    ''' Template counterpart of GetWorkspaceFocus, without a re-entry guard. Every selection here is
    ''' typed as a Template IED and is editable.
    ''' </summary>
    Private Sub GetTemplateFocus()
        Dim selectedNode As TreeListNode = uiTemplatesTreeList.FocusedNode
        Dim deviceName As String = Nothing
        Dim scdName As String = Nothing
        Dim selectedTemplateType As SCLManager.TemplateType

        ' Column 4 of the node is read as a Boolean. When it is True, the node is handled like the
        ' root and gets an empty selection.
        If selectedNode IsNot Nothing AndAlso selectedNode.Focused Then

            ' If this is not the root node.
            'Name name check is a heavy call so only do this for second and lower levels
            If selectedNode.Level > 0 AndAlso Not CBool(selectedNode(4)) Then

                ' Set the device name if it's not a folder.
                If selectedNode.Nodes.Count > 0 Then
                    deviceName = Nothing
                Else
                    deviceName = selectedNode.GetDisplayText(0)
                End If

                ' Find the name of the parent SCD file
                If selectedNode.ParentNode.Level <> 0 Then
                    scdName = selectedNode.ParentNode.GetValue(0).ToString
                End If

                ' Set the template type based on the selected template folder.
                If selectedNode.ParentNode.Id = 0 Then
                    ' Under the folder with Id 0 the selection is a Template; under any other
                    ' parent it is an Instance. For the root or a column-4 node, the type keeps
                    ' its default value.
                    selectedTemplateType = SCLManager.TemplateType.Template
                Else
                    selectedTemplateType = SCLManager.TemplateType.Instance
                End If

                Dim deviceNode As New MainFormController.SelectedTreeNode(selectedNode, SCLManager.IEDType.Template, selectedTemplateType, False)

                _controller.CurrentlyDisplayedTreeNode = deviceNode
            Else
                _controller.CurrentlyDisplayedTreeNode = New MainFormController.SelectedTreeNode()
            End If

            ' PopulateIEDInfo runs even for the root, and readOnly is always False for templates.
            _controller.PopulateIEDInfo(deviceName, SCLManager.IEDType.Template, selectedTemplateType, False, scdName)
            barFileStatus.Caption = $"Template: {deviceName}"
        Else
            _controller.CurrentlyDisplayedTreeNode = New MainFormController.SelectedTreeNode()
        End If
    End Sub

#End Region

    Private Sub tlstXmlFileView_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles tlstXmlFileView.FocusedNodeChanged
        ' Keeps the attributes grid in step with the XML view's focused node.
        PopulateNodeAttributes()
    End Sub

    Private Sub tlstXmlFileView_KeyDown(sender As Object, e As KeyEventArgs) Handles tlstXmlFileView.KeyDown

        If e.KeyCode = Keys.Divide Then
            ' The divide key collapses the focused node's whole subtree. Handled stops the tree
            ' from also processing the key.
            CollaspeNodeAndChildren(tlstXmlFileView.FocusedNode)
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Collapses a Node and All Children of the Node
    ''' </summary>
    ''' <param name="node"></param>
    ''' <remarks></remarks>
    Private Sub CollaspeNodeAndChildren(node As TreeListNode)
        ' Each node is collapsed before its children are visited, and leaves end the recursion
        ' through HasChildren.
        node.Expanded = False
        If node.HasChildren Then
            For Each child As TreeListNode In node.Nodes
                CollaspeNodeAndChildren(child)
            Next
        End If
    End Sub


#Region " Right Hand Side View / Template Tree List Context Menu "

    Private Sub uiWorkSpaceTreeList_KeyUp(sender As Object, e As KeyEventArgs) Handles uiWorkSpaceTreeList.KeyUp
        ' Delete is handled on KeyUp and applied to the focused node; the controller performs the
        ' removal.
        If e.KeyCode = Keys.Delete Then
            _controller.RemoveWorkspaceNode(uiWorkSpaceTreeList.FocusedNode)
        End If
    End Sub

    Private Sub uiTemplatesTreeList_KeyUp(sender As Object, e As KeyEventArgs) Handles uiTemplatesTreeList.KeyUp
        If e.KeyCode = Keys.Delete Then
            _controller.RemoveTemplateNode(uiTemplatesTreeList.FocusedNode)
        End If
    End Sub

    Private Sub uiTemplatesTreeList_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles uiTemplatesTreeList.CellValueChanged

        Dim senderTreeList = TryCast(sender, TreeList)

        ' NodeAlreadyInList runs after the new value is already in the node. On a clash, the name
        ' captured in CellValueChanging is written back.
        If senderTreeList IsNot Nothing AndAlso _controller.NodeAlreadyInList(senderTreeList, e.Node, SCLManager.IEDType.Template) Then
            ' Node with same name already in the list
            e.Node.SetValue(0, _oldEditValue)
            _oldEditValue = String.Empty
            Exit Sub
        End If

        ' Only leaves below the root are renamed through the controller; folders and the root
        ' change in the tree only. The new name is read from EditingValue.
        If e.Node.Level <> 0 AndAlso e.Node.HasChildren = False Then
            ' Rename the node
            _controller.RenameTemplateCID(_oldEditValue, uiTemplatesTreeList.EditingValue.ToString())
        End If

        ' Cleared here so the next edit's first CellValueChanging captures a fresh original name.
        _oldEditValue = String.Empty

    End Sub

    Private Sub uiTemplatesTreeList_CellValueChanging(sender As Object, e As CellValueChangedEventArgs) Handles uiTemplatesTreeList.CellValueChanging
        ' Only the first change of an edit is recorded, so later changes cannot overwrite the
        ' original name with partly typed text.
        If (_oldEditValue.Length = 0) Then
            _oldEditValue = e.Node.GetValue(0).ToString()
        End If
    End Sub

    ' Cancels workspace tree list edit operation.
    Private Sub uiWorkSpaceTreeList_ShowingEditor(sender As Object, e As CancelEventArgs) Handles uiWorkSpaceTreeList.ShowingEditor
        ' Whether editing is allowed is decided by the controller; this hook only blocks the
        ' in-place editor.
        If _controller.WorkpsaceIsEditable = False Then
            e.Cancel = True
        End If
    End Sub

    ' Cancels template tree list edit operation.
    Private Sub uiTemplatesTreeList_ShowingEditor(sender As Object, e As CancelEventArgs) Handles uiTemplatesTreeList.ShowingEditor
        If _controller.TemplateIsEditable = False Then
            e.Cancel = True
        End If
    End Sub

#End Region


#Region " Event Log Handlers "
    ' Log Text handler.
    Private Sub txtLog_TextChanged(sender As Object, e As EventArgs) Handles txtLog.TextChanged
        ' Each change keeps an RTF copy of the log, which the dock handler below writes back.
        _logRtfText = txtLog.Rtf
    End Sub

    ' Dock changed on the Status panel.
    Private Sub uiStatusPanel_DockChanged(sender As Object, e As EventArgs) Handles uiStatusPanel.DockChanged
        ' Writing the saved RTF back after a dock change keeps the log's content and formatting in
        ' the moved panel.
        txtLog.Rtf = _logRtfText
    End Sub

    ' Clear the log.
    Private Sub tsClearLog_ItemClick(sender As Object, e As ItemClickEventArgs) Handles tsClearLog.ItemClick
        ' Clearing raises TextChanged, so the saved RTF becomes empty too.
        txtLog.Clear()
    End Sub

    ' Clear the dev log.
    Private Sub tsDevLogClear_ItemClick(sender As Object, e As ItemClickEventArgs) Handles tsDevLogClear.ItemClick
        txtDev.Clear()
    End Sub

#End Region

    Private Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' InternalUpdateFound is handed to the shared updater as a delegate. It only reveals the
        ' hidden update menu item, which shares the Check for Updates handler.
        log.Debug("Initializing Basler Updater")

        'This looks really odd (legacy).  It is simply used to create the Basler Updater.
        Basler.SparkleDotNET.SUUpdater.SharedUpdater().IntUpdateFoundDelegate = AddressOf InternalUpdateFound
    End Sub

    Private Sub InternalUpdateFound()
        uiInternalUpdateAvailable.Visibility = BarItemVisibility.Always
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Templates are loaded on Load, after the constructor's workspace is in place, and the
        ' device info tab is selected first.
        _controller.RefreshTemplateNodes()
        tabIEDInfo.SelectedTabPage = tabDeviceInfo
        tabIEDInfo.SelectedTabPageIndex = 0
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Check the workspace for modifications that have not been saved. Cancel the
        ' Close event if the user clicks Cancel, or if the Save As dialog is canceled.
        If _controller.CheckWorkspace(True) = False Then
            ' Even with unsaved changes, closing goes ahead for Windows shutdown, Task Manager and
            ' Application.Exit; any other close is cancelled.
            If e.CloseReason <> CloseReason.WindowsShutDown AndAlso e.CloseReason <> CloseReason.TaskManagerClosing AndAlso e.CloseReason <> CloseReason.ApplicationExitCall Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub uiIED_EditValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles uiIEDType.EditValueChanging, uiIEDDesc.EditValueChanging, _
        uiIEDManufacturer.EditValueChanging, uiConfigRev.EditValueChanging, uiIPAddress.EditValueChanging, uiGateway.EditValueChanging, uiSubnet.EditValueChanging
        ' Marks the IED properties dirty only when the controller accepts updates and a real
        ' change occurs, meaning both values are present and their text differs. For example, a
        ' description changing from A to B sets the flag, while a first load from Nothing does
        ' not.
        If _controller.UpdateDeviceInfo AndAlso Not e.NewValue Is Nothing AndAlso Not e.OldValue Is Nothing AndAlso e.NewValue.ToString <> e.OldValue.ToString Then
            _updateIEDProperties = True
        End If
    End Sub

    Private Sub uiIED_EditValueChanged(sender As Object, e As EventArgs) Handles uiIEDType.EditValueChanged, uiIEDDesc.EditValueChanged, _
        uiIEDManufacturer.EditValueChanged, uiConfigRev.EditValueChanged, uiSubnet.EditValueChanged, uiIPAddress.EditValueChanged, uiGateway.EditValueChanged
        If _controller.UpdateDeviceInfo AndAlso _updateIEDProperties Then
            ' The flag lets each genuine edit push one update to the current CID. It is then
            ' reset, so the next change must set it again.
            _controller.UpdateIEDPropertiesForCurrentCID()
            _updateIEDProperties = False
        End If
    End Sub

    Private Sub uiIEDName_KeyDown(sender As Object, e As KeyEventArgs) Handles uiIEDName.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter forces validation at once instead of waiting for the box to lose focus.
            uiIEDName.DoValidate()
        End If
    End Sub

    Private Sub uiIEDName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles uiIEDName.KeyPress
        ' Blocks invalid characters as they are typed; pasted text is cleaned later in Validating.
        If INVALIDIEDNAMECHARACERS.Contains(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub uiIEDName_Modified(sender As Object, e As EventArgs) Handles uiIEDName.Modified
        ' Validating does its work only when this tag has been set by a user edit.
        uiIEDName.Tag = "Modified"
    End Sub

    Private Sub uiIEDName_Validating(sender As Object, e As CancelEventArgs) Handles uiIEDName.Validating
        ' Strips every invalid character from the name, then tries the rename. A name that becomes
        ' empty, for example one typed only of invalid characters, is rejected with Cancel and
        ' focus stays in the box.
        If uiIEDName.Tag.ToString = "Modified" Then
            Dim s As String = uiIEDName.Text
            For i As Integer = 0 To INVALIDIEDNAMECHARACERS.Length - 1
                If s.Contains(INVALIDIEDNAMECHARACERS(i)) Then
                    s = s.Replace(INVALIDIEDNAMECHARACERS(i), "")
                End If
            Next
            uiIEDName.Text = s
            If s = String.Empty Then
                e.Cancel = True
                Exit Sub
            End If

            ' The new name goes into the node first because NodeAlreadyInList checks the node's
            ' own value. On a duplicate, the old name is written back and the edit is cancelled.
            Dim oldName As String = _controller.CurrentlyDisplayedTreeNode.Node.GetValue(0).ToString
            _controller.CurrentlyDisplayedTreeNode.Node.SetValue(0, s)

            If _controller.NodeAlreadyInList(uiWorkSpaceTreeList, _controller.CurrentlyDisplayedTreeNode.Node, SCLManager.IEDType.BaslerICD) Then
                ' Node with same name already in the list
                _controller.CurrentlyDisplayedTreeNode.Node.SetValue(0, oldName)
                e.Cancel = True
                Exit Sub
            End If

            ' The CID is renamed and its IED properties pushed only after the duplicate check
            ' passes.
            _controller.RenameWorkspaceCID(oldName, s)
            _controller.UpdateIEDPropertiesForCurrentCID()
        End If
    End Sub

#Region " Components "

#End Region


End Class
