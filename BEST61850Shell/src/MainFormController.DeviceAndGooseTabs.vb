' Keeps the template and workspace tree lists in step with the data held by _sclManager, fills the
' Device Info, Published GOOSE and Subscribed GOOSE tabs for a selected IED, and builds the About
' dialog. Tree edits are made on the form's tree controls and then passed to _sclManager (template
' order, CID icons, removals), so the tree and the store change together.
' PopulatePublishedGooseTab fills _goosePublishDetails, keyed by control block name, and
' PopulatePublishedGooseDetails reads it to list a block's dataset entries, so the tab must be
' filled before details can be shown for a name. UpdateDBTemplateOrder and the build-info builders
' report errors through HandleError and return False or partial text instead of throwing.
Imports System.Text
Imports System.IO
Imports Basler
Imports Basler.BEST61850.Logic
Imports Basler.BESTCOMS.CustomControls
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraGrid
Imports DevExpress.XtraBars.Localization

Partial Public Class MainFormController

#Region "Fields"

#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Snapshots the template tree's order and hands it to _sclManager for storage. It walks the
    ''' children of the last top-level node (the template types) and, for each, its direct children
    ''' (sub-types), recording display text and GetNodeIndex. Only these two levels are captured;
    ''' any deeper nodes are not recorded. Returns the manager's result, or False after HandleError
    ''' if anything throws.
    ''' </summary>
    Private Function UpdateDBTemplateOrder() As Boolean
        Try
            Dim nodePositions As New List(Of TreeNodePosition)

            ' Loop through all template types
            For Each typeNode As TreeListNode In _mainForm.uiTemplatesTreeList.Nodes.LastNode.Nodes

                ' Add any child nodes so the TreeNodePosition can be stored in the database
                Dim nodeChildren As List(Of TreeNodePosition) = Nothing
                ' Leaf type nodes keep nodeChildren as Nothing rather than an empty list, so the
                ' stored position carries no child list for them.
                If typeNode.Nodes.Count > 0 Then
                    nodeChildren = New List(Of TreeNodePosition)
                    For Each subTypeNode As TreeListNode In typeNode.Nodes
                        nodeChildren.Add(New TreeNodePosition(subTypeNode.GetDisplayText(0), _mainForm.uiTemplatesTreeList.GetNodeIndex(subTypeNode), Nothing))
                    Next
                End If

                Dim currentNode As New TreeNodePosition(typeNode.GetDisplayText(0), _mainForm.uiTemplatesTreeList.GetNodeIndex(typeNode), nodeChildren)
                nodePositions.Add(currentNode)
            Next

            ' The whole list is sent in one call after the walk, so the stored order reflects the
            ' tree as it stands after any preceding DeleteNode.
            Return _sclManager.UpdateDBTemplateOrder(nodePositions)

        Catch exc As Exception
            HandleError("Error Updating Template Order.", exc)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a template node and then re-saves the template order so the store matches the tree.
    ''' The node must have a parent, because ParentNode is read unconditionally.
    ''' </summary>
    Private Function RemoveTemplateTreeNode(node As TreeListNode) As Boolean

        ' Remove the IED BLTC and Template type labels if last IED removed
        If node.ParentNode.Nodes.Count = 1 AndAlso node.ParentNode.Level <> 0 Then
            ' When the node is its parent's only child and the parent is not a top-level node, the
            ' parent is deleted instead, which also removes the node and leaves no empty grouping
            ' label behind. With two siblings, only the node itself goes.
            _mainForm.uiTemplatesTreeList.DeleteNode(node.ParentNode)
        Else
            _mainForm.uiTemplatesTreeList.DeleteNode(node)
        End If

        ' Runs after either deletion so the saved indexes come from the tree as it now stands.
        Return UpdateDBTemplateOrder()

    End Function

#Region "Show Form Methods"

    ''' <summary>
    ''' Shows the About dialog modally. The Using block disposes the form once ShowDialog returns.
    ''' </summary>
    Public Sub OpenAboutView()

        ' InDevMode is passed to the constructor, so the dialog can vary its content with the
        ' development-mode setting.
        Using about As New Utilities.AboutView(InDevMode)
            about.Initialize(GetCompanyInfo(), GetProductInfo(), GetBuildInfo(), "About BEST61850™", Utilities.ResourceUtilities.GetEmbeddedImage("BElogoVERTICAL_RGBblue_100x75.gif"))

            about.ShowDialog()
        End Using

    End Sub

#Region "Populate About View"

    ''' <summary>
    ''' Returns fixed contact details for the dialog. The address uses ControlChars.NewLine to split
    ''' across two lines.
    ''' </summary>
    Private Shared Function GetCompanyInfo() As Utilities.AboutView.CompanyInformation
        Dim companyWebsiteInfo As New Utilities.AboutView.CompanyWebsiteInformation With {.DisplayDescription = "www.company.example",
                                                                                             .Url = "http://www.company.example"}
        Return _
            New Utilities.AboutView.CompanyInformation With
            {
                .Name = "Example Controls",
                .Address = $"100 Example Avenue{ControlChars.NewLine}Springfield, Example State  00000  USA",
                .Phone = "555-0100",
                .Fax = "555-0101",
                .WebsiteInfo = companyWebsiteInfo
            }
    End Function

    ''' <summary>
    ''' Returns fixed product details. The description is two interpolated strings joined with a
    ''' line break between them.
    ''' </summary>
    Private Shared Function GetProductInfo() As Utilities.AboutView.ProductInformation
        Dim descriptionText As String = $"Application for managing SCD and CID files for the IEC-61850.{ControlChars.NewLine}" &
            $"Validation is done per IEC61850 SCL Schema Version 1.4."

        Return _
            New Utilities.AboutView.ProductInformation With
            {
                .Name = "BEST61850™",
                .Description = descriptionText,
                .CopyrightYears = "2010-2019",
                .CatalogNumber = "BEST61850-CD"
            }
    End Function

    ''' <summary>
    ''' Builds the basic and detailed texts in two forms each: the default formatting and, with
    ''' showFullVersion True, the full version strings. HideFullVersions and AllowDetailedInfo are
    ''' left for the dialog to interpret.
    ''' </summary>
    Private Function GetBuildInfo() As Utilities.AboutView.BuildInformation
        Dim buildInfo As Utilities.AboutView.BuildInformation = New Utilities.AboutView.BuildInformation()

        buildInfo.AllowDetailedInfo = True
        buildInfo.HideFullVersions = True
        buildInfo.BasicInfo = GetBasicBuildInfo()
        buildInfo.BasicInfoFullVersions = GetBasicBuildInfo(True)
        buildInfo.DetailedInfo = GetDetailedBuildInfo()
        buildInfo.DetailedInfoFullVersions = GetDetailedBuildInfo(True)
        Return buildInfo
    End Function

    ''' <summary>
    ''' Produces a one-line version header followed by a blank line. If formatting the version
    ''' throws, the error is reported and whatever was appended so far, possibly nothing, is
    ''' returned.
    ''' </summary>
    Private Function GetBasicBuildInfo(Optional showFullVersion As Boolean = False) As String
        Dim basicInfo As New StringBuilder()
        Try
            ' showFullVersion is passed straight to the formatter; it is the only difference
            ' between BasicInfo and BasicInfoFullVersions.
            Dim formattedVer As String = Utilities.VersionUtils.FormatVerForBasler(MainForm.Version, showFullVersion)
            basicInfo.Append($"BEST61850™ Version {formattedVer}" & ControlChars.NewLine)
            basicInfo.Append(ControlChars.NewLine)
        Catch ex As Exception
            HandleError("Error Getting Basic Build Info.", ex)
        End Try

        Return basicInfo.ToString()
    End Function

    ''' <summary>
    ''' Lists the versions of the company's own components shipped beside the executable. Every .exe
    ''' and .dll in the executable's folder is classified by its FileVersionInfo.CompanyName. Only
    ''' files whose company name matches the fixed string are appended, each via
    ''' AppendProdVersionToInfo. On any error the partial text built so far is returned after
    ''' HandleError.
    ''' </summary>
    Private Function GetDetailedBuildInfo(Optional showFullVersion As Boolean = False) As String
        Dim detailedInfo As New StringBuilder()
        Try
            Dim fileList As New ArrayList
            Dim companyComponentsList As New ArrayList
            Dim thirdPartyComponentList As New ArrayList
            Dim thisDir As String = Path.GetDirectoryName(Application.ExecutablePath)
            ' The .exe files are added before the .dll files, and that order carries through to
            ' the appended list.
            fileList.AddRange(Directory.GetFiles(thisDir, "*.exe"))
            fileList.AddRange(Directory.GetFiles(thisDir, "*.dll"))

            For Each file As String In fileList
                If FileVersionInfo.GetVersionInfo(file).CompanyName = "Example Controls" Then
                    companyComponentsList.Add(file)
                Else
                    thirdPartyComponentList.Add(file)
                End If
            Next

            ' _aboutSectionHeader is used as a format string with the section title as its
            ' argument.
            detailedInfo.Append(String.Format(_aboutSectionHeader, "Example Controls Components") & ControlChars.NewLine)
            detailedInfo.Append(ControlChars.NewLine)
            For Each appName As String In companyComponentsList
                Utilities.VersionUtils.AppendProdVersionToInfo(appName, showFullVersion, detailedInfo)
            Next

        Catch ex As Exception
            HandleError("Error Getting Detailed Build Info", ex)
        End Try

        Return detailedInfo.ToString()
    End Function

#End Region

#End Region

#End Region

#Region "Public Methods & Properties"

    ''' <summary>
    ''' Determines if a ConfRev criteria is met: Is the ccValue included in this ccExpression.
    ''' </summary>
    ''' <returns>True if the ccValue is included in the ccExpression</returns>
    ''' <remarks>The ConfRev,ControlBlock element in SCL has an expression syntax that excludes digits in suffixes, as if they were prefixes!</remarks>
    Private Shared Function CCIsIncludedInCCField(ccExpression As String, ccValue As Integer) As Boolean
        ' The ConfRev,ControlBlock element in SCL has an expression syntax that excludes digits in suffixes, as if they were prefixes!
        '
        ' Examples:
        '  - 1,3    --> ConfRev = 1 or ConfRev = 3
        '  - 2+     --> ConfRev = 2 or greater
        '  - 2-4, 6 --> (ConfRev >= 2 AND ConfRev <= 4) or ConfRev = 6

        Dim isIncluded As Boolean = False
        ' Each comma-separated part is tested on its own and a match in any part makes the result
        ' True. The loop does not stop early. Example: "2-4,6" with ccValue 5 gives True from
        ' "2-4"; with ccValue 6 it gives True from "6"; with 1 it gives False.
        Dim possibleRanges As String() = ccExpression.Split(","c)

        For Each possibleRange As String In possibleRanges
            ' GREATER_THAN_SYMBOL is tested before RANGE_SYMBOL, so a part containing both is
            ' handled as an open-ended lower bound.
            If possibleRange.IndexOf(GREATER_THAN_SYMBOL) > -1 Then
                ' 100+
                Dim start As Integer = CType(possibleRange.TrimEnd(GREATER_THAN_SYMBOL), Integer)

                If ccValue >= start Then
                    isIncluded = True
                End If
            ElseIf possibleRange.IndexOf(RANGE_SYMBOL) > -1 Then
                ' 99-125
                Dim fromTo As String() = possibleRange.Split(RANGE_SYMBOL)
                ' Only the first two pieces of the split are used, so any text after a second
                ' range symbol is ignored.
                Dim start As Integer = CType(fromTo(0), Integer)
                Dim [end] As Integer = CType(fromTo(1), Integer)

                If ccValue >= start AndAlso ccValue <= [end] Then
                    isIncluded = True
                End If
            Else
                ' 100
                Dim value As Integer = CType(possibleRange, Integer)

                If ccValue = value Then
                    isIncluded = True
                End If
            End If
        Next

        Return isIncluded
    End Function

    ''' <summary>
    ''' Resolves the SCD and CID names for the tree node currently on display. Names are written
    ''' only when that node is a leaf; otherwise cidName and scdName keep whatever values the caller
    ''' passed in.
    ''' </summary>
    Private Sub PopulateCIDAndSCDVariables(ByRef cidName As String, ByRef scdName As String, type As SCLManager.IEDType, Optional iedNameWithinCurrentSCD As String = Nothing)

        If Not CurrentlyDisplayedTreeNode.Node.HasChildren Then

            scdName = GetNodeSCD(CurrentlyDisplayedTreeNode.Node)

            ' Without an IED name, the CID name is the node's first column. With one, the CID name
            ' is looked up inside the node's SCD, so the node's own text is not used.
            If iedNameWithinCurrentSCD Is Nothing Then
                cidName = CurrentlyDisplayedTreeNode.Node.Item(0).ToString
            Else
                cidName = _sclManager.GetCIDNameFromSCD(scdName, iedNameWithinCurrentSCD)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same resolution as the overload above, but for an explicitly given node rather than the one
    ''' currently displayed.
    ''' </summary>
    Private Sub PopulateCIDAndSCDVariables(node As TreeListNode, ByRef cidName As String, ByRef scdName As String, type As SCLManager.IEDType, Optional iedNameWithinCurrentSCD As String = Nothing)

        If Not node.HasChildren Then

            scdName = GetNodeSCD(node)

            If iedNameWithinCurrentSCD Is Nothing Then
                cidName = node.Item(0).ToString
            Else
                cidName = _sclManager.GetCIDNameFromSCD(scdName, iedNameWithinCurrentSCD)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the icon column (1) of a workspace node and persists it under the node's name (column
    ''' 0) and its SCD, so the tree and the store show the same state.
    ''' </summary>
    Private Sub UpdateCIDIcon(workspaceNode As TreeListNode, icon As LEDIcons)
        workspaceNode.Item(1) = icon
        _sclManager.UpdateCIDIcon(workspaceNode(0).ToString, GetNodeSCD(workspaceNode), icon)
    End Sub

    ''' <summary>
    ''' Clears the way for adding a CID to the workspace. It scans the children of the first
    ''' top-level workspace node for a leaf with the same name. Returns True when there is no clash,
    ''' or when the user chose to overwrite and the old CID was removed. Returns False if the user
    ''' declines or the removal fails.
    ''' </summary>
    Private Function PrepCIDForAddToWorkspace(cidName As String, Optional scdName As String = Nothing) As Boolean
        Dim success As Boolean = True
        For Each node As TreeListNode In _mainForm.uiWorkSpaceTreeList.Nodes.FirstNode.Nodes

            ' Leaf nodes are CIDs; nodes with children are SCDs, so an SCD with the same name is
            ' not treated as a clash here.
            If node.GetValue(0).ToString = cidName AndAlso Not node.HasChildren Then

                Dim ans As DialogResult = MessageBox.Show($"A CID with name '{cidName}' already exists in your workspace.  Do you want to overwrite the one in your workspace with this new one?",
                                                          "CID Name Already Exists",
                                                          MessageBoxButtons.YesNo)

                If ans = DialogResult.Yes Then
                    ' The store is updated first, and the tree node is deleted only if that
                    ' removal succeeded, so the tree never drops a CID the store still holds.
                    If _sclManager.RemoveCID(cidName, scdName, SCLManager.IEDType.workspace) Then
                        _mainForm.uiWorkSpaceTreeList.DeleteNode(node)
                    Else
                        success = False
                    End If

                Else
                    success = False
                End If

                ' Only the first matching node is handled.
                Exit For

            End If

        Next

        Return success

    End Function

    ''' <summary>
    ''' The SCD counterpart of PrepCIDForAddToWorkspace. A clash is a workspace node with the same
    ''' name that has children. The return value follows the same rules: True if there is no clash
    ''' or the overwrite succeeded, False if the user declines or the removal fails.
    ''' </summary>
    Private Function PrepSCDForAddToWorkspace(scdName As String) As Boolean
        Dim success As Boolean = True
        For Each node As TreeListNode In _mainForm.uiWorkSpaceTreeList.Nodes.FirstNode.Nodes

            If node.GetValue(0).ToString = scdName AndAlso node.HasChildren Then

                Dim ans As DialogResult = MessageBox.Show($"SCD already exists in your workspace.  Do you want to overwrite the one in your project with this new one?",
                                                          "SCD Already Exists",
                                                          MessageBoxButtons.YesNo)

                If ans = DialogResult.Yes Then

                    ' As with CIDs, the tree node is removed only after the store confirms the SCD
                    ' was removed.
                    If _sclManager.RemoveSCD(scdName, SCLManager.IEDType.workspace) Then
                        _mainForm.uiWorkSpaceTreeList.DeleteNode(node)
                    Else
                        success = False
                    End If

                Else
                    success = False
                End If

                Exit For ' This loop is primarily only used when renaming nodes and since this is a SCD name this loop should only occur on first iteration.

            End If

        Next

        Return success

    End Function

    ''' <summary>
    ''' Follows FirstNode down until it reaches a leaf. Example: for an SCD node whose first child
    ''' is an IED leaf, that IED node is returned; a node that is already a leaf is returned as is.
    ''' </summary>
    Private Shared Function GetFirstNodeWithNoChildren(node As TreeListNode) As TreeListNode
        If node.HasChildren Then
            Return GetFirstNodeWithNoChildren(node.FirstNode)
        Else
            Return node
        End If
    End Function

    Public Function AppendIEDToWorkspace(originalName As String,
                                         nameToAdd As String,
                                         isBasler As Boolean,
                                         mainNodeID As Integer,
                                         Optional isValidated As Boolean = False) As TreeListNode
        ' Icon priority: a validated IED gets Yellow regardless of isBasler; otherwise isBasler
        ' picks SingleYellow, and everything else gets Blue.
        Dim iconValue As LEDIcons
        If isValidated Then
            'triple yellow
            iconValue = LEDIcons.Yellow
        ElseIf isBasler Then
            'single yellow
            iconValue = LEDIcons.SingleYellow
        Else
            iconValue = LEDIcons.Blue
        End If

        ' Column values are name, icon and the isBasler flag, in that order, appended under the
        ' node with ID mainNodeID.
        Dim addedNode = _mainForm.uiWorkSpaceTreeList.AppendNode(
            {nameToAdd, iconValue, isBasler},
            mainNodeID)

        ' Marks the workspace as modified for any code that checks WorkspaceChanged.
        WorkspaceChanged = True

        ' Expand all workspace tree nodes
        _mainForm.uiWorkSpaceTreeList.ExpandAll()

        ' When the name was altered before adding (for example to avoid a clash), the message
        ' names both the original and the new name.
        If nameToAdd <> originalName Then
            HandleMessages(String.Format(ADD_TO_WORKSPACE_NAME_MISMATCH, originalName, nameToAdd))
        Else
            HandleMessages(String.Format(ADD_TO_WORKSPACE, nameToAdd))
        End If

        Return addedNode

    End Function

    ''' <summary>
    ''' Adds a child node that has no icon or flag, filling those columns with empty strings.
    ''' Otherwise it behaves like AppendIEDToWorkspace, including WorkspaceChanged, expanding the
    ''' tree and the message.
    ''' </summary>
    Private Function AppendNonIEDNodeToWorkspace(originalName As String, nameToAdd As String, mainNodeID As Integer) As TreeListNode
        Dim addedNode = _mainForm.uiWorkSpaceTreeList.AppendNode(
            {nameToAdd, "", ""},
            mainNodeID)

        WorkspaceChanged = True

        ' Expand all workspace tree nodes
        _mainForm.uiWorkSpaceTreeList.ExpandAll()

        If nameToAdd <> originalName Then
            HandleMessages(String.Format(ADD_TO_WORKSPACE_NAME_MISMATCH, originalName, nameToAdd))
        Else
            HandleMessages(String.Format(ADD_TO_WORKSPACE, nameToAdd))
        End If

        Return addedNode

    End Function

    ' This method should be called whenever selecting a new node in the treeview: WorkSpace, Templates, BLTC
    Private Sub PopulateDeviceInfoTab(ied As EasyIED, iedType As SCLManager.IEDType, templateType As SCLManager.TemplateType, iedIsEditable As Boolean)

        ' _updateDeviceInfo is False while the controls are being written and set back to True at
        ' the end, so anything that checks it during population sees False.
        _updateDeviceInfo = False

        ' With no IED, every field is blanked and both optional rows (model number and application
        ' version) are hidden.
        If ied Is Nothing Then
            'clear all controls
            With _mainForm
                .uiIEDName.Text = String.Empty
                .uiIEDName.Tag = String.Empty
                .uiIEDManufacturer.Text = String.Empty
                .uiIEDType.Text = String.Empty
                .uiIEDDesc.Text = String.Empty
                .uiIEDModelNumber.Text = String.Empty
                .uiSubnet.Text = String.Empty
                .uiIPAddress.Text = String.Empty
                .uiGateway.Text = String.Empty
                .uiConfigRev.Text = String.Empty

                .lciDeviceInfoModelNumber.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                .lciDeviceInfoApplicationVersion.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
            End With

        Else

            With ied.IEDProperties

                _mainForm.uiIEDName.Text = .IEDName

                ' The name field's Tag is reset to an empty string on both paths.
                _mainForm.uiIEDName.Tag = String.Empty

                _mainForm.uiIEDManufacturer.Text = .IEDManufacturer

                _mainForm.uiIEDType.Text = .IEDType

                _mainForm.uiIEDDesc.Text = .IEDDescription

                _mainForm.uiSubnet.Text = .Subnet

                _mainForm.uiIPAddress.Text = .IPAddress

                _mainForm.uiGateway.Text = .Gateway

                _mainForm.uiConfigRev.Text = .ConfigRev

            End With

            ' Only IEDs flagged IsBasler show a model number and application version, taken from
            ' their private data. All other IEDs have both blanked and hidden.
            If ied.IsBasler Then

                _mainForm.uiIEDModelNumber.Text = ied.PrivateData.BEST61850Data.styleNumber
                _mainForm.lciDeviceInfoModelNumber.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always

                _mainForm.uiIEDApplicationVersion.Text =
                    _sclManager.GetBaslerApplicationVersionString(ied.PrivateData.BEST61850Data.deviceName, ied.PrivateData.BEST61850Data.icdFileVersion)

                ' The application-version row is shown only when the manager returns a non-empty
                ' string for the device name and ICD file version.
                If _mainForm.uiIEDApplicationVersion.Text = String.Empty Then
                    _mainForm.lciDeviceInfoApplicationVersion.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                Else
                    _mainForm.lciDeviceInfoApplicationVersion.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
                End If

            Else

                _mainForm.uiIEDModelNumber.Text = String.Empty
                _mainForm.lciDeviceInfoModelNumber.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

                _mainForm.uiIEDApplicationVersion.Text = String.Empty
                _mainForm.lciDeviceInfoApplicationVersion.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

            End If
        End If

        ' Fields can be edited only when there is an IED, the caller allows editing, and the IED
        ' is flagged IsBasler. AndAlso short-circuits, so ied.IsBasler is not read when ied is
        ' Nothing.
        Dim editableFields As Boolean = (Not ied Is Nothing AndAlso iedIsEditable) AndAlso ied.IsBasler

        _mainForm.uiIEDName.Enabled = editableFields
        ' Manufacturer, type and model number are disabled in every case.
        _mainForm.uiIEDManufacturer.Enabled = False
        _mainForm.uiIEDType.Enabled = False 'Not editable - Type may not be the same as the originally read in type
        _mainForm.uiIEDDesc.Enabled = editableFields
        _mainForm.uiIEDModelNumber.Enabled = False
        _mainForm.uiIEDApplicationVersion.Enabled = editableFields
        _mainForm.uiSubnet.Enabled = editableFields
        _mainForm.uiIPAddress.Enabled = editableFields
        _mainForm.uiGateway.Enabled = editableFields
        ' Config revision also requires the IED to report ConfigAvailable.
        _mainForm.uiConfigRev.Enabled = editableFields And (Not ied Is Nothing AndAlso ied.IEDProperties.ConfigAvailable)

        _updateDeviceInfo = True

    End Sub

    ''' <summary>
    ''' Rebuilds the published GOOSE grid from the IED's control blocks, refreshes
    ''' _goosePublishDetails, and shows details for the first row after sorting. Add and remove
    ''' buttons are shown only for an editable IED flagged IsBasler.
    ''' </summary>
    Private Sub PopulatePublishedGooseTab(ied As EasyIED, iedType As SCLManager.IEDType, templateType As SCLManager.TemplateType, iedIsEditable As Boolean)

        Dim publishGooseInfo As New DataTable

        ' Columns are created from the enum names in enum order. The Rows.Add call below passes
        ' values by position, so its argument order must follow the same enum order.
        For Each columnName As PublishedGooseColumnNames In [Enum].GetValues(GetType(PublishedGooseColumnNames))
            publishGooseInfo.Columns.Add(columnName.ToString)
        Next

        If Not ied Is Nothing Then
            ' The details cache is cleared only when an IED is given; with no IED it is left as
            ' is, and details are shown with no name instead.
            _goosePublishDetails.Clear()
            For Each publish As GoosePublishData In ied.GoosePublishes

                ' Each block's size comes from the manager, keyed by block name, IED name, IED
                ' type and template type.
                Dim gooseSize = _sclManager.GetGoosePublishSize(publish.CBName, ied.Name, iedType, templateType)

                publishGooseInfo.Rows.Add(publish.CBName,
                                          gooseSize,
                                          publish.DataSetName,
                                          publish.ConfRev,
                                          publish.AppID,
                                          publish.GooseID,
                                          publish.MacAddress,
                                          publish.VLanID,
                                          publish.VLanPriority,
                                          publish.MaxTime)

                ' Blocks are cached by CBName so a later selection by name can find their dataset
                ' entries.
                _goosePublishDetails.Add(publish.CBName, publish)

            Next
        End If

        _mainForm.dgvPublishedGoose.DataSource = publishGooseInfo

        ' Re-sort the DataSource
        _mainForm.gvPublishedGoose.Columns(0).SortOrder = DevExpress.Data.ColumnSortOrder.Ascending

        ' With no IED, or no value in row 0 (an empty grid), the details grid is populated with no
        ' name, which leaves it empty.
        If ied Is Nothing OrElse _mainForm.gvPublishedGoose.GetRowCellValue(0, PublishedGooseColumnNames.CBName.ToString) Is Nothing Then
            PopulatePublishedGooseDetails()
        Else
            PopulatePublishedGooseDetails(_mainForm.gvPublishedGoose.GetRowCellValue(0, PublishedGooseColumnNames.CBName.ToString).ToString)
        End If

        If ied Is Nothing OrElse Not (ied.IsBasler AndAlso iedIsEditable) Then
            _mainForm.btnAddPublishedGoose.Visible = False
            _mainForm.btnRemovePublishedGoose.Visible = False
        Else
            _mainForm.btnAddPublishedGoose.Visible = True
            _mainForm.btnRemovePublishedGoose.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Fills the dataset details grid for one cached published block. Rows are added positionally,
    ''' in the same order as the PublishedGooseDetailColumnNames enum.
    ''' </summary>
    Public Sub PopulatePublishedGooseDetails(Optional publishedGooseName As String = Nothing)
        Dim detailsInfo As New DataTable

        Dim borderText As String = "Dataset"

        For Each columnName As PublishedGooseDetailColumnNames In [Enum].GetValues(GetType(PublishedGooseDetailColumnNames))
            detailsInfo.Columns.Add(columnName.ToString)
        Next

        ' A missing name, or one not in the cache, gives an empty grid titled "Dataset Details".
        If Not publishedGooseName Is Nothing AndAlso _goosePublishDetails.ContainsKey(publishedGooseName) Then

            For Each detail As GoosePublishDataDetails In _goosePublishDetails(publishedGooseName).GoosePublishDataDetails
                detailsInfo.Rows.Add(detail.LDInst,
                                     detail.LogicalNode,
                                     detail.FC,
                                     detail.DOName,
                                     detail.DAName)
                ' The title becomes the block name only when at least one detail row exists.
                ' Example: a block "gcb01" with three entries gives "gcb01 Details"; a block with
                ' none keeps "Dataset Details".
                borderText = _goosePublishDetails(publishedGooseName).CBName

            Next

        End If

        _mainForm.dgvDatasetDetails.DataSource = detailsInfo

        _mainForm.lcDatasetDetails.Text = $"{borderText} Details"

    End Sub

    ''' <summary>
    ''' Looks up the IED by name and passes it to the IED overload. scdName is used only for
    ''' workspace IEDs; template IEDs are found by template type and name.
    ''' </summary>
    Private Sub PopulateSubscribedGooseTab(iedName As String, scdName As String, iedType As SCLManager.IEDType, templateType As SCLManager.TemplateType, iedIsEditable As Boolean)

        Dim ied As EasyIED = Nothing
        Select Case iedType
            Case SCLManager.IEDType.workspace
                ied = _sclManager.WorkspaceCID(iedName, scdName, True)

            Case SCLManager.IEDType.template
                ied = _sclManager.TemplateCID(templateType, iedName)

            ' Any other IED type fails a debug assertion and leaves ied as Nothing, so the tab is
            ' shown empty with the buttons hidden.
            Case Else
                Debug.Assert(False,
                             "Invalid IED Type")
        End Select

        PopulateSubscribedGooseTab(ied, iedType, templateType, iedIsEditable)

    End Sub

    ''' <summary>
    ''' Builds the source and destination grids in parallel: each subscription adds one row to both
    ''' tables, so row i of each grid describes the same subscription.
    ''' </summary>
    Private Sub PopulateSubscribedGooseTab(ied As EasyIED, iedType As SCLManager.IEDType, templateType As SCLManager.TemplateType, iedIsEditable As Boolean)
        Dim subscribeGooseSourceInfo As New DataTable
        For Each columnName As SubscribedGooseSourceColumnNames In [Enum].GetValues(GetType(SubscribedGooseSourceColumnNames))
            subscribeGooseSourceInfo.Columns.Add(columnName.ToString)
        Next

        Dim subscribeGooseDestinationInfo As New DataTable
        For Each columnName As SubscribedGooseDestinationColumnNames In [Enum].GetValues(GetType(SubscribedGooseDestinationColumnNames))
            subscribeGooseDestinationInfo.Columns.Add(columnName.ToString)
        Next

        If Not ied Is Nothing Then
            ' Sorts the IED's own GooseSubscribes list in place before reading it, so the list
            ' keeps the sorted order afterwards.
            ied.GooseSubscribes.Sort(AddressOf SortGooseSubscribes)
            For Each subscribe As GooseSubscribeData In ied.GooseSubscribes
                subscribeGooseSourceInfo.Rows.Add(subscribe.Source.IEDName,
                                                  subscribe.Source.LDInst,
                                                  subscribe.Source.GooseControlBlock,
                                                  subscribe.Source.Dataset,
                                                  subscribe.Source.DataTags)

                subscribeGooseDestinationInfo.Rows.Add(subscribe.Destination.IEDName,
                                                       subscribe.Destination.LDInst,
                                                       subscribe.Destination.InternalAddress)
            Next
        End If

        _mainForm.dgvSubscribedGooseSource.DataSource = subscribeGooseSourceInfo
        _mainForm.dgvSubscribedGooseDestination.DataSource = subscribeGooseDestinationInfo

        ' The subscribe buttons follow the same rule as the publish buttons: shown only for an
        ' editable IED flagged IsBasler.
        If ied Is Nothing OrElse Not (ied.IsBasler AndAlso iedIsEditable) Then
            _mainForm.btnAddGooseSubscribe.Visible = False
            _mainForm.btnRemoveGooseSubscribe.Visible = False
        Else
            _mainForm.btnAddGooseSubscribe.Visible = True
            _mainForm.btnRemoveGooseSubscribe.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Comparison for List.Sort. Nothing sorts before any entry. Entries are ordered by source
    ''' IEDName, then LDInst, then GooseControlBlock, using String.CompareTo.
    ''' </summary>
    Private Shared Function SortGooseSubscribes(x As GooseSubscribeData, y As GooseSubscribeData) As Integer
        If x Is Nothing Then
            If y Is Nothing Then
                Return 0
            Else
                Return -1
            End If
        Else
            If y Is Nothing Then
                Return 1
            Else
                Dim retVal As Integer = x.Source.IEDName.CompareTo(y.Source.IEDName)
                ' A non-zero Integer converts to True, so the next key is compared only when this
                ' one ties. Example: ("A","LD1","gcb2") against ("A","LD1","gcb1") ties on the
                ' first two keys and returns a positive value from the control block comparison.
                If retVal Then
                    Return retVal
                Else
                    retVal = x.Source.LDInst.CompareTo(y.Source.LDInst)
                    If retVal Then
                        Return retVal
                    Else

                        Return x.Source.GooseControlBlock.CompareTo(y.Source.GooseControlBlock)
                    End If
                End If
            End If
        End If
    End Function

#End Region

End Class
