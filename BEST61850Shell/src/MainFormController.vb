' Acts as the controller behind the main window. It owns the SCL manager and the device
' communication service, keeps the docking panels and the View menu check marks in step, and runs
' the workspace lifecycle: new, open, save, refresh, CID export and saving a CID as a template.
' Workspace state is shared through _currentWorkspaceFilename and the WorkspaceChanged property,
' whose setter rewrites the window title and tab caption, so the filename must be set before that
' flag. Actions that discard the tree first go through CheckWorkspace, which may prompt to save.
' Most public methods catch their own exceptions and pass them to HandleError.
Imports System.IO
Imports Basler.BEST61850.Logic
Imports Basler.BEST61850.Logic.SCLManager
Imports Basler.BESTCOMS.Communications
Imports Basler.BESTCOMS.CustomControls
Imports System.Xml
Imports Basler.TracerX
Imports Basler.Updater
Imports Basler.Utilities


Partial Public Class MainFormController


#Region "Member Variables And Properties"
    Private ReadOnly log As Logger = Logger.GetLogger("BEST61850Shell.MainFormController")
    Private ReadOnly _mainForm As MainForm
    Private _currentDraggingNode As DevExpress.XtraTreeList.Nodes.TreeListNode
    ''' <summary>
    ''' Device Communication Service used for communicating with all open devices
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _commManager As CommServiceManager
    Private _dragGUID As String = ""
    Private _workspaceChanged As Boolean

    ''' <summary>
    ''' Notice formats: {0} is the name the IED was added under and {1} the name it ended up with.
    ''' </summary>
    Private Const ADD_TO_WORKSPACE_NAME_MISMATCH As String = "Added {0} to the workspace and renamed to {1}."
    Private Const ADD_TO_WORKSPACE As String = "Added {0} to the workspace."

    Private ReadOnly _goosePublishDetails As New Dictionary(Of String, GoosePublishData)
    Private ReadOnly _datasetFCDA As New Dictionary(Of String, DatasetData)
    Private ReadOnly _LNwithDeadbands As New Dictionary(Of String, DeadbandData)
    Private _connectDeviceName As String = ""
    Private _connectedDeviceCC As Integer = -1
    Private Const _aboutSectionHeader As String = "===== {0} ====="
    Private _updateDeviceInfo As Boolean = True

    Private _currentWorkspaceFilename As String = String.Empty
    Private Const GREATER_THAN_SYMBOL As Char = "+"c
    Private Const RANGE_SYMBOL As Char = "-"c

    ''' <summary>
    ''' The SCL manager is built from the application instance. Because both managers are declared
    ''' WithEvents, assigning them here also attaches their event handlers. A failure is reported
    ''' and leaves the remaining fields as Nothing.
    ''' </summary>
    Public Sub New(ByVal form As MainForm)
        Try
            _mainForm = form
            _sclManager = New SCLManager(App.Instance)
            _commManager = New CommServiceManager(ProgramData.MAX_TX_LIMIT, False)
        Catch ex As Exception
            HandleError("Error Creating New Instance of Controller.", ex)
        End Try
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Currently selected and visible node in display
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CurrentlyDisplayedTreeNode As SelectedTreeNode

    Private ShowError As Boolean = True

    Private SuppressedErrorCount As Integer = 0

    Private _displayedIEDIsEditable As Boolean
    Public ReadOnly Property DisplayedIEDIsEditable() As Boolean

        Get
            Return _displayedIEDIsEditable
        End Get
    End Property

    Public ReadOnly Property DragGUID As String
        Get
            Return _dragGUID
        End Get
    End Property

    ''' <summary>
    ''' Whether or not to display the development menus
    ''' </summary>
    ''' <remarks></remarks>
    Private _InDevMode As Boolean

    Public Property InDevMode() As Boolean
        Get
            Return _InDevMode
        End Get

        Set(ByVal value As Boolean)
            _InDevMode = value
        End Set
    End Property

    Private WithEvents _sclManager As SCLManager
    Public ReadOnly Property SCLManager() As SCLManager
        Get
            Return _sclManager
        End Get
    End Property

    ''' <summary>
    ''' The setter always redraws the title and tab caption, even when the value does not change. A
    ''' dirty workspace gets a trailing asterisk: with value True and a current file of plant.b6w,
    ''' the title becomes "BEST61850™ - plant.b6w*".
    ''' </summary>
    Public Property WorkspaceChanged() As Boolean
        Get
            Return _workspaceChanged
        End Get
        Set(ByVal value As Boolean)
            Dim File_StringFormat As String = "{0} - {1}"
            If value Then
                File_StringFormat = "{0} - {1}*"
            End If

            ' A filename that is empty, or names a file that no longer exists on disk, falls back
            ' to the "Untitled" caption.
            If File.Exists(_currentWorkspaceFilename) Then
                ' ChrW(8482) is the trademark sign appended to the product name.
                _mainForm.Text = String.Format(File_StringFormat, "BEST61850" & ChrW(8482), Path.GetFileName(_currentWorkspaceFilename))
                _mainForm.tabWorkSpace.TabPages(0).Text = Path.GetFileName(_currentWorkspaceFilename)
            Else
                _mainForm.Text = String.Format(File_StringFormat, "BEST61850" & ChrW(8482), "Untitled")
                _mainForm.tabWorkSpace.TabPages(0).Text = "Untitled"
            End If

            _workspaceChanged = value
        End Set
    End Property

    Public ReadOnly Property UpdateDeviceInfo() As Boolean
        Get
            Return _updateDeviceInfo
        End Get
    End Property


#End Region


#Region "Functions"

    ''' <summary>
    ''' Mirrors dock panel visibility into the View menu check marks. States other than Hidden or
    ''' Visible, such as auto-hide, leave the check mark unchanged.
    ''' </summary>
    Public Sub PanelStateChanged(name As String, visibility As DevExpress.XtraBars.Docking.DockVisibility)
        If name = "uiWorkSpacePanel" Then
            'If visible then hide the bar, if hidden then show the bar
            If visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden Then
                _mainForm.uiViewWorkSpace.Checked = False
            ElseIf visibility = DevExpress.XtraBars.Docking.DockVisibility.Visible Then
                _mainForm.uiViewWorkSpace.Checked = True
            End If

        ElseIf name = "uiStatusPanel" Then
            'If visible then hide the bar, if hidden then show the bar
            If visibility = DevExpress.XtraBars.Docking.DockVisibility.Hidden Then
                _mainForm.uiViewStatus.Checked = False
            ElseIf visibility = DevExpress.XtraBars.Docking.DockVisibility.Visible Then
                _mainForm.uiViewStatus.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the reverse direction of PanelStateChanged: a check mark change in the View menu
    ''' shows or hides the dock panel of the same name.
    ''' </summary>
    Public Sub ViewsCheckedChanged(name As String)
        'HideShowDockPanel will call the DockPanel_VisibilityChanged
        If name = "uiViewWorkSpace" Then
            If _mainForm.uiViewWorkSpace.Checked Then
                HideShowDockPanel(_mainForm.uiDockManager.Panels("uiWorkSpacePanel"), True)
            Else
                HideShowDockPanel(_mainForm.uiDockManager.Panels("uiWorkSpacePanel"), False)
            End If
        ElseIf name = "uiViewStatus" Then
            If _mainForm.uiViewStatus.Checked Then
                HideShowDockPanel(_mainForm.uiDockManager.Panels("uiStatusPanel"), True)
            Else
                HideShowDockPanel(_mainForm.uiDockManager.Panels("uiStatusPanel"), False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the docking layout from an embedded default. The XML is written to a temporary file
    ''' only because RestoreLayoutFromXml reads from a path, and that file is deleted afterwards.
    ''' </summary>
    Public Sub DefaultLayout()

        Try
            Dim layoutFileName As String = Path.GetTempFileName

            ' GetTempFileName creates an empty file, so it is removed and only its unique name is
            ' reused for the extracted resource.
            If File.Exists(layoutFileName) Then
                File.Delete(layoutFileName)
            End If

            'Write the embedded Default layout file
            ResourceUtilities.GetEmbeddedFile("DefaultDocking.xml", layoutFileName)

            _mainForm.uiDockManager.RestoreLayoutFromXml(layoutFileName)

            If File.Exists(layoutFileName) Then
                File.Delete(layoutFileName)
            End If
        Catch ex As Exception
            HandleError("Failed to Default Layout", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hides or shows the dockpanel depending on the value of show
    ''' </summary>
    ''' <param name="DockPanel"></param>
    ''' <param name="Show"></param>
    ''' <remarks></remarks>
    Public Sub HideShowDockPanel(ByVal DockPanel As DevExpress.XtraBars.Docking.DockPanel, ByVal Show As Boolean)
        ' Requests made before the form's window handle exists, or with no panel, are ignored.
        If _mainForm.IsHandleCreated AndAlso DockPanel IsNot Nothing Then
            If Show Then
                DockPanel.Show()
                DockPanel.Visibility = DevExpress.XtraBars.Docking.DockVisibility.Visible
            Else
                DockPanel.HideImmediately()
                ' When this panel was the only one in its auto-hide container, the container is
                ' hidden too, so no empty auto-hide strip is left behind.
                If DockPanel.ParentAutoHideContainer IsNot Nothing AndAlso DockPanel.ParentAutoHideContainer.Count = 1 Then
                    DockPanel.ParentAutoHideContainer.Hide()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' MainForm and WorkSpace Changes
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateNewWorkspace(Optional ByVal workspaceChecked As Boolean = True)
        ' Resets the workspace to the embedded default tree. Passing False skips the save prompt;
        ' OpenWorkspace uses this because it has already asked. The manager's data is cleared
        ' first, then the tree, then the detail view, and only then is the default tree imported.
        Try
            If Not workspaceChecked OrElse (workspaceChecked AndAlso CheckWorkspace(False)) Then
                _sclManager.ClearWorkspace()

                _mainForm.uiWorkSpaceTreeList.ClearNodes()
                PopulateIEDInfo(Nothing, 0, TemplateType.Workspace, False, Nothing)

                Dim layoutFileName As String = Path.GetTempFileName

                If File.Exists(layoutFileName) Then
                    File.Delete(layoutFileName)
                End If

                'Write the embedded Default Workspace file
                ResourceUtilities.GetEmbeddedFile("DefaultWorkspace.xml", layoutFileName)
                ' The default workspace XML supplies the root node(s) that OpenWorkspace and
                ' RefreshWorkspaceNodes later attach IEDs under.
                _mainForm.uiWorkSpaceTreeList.ImportFromXml(layoutFileName)

                'Delete the file after done
                If File.Exists(layoutFileName) Then
                    File.Delete(layoutFileName)
                End If

                ' Cleared before WorkspaceChanged is set so the title shows "Untitled" without an
                ' asterisk.
                _currentWorkspaceFilename = String.Empty
                WorkspaceChanged = False
            End If
        Catch ex As Exception
            HandleError("Error Creating New Workspace.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' This is the method that will be called when the save as button is clicked.  Asks
    ''' the user for the filename and location and then saves it there.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveWorkspace(ByVal saveAs As Boolean) As Boolean
        Try
            If Not saveAs AndAlso File.Exists(_currentWorkspaceFilename) Then
                Return SaveWorkspace(_currentWorkspaceFilename)
            Else
                Using dialog As New SaveFileDialog
                    'Show the save file dialog
                    dialog.Filter = "Basler 61850 Workspace Files (*.b6w)|*.b6w"
                    If dialog.ShowDialog = DialogResult.OK Then
                        Return SaveWorkspace(dialog.FileName)
                    Else
                        'Save canceled.
                        Return False
                    End If
                End Using
            End If
        Catch ex As Exception
            HandleError("Error Saving Workspace.", ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Saves the workspace (+workspaceConfig) and whether the config was changed or not if an 
    ''' uiWorkSpaceOptions instance is passed in
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns>True if successful; False otherwise</returns>
    ''' <remarks></remarks>
    Private Function SaveWorkspace(ByVal filename As String) As Boolean
        ' Records the order of the tree for the manager. Each child of the tree's last root
        ' becomes a TreeNodePosition holding its display text and index, and a node with children,
        ' such as an SCD with two CIDs, also carries a list of two child positions; leaves carry
        ' Nothing. Only one level of nesting is recorded. This method has no handler of its own,
        ' so exceptions reach the public caller's catch.
        Dim workspaceNodePositions As New List(Of TreeNodePosition)
        For Each workspaceNode As DevExpress.XtraTreeList.Nodes.TreeListNode In _mainForm.uiWorkSpaceTreeList.Nodes.LastNode.Nodes

            ' An SCD node also records the positions of its CIDs.
            Dim cidPositions As List(Of TreeNodePosition) = Nothing

            If workspaceNode.Nodes.Count > 0 Then
                cidPositions = New List(Of TreeNodePosition)

                For Each cidNode As DevExpress.XtraTreeList.Nodes.TreeListNode In workspaceNode.Nodes
                    cidPositions.Add(New TreeNodePosition(cidNode.GetDisplayText(0), _mainForm.uiWorkSpaceTreeList.GetNodeIndex(cidNode), Nothing))
                Next
            End If

            workspaceNodePositions.Add(New TreeNodePosition(workspaceNode.GetDisplayText(0), _mainForm.uiWorkSpaceTreeList.GetNodeIndex(workspaceNode), cidPositions))
        Next

        'Call SCLManager to save the workspace
        If _sclManager.SaveWorkspace(filename, workspaceNodePositions) Then
            'If No errors or cancellations occur
            _currentWorkspaceFilename = filename
            ' The filename is updated before the flag is cleared, so the title shows the new file
            ' without an asterisk.
            WorkspaceChanged = False
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns True when the caller may go on and discard the current workspace. Yes returns the
    ''' save result, so a cancelled save dialog aborts the caller. No discards the changes. Cancel,
    ''' or closing the message box, aborts. formClosing only changes the wording.
    ''' </summary>
    Public Function CheckWorkspace(Optional ByVal formClosing As Boolean = False) As Boolean
        If WorkspaceChanged Then
            'If there were any changes, ask if want to save workspace before continuing.
            Dim MessagePendingAction As String = String.Empty
            Dim MessageButtons As MessageBoxButtons = MessageBoxButtons.YesNoCancel
            If formClosing Then
                MessagePendingAction = "Workspace has changed.  Would you like to save before exiting?"
            Else
                MessagePendingAction = "Workspace has changed.  Would you like to save before opening a new one?"
            End If

            Select Case CustomMessageBoxController.ShowMessage(_mainForm, MessagePendingAction, "", "Workspace Changed", MessageButtons, MessageBoxIcon.Information, False, True)
                Case DialogResult.Yes 'Save workspace.
                    Return SaveWorkspace(False)
                Case DialogResult.No 'Close Workspace without saving.
                    Return True
                Case Else
                    Return False
            End Select
        End If
        Return True 'No changes, don't need to worry.
    End Function

    ''' <summary>
    ''' The check happens before the dialog, and OpenWorkspace is then told not to check again, so
    ''' the user is prompted at most once.
    ''' </summary>
    Public Sub OpenWorkspaceDialog()
        Try
            If CheckWorkspace() Then
                Using dialog As New OpenFileDialog()
                    'Show the Open File dialog
                    dialog.Filter = "Basler 61850 Workspace Files (*.b6w)|*.b6w"
                    If dialog.ShowDialog = DialogResult.OK Then
                        OpenWorkspace(dialog.FileName, False)
                    End If
                End Using

            End If
        Catch ex As Exception
            HandleError("Error Opening Workspace.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' The tree is reset without a second prompt before the manager loads the file, so an exception
    ''' thrown while loading leaves the fresh default tree in place. Each node's cells are written
    ''' in the order display name, icon, Basler flag, which is the column order
    ''' RefreshWorkspaceNodes reads back by index.
    ''' </summary>
    Public Sub OpenWorkspace(ByVal filename As String, Optional ByVal needCheckWorkspace As Boolean = True)
        Try
            If Not needCheckWorkspace OrElse CheckWorkspace Then
                CreateNewWorkspace(False)

                Dim workspaceNodes As List(Of TreeNode) = _sclManager.OpenWorkspace(filename)

                'Retrieve the Workspace Nodes
                For Each parentNode As TreeNode In workspaceNodes

                    ' Top-level workspace items go under the first root node; their subnodes, such
                    ' as the CIDs of an SCD, go one level deeper.
                    Dim iedNode As DevExpress.XtraTreeList.Nodes.TreeListNode = _mainForm.uiWorkSpaceTreeList.AppendNode(
               New Object() {parentNode.DisplayName, parentNode.Icon, parentNode.IsBaslerNode},
               _mainForm.uiWorkSpaceTreeList.Nodes.FirstNode.Id)

                    If parentNode.SubNodes IsNot Nothing AndAlso parentNode.SubNodes.Count > 0 Then
                        For Each subNode In parentNode.SubNodes
                            _mainForm.uiWorkSpaceTreeList.AppendNode(
                          New Object() {subNode.DisplayName, subNode.Icon, subNode.IsBaslerNode},
                          iedNode.Id)
                        Next
                    End If
                Next

                _mainForm.uiWorkSpaceTreeList.ExpandAll()
                ' After loading, focus moves to a node found by GetFirstNodeWithNoChildren from
                ' the first root, so the tree opens with that node selected.
                _mainForm.uiWorkSpaceTreeList.FocusedNode = GetFirstNodeWithNoChildren(_mainForm.uiWorkSpaceTreeList.Nodes.FirstNode)
                _mainForm.uiWorkSpaceTreeList.Focus()
                ' CreateNewWorkspace emptied the filename, so it is restored here, before the flag
                ' is cleared, for the title to show the opened file.
                _currentWorkspaceFilename = filename

                WorkspaceChanged = False
            End If
        Catch ex As Exception
            HandleError("Error Opening Workspace.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reconciles the tree with the manager in two passes. First, each item under the first root
    ''' that the manager no longer knows as a CID or an SCD is queued for removal, and every other
    ''' item is copied into a TreeNode snapshot with its children. Then the manager is asked which
    ''' items that snapshot lacks, and those are appended.
    ''' </summary>
    Public Sub RefreshWorkspaceNodes()
        Try
            Dim existingNodes As New List(Of TreeNode)
            Dim nodesToBeDeleted As New List(Of DevExpress.XtraTreeList.Nodes.TreeListNode)
            For Each existingNode As DevExpress.XtraTreeList.Nodes.TreeListNode In _mainForm.uiWorkSpaceTreeList.Nodes.FirstNode.Nodes
                If Not _sclManager.WorkspaceCIDExists(CStr(existingNode.Item(0)), Nothing) AndAlso Not _sclManager.WorkspaceSCDExists(CStr(existingNode.Item(0))) Then
                    nodesToBeDeleted.Add(existingNode)
                Else
                    Dim childrenNodes As List(Of TreeNode) = Nothing
                    If existingNode.HasChildren Then
                        childrenNodes = New List(Of TreeNode)
                        For Each childNode As DevExpress.XtraTreeList.Nodes.TreeListNode In existingNode.Nodes
                            childrenNodes.Add(New TreeNode(CStr(childNode.GetValue(0)), CType(childNode.GetValue(1), LEDIcons), CBool(childNode.GetValue(2)), Nothing))
                        Next
                    End If

                    Dim LEDIcon As LEDIcons = Nothing
                    ' CStr of an empty cell compares equal to String.Empty, so a blank icon cell
                    ' keeps the enum's default value and a blank Basler cell defaults to True.
                    If CStr(existingNode.GetValue(1)) <> String.Empty Then
                        LEDIcon = CType(existingNode.GetValue(1), LEDIcons)
                    End If

                    Dim BaslerNode As Boolean = True
                    If CStr(existingNode.GetValue(2)) <> String.Empty Then
                        BaslerNode = CBool(existingNode.GetValue(2))
                    End If

                    existingNodes.Add(New TreeNode(CStr(existingNode.GetValue(0)), LEDIcon, BaslerNode, childrenNodes))
                End If
            Next

            ' Deletion is deferred until after the loop, because removing nodes while enumerating
            ' the same Nodes collection would change it mid-loop.
            nodesToBeDeleted.ForEach(AddressOf _mainForm.uiWorkSpaceTreeList.DeleteNode)

            Dim missingNodes As List(Of TreeNode) = _sclManager.GetMissingWorkspaceNodes(existingNodes)

            For Each missingNode As TreeNode In missingNodes
                If missingNode.SubNodes Is Nothing OrElse missingNode.SubNodes.Count = 0 Then
                    ' Items with no subnodes are added as IEDs with parent 0; a yellow icon in the
                    ' snapshot is passed on as a True flag.
                    AppendIEDToWorkspace(missingNode.DisplayName, missingNode.DisplayName, missingNode.IsBaslerNode, 0, missingNode.Icon = LEDIcons.Yellow)
                Else
                    'Need to add the parent node and then add the child nodes first.
                    Dim parentNode As DevExpress.XtraTreeList.Nodes.TreeListNode = AppendNonIEDNodeToWorkspace(missingNode.DisplayName, missingNode.DisplayName, 0)

                    ' When the parent node could not be appended, its children are skipped rather
                    ' than added at the wrong level.
                    If parentNode IsNot Nothing Then
                        For Each childNode As TreeNode In missingNode.SubNodes
                            AppendIEDToWorkspace(childNode.DisplayName, childNode.DisplayName, childNode.IsBaslerNode, parentNode.Id, childNode.Icon = LEDIcons.Yellow)
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            HandleError("Error Refreshing Workspace Nodes.", ex)
        End Try


    End Sub

    ''' <summary>
    ''' The CID XML is built from the node's name and its owning SCD before the dialog is shown, so
    ''' a cancelled dialog still costs the export but writes nothing.
    ''' </summary>
    Public Sub ExportCurrentNode(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal iedType As SCLManager.IEDType, ByVal templateType As SCLManager.TemplateType)
        Try
            If node IsNot Nothing Then
                Dim NewCIDName As String = node.GetValue(0).ToString() 'Get CID name.

                Dim SCDName As String = GetNodeSCD(node) 'Get SCD file name, if any. If no SCD then ok for this to be Nothing.
                Dim NewCID As XmlDocument = _sclManager.ExportCID(NewCIDName, SCDName, iedType, templateType)

                Using dialog As New SaveFileDialog
                    'Show the save file dialog
                    dialog.Filter = "CID Files (*.cid)|*.cid"
                    ' '*' is not allowed in Windows file names, so it is replaced only in the
                    ' suggested file name; the CID name itself stays unchanged.
                    dialog.FileName = NewCIDName.Replace("*", "_")
                    If dialog.ShowDialog = DialogResult.OK Then
                        NewCID.Save(dialog.FileName)
                    End If
                End Using
            End If
        Catch ex As Exception
            HandleError("Error Saving Current Node.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Validates the CID and saves it as a template under the name the manager chooses, then marks
    ''' the workspace node yellow. It replaces any leaf template of that name under the template
    ''' tree's last root and appends the new template node. It returns the new node, or Nothing when
    ''' there is no node, validation or the save fails, or an error is caught.
    ''' </summary>
    Public Function SaveCIDTemplate(ByVal saveNode As DevExpress.XtraTreeList.Nodes.TreeListNode, ByRef newIndex As Integer) As DevExpress.XtraTreeList.Nodes.TreeListNode
        Try
            Dim newNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
            If saveNode IsNot Nothing Then
                Dim SCDName As String = GetNodeSCD(saveNode) 'Get SCD file name, if any. If no SCD then ok for this to be Nothing.
                Dim OldCIDName As String = saveNode.GetValue(0).ToString()
                Dim NewCIDName As String = _sclManager.GetNewCIDTemplateName(OldCIDName)

                If ValidateCID(saveNode, OldCIDName, SCDName) = Validated.Yes Then
                    If _sclManager.SaveCIDTemplate(OldCIDName, NewCIDName, Convert.ToBoolean(saveNode.GetValue(2)), True, SCDName, Nothing) Then
                        UpdateCIDIcon(saveNode, LEDIcons.Yellow)

                        For Each oldNode As DevExpress.XtraTreeList.Nodes.TreeListNode In _mainForm.uiTemplatesTreeList.Nodes.LastNode.Nodes
                            If Not oldNode.HasChildren AndAlso oldNode.GetValue(0).ToString() = NewCIDName Then
                                ' newIndex is written only when an existing template of the same
                                ' name is replaced; otherwise the caller's value is left as it
                                ' was.
                                newIndex = _mainForm.uiTemplatesTreeList.GetNodeIndex(oldNode)
                                RemoveTemplateTreeNode(oldNode)
                                Exit For
                            End If
                        Next

                        ' The new template's icon and Basler flag both come from the saved
                        ' workspace node's Basler flag cell, and it is appended with parent 0.
                        newNode = AppendTemplateTreeNode(New Object() {NewCIDName, GetTemplateCIDLEDIcon(CBool(saveNode.GetValue(2))), CBool(saveNode.GetValue(2)), True, False}, 0)

                        If newNode IsNot Nothing Then
                            ' The manager may return a different name than the original, for
                            ' example to avoid a clash, and the message tells the user which name
                            ' was used.
                            If NewCIDName <> OldCIDName Then
                                HandleMessages(String.Format("Template {0} saved and renamed to {1}.", OldCIDName, NewCIDName))
                            Else
                                HandleMessages(String.Format("Template {0} saved.", OldCIDName))
                            End If
                        End If
                    End If
                End If
            End If

            Return newNode
        Catch ex As Exception
            HandleError(String.Format("Error Saving Template CID {0}.", saveNode.GetValue(0).ToString()), ex)
            Return Nothing
        End Try
    End Function

#End Region

End Class
