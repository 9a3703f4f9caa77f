' Connects the main form's workspace and template tree lists (DevExpress TreeList) to the SCL
' manager. Each query method turns the current tree node into a CID name and an SCD name through
' PopulateCIDAndSCDVariables, then forwards to the matching _sclManager call. Any exception goes
' to HandleError, and the caller gets Nothing or an empty value instead. Edit methods change the
' model through _sclManager first and update the tree only when that call reports success.
' Drag-and-drop handlers copy _currentDraggingNode into the workspace or save it as a template,
' then move the new node to the drop position. Node rows are positional arrays: column 0 is the
' display name, 1 the LED icon, 2 the IsBasler flag, 3 Editable and 4 HasMultipleTemplates.
Imports Basler.Utilities
Imports Basler.BEST61850.Logic
Imports Basler.BEST61850.Logic.SCLManager
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class MainFormController

#Region " Variables "
    ' Form references

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Copies the IED fields from the form into an IEDPropertiesData and hands it to the manager,
    ''' using column 0 of the displayed node as the CID name. If no node is displayed, nothing
    ''' happens.
    ''' </summary>
    Public Sub UpdateIEDPropertiesForCurrentCID()
        Try

            ' Check if the node is something we're expecting and if IED Properties needs to be updated
            If (CurrentlyDisplayedTreeNode.Node IsNot Nothing) Then
                ' The constructor is positional: name, manufacturer, type, description, subnet,
                ' IP, gateway, then Nothing, then the config revision text and whether its box is
                ' enabled. Keep this order if IEDPropertiesData changes.
                If _sclManager.UpdateIEDProperties(CurrentlyDisplayedTreeNode.Node(0).ToString(),
                               New IEDPropertiesData(_mainForm.uiIEDName.Text, _mainForm.uiIEDManufacturer.Text,
                                                     _mainForm.uiIEDType.Text, _mainForm.uiIEDDesc.Text,
                                                     _mainForm.uiSubnet.Text, _mainForm.uiIPAddress.Text,
                                                     _mainForm.uiGateway.Text, Nothing, _mainForm.uiConfigRev.Text, _mainForm.uiConfigRev.Enabled)) Then
                    ' Set only when the manager reports that it applied the update, so a failed or
                    ' rejected update leaves the workspace unmarked.
                    WorkspaceChanged = True
                    'Update IED Icon
                    If CBool(CurrentlyDisplayedTreeNode.Node(2)) Then                           'only edit the basler nodes
                        ' Only nodes whose column 2 flag is True get the yellow icon; other nodes
                        ' keep whatever icon they had.
                        UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.Yellow)
                    End If


                End If
            End If

        Catch e As Exception
            HandleError("Error Updating IED Properties.", e)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the IsBasler flag from column 2 of the displayed node. There is no Try block here, so
    ''' a caller must make sure a node is displayed first.
    ''' </summary>
    Public Function CurrentWorkspaceNodeIsBasler() As Boolean
        Return CBool(CurrentlyDisplayedTreeNode.Node(2))
    End Function


    ''' <summary>
    ''' Every query below follows the same pattern: resolve the CID and SCD names, call the manager,
    ''' and on an exception report it and return Nothing.
    ''' </summary>
    Public Function GetAllLDevicesForCurrentCID(ByVal type As IEDType) As List(Of String)
        Dim lDeviceList As List(Of String)

        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            ' Nothing for the IED name means the names come from the current tree node alone.
            PopulateCIDAndSCDVariables(cidName, scdName, type, Nothing)
            lDeviceList = _sclManager.GetAllLDevicesForCID(cidName, scdName, type)

        Catch e As Exception
            HandleError("Error Getting All LDevices.", e)
            ' Callers must test for Nothing, not just for an empty list, to detect a failure.
            lDeviceList = Nothing
        End Try

        Return lDeviceList
    End Function

    ''' <summary>
    ''' The optional iedNameWithinCurrentSCD is only forwarded to PopulateCIDAndSCDVariables. It
    ''' changes which names are resolved, not the manager call itself.
    ''' </summary>
    Public Function GetLogicalNodeDataForLDevice(ByVal lDeviceInst As String, ByVal type As IEDType,
                                                 Optional ByVal iedNameWithinCurrentSCD As String = Nothing) _
        As List(Of LogicalNodeData)
        Dim lnDataList As List(Of LogicalNodeData)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, iedNameWithinCurrentSCD)
            lnDataList = _sclManager.GetLogicalNodeDataForLDevice(cidName, scdName, lDeviceInst, type)

        Catch e As Exception
            HandleError(String.Format("Error Getting Logical Node Data For LDevice {0}.", lDeviceInst), e)
            lnDataList = Nothing
        End Try

        Return lnDataList
    End Function

    ''' <summary>
    ''' The type argument only affects name resolution here. The manager is always queried with
    ''' IEDType.Basler.
    ''' </summary>
    Public Function GetGSEControlDataForLDevice(ByVal lDeviceInst As String, ByVal type As IEDType,
                                                 Optional ByVal iedNameWithinCurrentSCD As String = Nothing) _
    As List(Of String)
        Dim gseControlList As List(Of String)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, iedNameWithinCurrentSCD)
            gseControlList = _sclManager.GetGSEControlDataForLDevice(cidName, scdName, lDeviceInst, IEDType.Basler)

        Catch e As Exception
            HandleError(String.Format("Error Getting Logical Node Data For LDevice {0}.", lDeviceInst), e)
            gseControlList = Nothing
        End Try

        Return gseControlList
    End Function

    ''' <summary>
    ''' Returns the lowest-level DO names of the given logical node within the given LDevice
    ''' instance.
    ''' </summary>
    Public Function GetDONamesForLogicalNode(ByVal lDeviceInst As String, ByVal ln As LogicalNodeData,
                                             ByVal type As IEDType,
                                             Optional ByVal iedNameWithinCurrentSCD As String = Nothing) _
        As List(Of String)
        Dim doNameList As List(Of String)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, iedNameWithinCurrentSCD)
            doNameList = _sclManager.GetLowestLevelDONamesForLogicalNode(cidName, scdName, lDeviceInst, ln, type)

        Catch e As Exception
            HandleError(String.Format("Error Getting DO Names For Logical Node {0}.", ln.ToString()), e)
            doNameList = Nothing
        End Try

        Return doNameList
    End Function

    ''' <summary>
    ''' As in GetGSEControlDataForLDevice, type only steers PopulateCIDAndSCDVariables; the manager
    ''' call always uses IEDType.Basler.
    ''' </summary>
    Public Function GetDatasetsForGSEControl(ByVal lDeviceInst As String, ByVal gseControlName As String, ByVal type As IEDType,
                                                 Optional ByVal iedNameWithinCurrentSCD As String = Nothing) _
    As List(Of String)
        Dim datasetList As List(Of String)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, iedNameWithinCurrentSCD)
            datasetList = _sclManager.GetDatasetsForGSEControl(cidName, scdName, lDeviceInst, gseControlName, IEDType.Basler)

        Catch e As Exception
            HandleError(String.Format("Error Getting Datasets For GSE Control {0}.", gseControlName), e)
            datasetList = Nothing
        End Try

        Return datasetList
    End Function

    ''' <summary>
    ''' onlyReturnBooleanTypes is passed straight through, so the manager decides which DA names
    ''' count as Boolean.
    ''' </summary>
    Public Function GetDANamesForDO(ByVal lDeviceInst As String, ByVal logicalNode As LogicalNodeData,
                                    ByVal doName As String,
                                    ByVal type As IEDType, Optional ByVal iedNameWithinCurrentSCD As String = Nothing, Optional ByVal onlyReturnBooleanTypes As Boolean = False) _
        As List(Of String)
        Dim daNameList As List(Of String)

        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, iedNameWithinCurrentSCD)
            daNameList = _sclManager.GetLowestLevelDANamesForDO(cidName, scdName, lDeviceInst, logicalNode, doName, type, onlyReturnBooleanTypes)

        Catch e As Exception
            HandleError(String.Format("Error Getting DA Names for DO {0}.", doName), e)
            daNameList = Nothing
        End Try

        Return daNameList
    End Function

    ''' <summary>
    ''' Walks from an LDevice through a GSE control to one of its datasets and returns that
    ''' dataset's data tags.
    ''' </summary>
    Public Function GetDataTagsForSubscribedDataset(ByVal lDeviceInst As String, ByVal gseControlName As String, ByVal datasetName As String,
                                ByVal type As IEDType, Optional ByVal iedNameWithinCurrentSCD As String = Nothing) _
        As List(Of DataTags)
        Dim dataTagList As List(Of DataTags)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, iedNameWithinCurrentSCD)
            dataTagList = _sclManager.GetDataTagsForSubscribedDataset(cidName, scdName, lDeviceInst, gseControlName, datasetName, type)

        Catch e As Exception
            HandleError(String.Format("Error Getting Data Tags for Dataset {0}.", datasetName), e)
            dataTagList = Nothing
        End Try

        Return dataTagList
    End Function

    ''' <summary>
    ''' Unlike the list getters, this returns a single functional-constraint value for one DA of a
    ''' DO.
    ''' </summary>
    Public Function GetFCForDA(ByVal logicalNode As LogicalNodeData, ByVal doName As String, ByVal daName As String, ByVal type As IEDType, Optional ByVal iedNameWithinCurrentSCD As String = Nothing) As tFCEnum
        Dim functional As tFCEnum
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, iedNameWithinCurrentSCD)
            functional = _sclManager.GetFCForDA(cidName, scdName, logicalNode, doName, daName, type)

        Catch e As Exception
            HandleError(String.Format("Error Getting FC For DA {0}.", daName), e)
            ' Returning Nothing gives the type's default value, so a caller cannot tell a failure
            ' from a default result by looking at the value.
            Return Nothing
        End Try

        Return functional
    End Function

    ''' <summary>
    ''' Dataset names across the whole resolved CID, not limited to one LDevice.
    ''' </summary>
    Public Function GetAllDataSetNamesForCurrentCID(ByVal type As IEDType) As List(Of String)
        Dim datasetList As List(Of String)

        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, Nothing)
            datasetList = _sclManager.GetAllDataSetNamesForCurrentCID(cidName, scdName, type)

        Catch e As Exception
            HandleError("Error Getting All Dataset Names.", e)
            datasetList = Nothing
        End Try

        Return datasetList
    End Function

    ''' <summary>
    ''' Both resolved names and includeNonStandardIEDs go to the manager; type only steers the name
    ''' resolution.
    ''' </summary>
    Public Function GetIEDNamesForAllNonCurrentCIDs(ByVal type As IEDType, ByVal includeNonStandardIEDs As Boolean) As List(Of String)
        Dim iedNameList As List(Of String)

        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, Nothing)
            iedNameList = _sclManager.GetIEDNamesForAllCIDsWithinSCD(cidName, scdName, includeNonStandardIEDs)

        Catch e As Exception
            HandleError("Error Getting IED Names.", e)
            iedNameList = Nothing
        End Try

        Return iedNameList
    End Function

    ''' <summary>
    ''' On failure this returns String.Empty rather than Nothing, unlike the list getters in this
    ''' class.
    ''' </summary>
    Public Function GetIEDNameForCurrentCID(ByVal type As IEDType) As String
        Dim iedName As String = String.Empty

        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, Nothing)
            ' Looks up the workspace CID object (third argument True) and reads its IED name.
            iedName = _sclManager.WorkspaceCID(cidName, scdName, True).IEDProperties.IEDName

        Catch e As Exception
            HandleError("Error Getting IED Name.", e)
            iedName = String.Empty
        End Try

        Return iedName
    End Function

    ''' <summary>
    ''' The IED is named directly by the caller, so only the resolved SCD name is used; the resolved
    ''' CID name is discarded.
    ''' </summary>
    Public Function GetLDevicesForIED(ByVal iedName As String, ByVal type As IEDType, ByVal onlyGetAvailableForGSEBlock As Boolean) As List(Of String)
        Dim LDeviceList As List(Of String)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, type, Nothing)
            LDeviceList = _sclManager.GetLDeviceInstsForIEDWithinSCD(iedName, scdName, type, onlyGetAvailableForGSEBlock)

        Catch e As Exception
            HandleError(String.Format("Error Getting LDevices for IED {0}.", iedName), e)
            LDeviceList = Nothing
        End Try

        Return LDeviceList
    End Function

#Region " Workspace Tree Nodes: "
    ''' <summary>
    ''' Acts only on level-1 nodes and picks SCD or CID removal by the icon in column 1. For
    ''' example, a level-1 row with an empty icon cell takes the SCD path, while one showing
    ''' LEDIcons.Yellow takes the CID path. Deeper nodes are ignored without any message.
    ''' </summary>
    Public Sub RemoveWorkspaceNode(ByVal node As TreeListNode)

        Try
            If node IsNot Nothing Then
                If node.Level = 1 Then 'Must be parent node CID or SCD to remove
                    Const errorWarningIcon As LEDIcons = LEDIcons.None

                    Dim iconValue As LEDIcons
                    ' An empty cell is mapped to LEDIcons.None before casting, because DirectCast
                    ' of an empty string to the enum would throw.
                    If node.Item(1).ToString.Length = 0 Then
                        iconValue = LEDIcons.None
                    Else
                        iconValue = DirectCast(node.Item(1), LEDIcons)
                    End If

                    If iconValue = errorWarningIcon Then 'Level 1 nodes with icon of 0 are top level SCD nodes
                        ' Passing True here still shows the confirmation dialog.
                        RemoveWorkspaceSCD(node, True)
                    Else
                        RemoveWorkspaceCID(node, True)
                    End If
                End If
            End If

        Catch e As Exception
            HandleError("Error Removing Workspace Node.", e)
        End Try
    End Sub

    ''' <summary>
    ''' When confirmRemove is True, answering No returns without touching the manager or the tree. A
    ''' Nothing node does nothing silently.
    ''' </summary>
    Public Sub RemoveWorkspaceSCD(ByVal node As TreeListNode, Optional ByVal confirmRemove As Boolean = True)

        Try
            If node IsNot Nothing Then
                Dim scdName As String = node.Item(0).ToString

                If confirmRemove Then
                    ' Display confirmation messsage
                    Dim msg As String = String.Format("Are you sure you want to remove SCD '{0}' from your workspace?",
                                                      scdName)
                    If CustomMessageBoxController.ShowMessage(_mainForm, msg, "", "Remove Workspace SCD", MessageBoxButtons.YesNo,
                                                 MessageBoxIcon.Information, False, True) = DialogResult.No Then
                        Return
                    End If
                End If

                ' The model is changed first; the tree node is deleted and WorkspaceChanged set
                ' only if the manager reports success, so the tree and model stay in step.
                Dim isOK As Boolean = _sclManager.RemoveSCD(node.Item(0).ToString, IEDType.Basler)

                If isOK Then
                    _mainForm.uiWorkSpaceTreeList.DeleteNode(node)
                    HandleMessages(String.Format("Workspace SCD {0} removed.", scdName))
                    WorkspaceChanged = True
                End If
            End If
        Catch e As Exception
            HandleError(String.Format("Error removing Workspace SCD {0}.", e), Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as RemoveWorkspaceSCD, but the owning SCD is found with GetNodeSCD, and a Nothing
    ''' node is reported as an error.
    ''' </summary>
    Public Sub RemoveWorkspaceCID(ByVal node As TreeListNode, Optional ByVal confirmRemove As Boolean = True)
        Try
            If node IsNot Nothing Then
                Dim scdName As String = GetNodeSCD(node)
                Dim cidName As String = node.Item(0).ToString

                If confirmRemove Then
                    ' Display confirmation messsage
                    Dim msg As String = String.Format("Are you sure you want to remove CID '{0}' from your workspace?",
                                                      cidName)
                    If CustomMessageBoxController.ShowMessage(_mainForm, msg, "", "Remove Workspace CID", MessageBoxButtons.YesNo,
                                                 MessageBoxIcon.Information, False, True) = DialogResult.No Then
                        Return
                    End If
                End If

                ' A CID can live inside an SCD, so the manager needs both names to locate it.
                Dim isOK As Boolean = _sclManager.RemoveCID(cidName, scdName, IEDType.Basler)

                If isOK Then
                    _mainForm.uiWorkSpaceTreeList.DeleteNode(node)
                    HandleMessages(String.Format("Workspace CID {0} removed.", cidName))
                    WorkspaceChanged = True

                End If
            Else
                HandleError("Error Removing Workspace CID: No node selected.", Nothing)
            End If

        Catch e As Exception
            HandleError("Error Removing CID.", e)
        End Try

    End Sub
    ''' <summary>
    ''' Renames the specified old cid along with the current SCD to the specified new cid.
    ''' </summary>
    ''' <param name="oldCIDName">The old name of the cid.</param>
    ''' <param name="newCIDName">The new name of the cid.</param>
    ''' <remarks></remarks>
    Public Sub RenameWorkspaceCID(ByVal oldCIDName As String, ByVal newCIDName As String)
        ' The SCD comes from the displayed node, and column 0 of that node is overwritten with
        ' newCIDName. Callers must therefore rename the CID that is currently displayed. Unlike
        ' removal, this does not set WorkspaceChanged.
        Try
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing Then
                Dim scdName As String = GetNodeSCD(CurrentlyDisplayedTreeNode.Node)
                Dim result As Boolean = _sclManager.RenameCID(oldCIDName, scdName, newCIDName, IEDType.Basler)
                If result Then
                    'also need to update node value
                    CurrentlyDisplayedTreeNode.Node.SetValue(0, newCIDName)
                    HandleMessages(String.Format("Workspace CID {0} renamed to {1}.", oldCIDName, newCIDName))
                End If
            Else
                HandleError(String.Format("Error Renaming Workspace CID {0}: No node selected.", oldCIDName), Nothing)
            End If
        Catch ex As Exception
            HandleError(String.Format("Error Renaming Workspace CID {0}.", oldCIDName), ex)
        End Try

    End Sub
    ''' <summary>
    ''' True only for a level-1 leaf whose parent is a root. A standalone CID with no children
    ''' qualifies. An SCD with CIDs fails the HasChildren test, and a CID under an SCD fails because
    ''' its parent's level is 1.
    ''' </summary>
    Public Function WorkpsaceIsEditable() As Boolean
        Dim isEditable As Boolean
        Try
            Dim returnVal As Boolean = True
            If CurrentlyDisplayedTreeNode.Node Is Nothing Then
                returnVal = False
            ElseIf CurrentlyDisplayedTreeNode.Node.Level = 0 OrElse CurrentlyDisplayedTreeNode.Node.HasChildren OrElse CurrentlyDisplayedTreeNode.Node.ParentNode.Level <> 0 Then
                returnVal = False
            End If
            isEditable = returnVal
        Catch ex As Exception
            HandleError("Error Determining Whether Or Not Workspace node Is Editable.", ex)
            isEditable = False
        End Try
        Return isEditable
    End Function
#End Region
#Region " Template Methods "
    ''' <summary>
    ''' Template removal has no SCD or CID choice, so this only guards against Nothing and
    ''' delegates.
    ''' </summary>
    Public Sub RemoveTemplateNode(ByVal node As TreeListNode)

        Try
            If node IsNot Nothing Then
                RemoveTemplateCID(node)
            End If
        Catch ex As Exception
            HandleError("Error Removing User Template Node.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Renames the specified old template cid file to the specified new template cid file name.
    ''' </summary>
    ''' <param name="oldCIDName">The old name of the template cid.</param>
    ''' <param name="newCIDName">The new name of the template cid.</param>
    ''' <remarks></remarks>
    Public Sub RenameTemplateCID(ByVal oldCIDName As String, ByVal newCIDName As String)
        Try
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing Then
                Dim scdName As String = GetNodeSCD(CurrentlyDisplayedTreeNode.Node)

                ' Same as RenameWorkspaceCID, except the manager looks the CID up among the user
                ' CID templates.
                Dim result As Boolean = _sclManager.RenameCID(oldCIDName, scdName, newCIDName, IEDType.UserCIDTemplates)
                If result Then
                    'also need to update node value
                    CurrentlyDisplayedTreeNode.Node.SetValue(0, newCIDName)
                    HandleMessages(String.Format("Template CID {0} renamed to {1}.", oldCIDName, newCIDName))
                End If
            Else
                HandleError(String.Format("Error Renaming Template CID {0}: No node selected.", oldCIDName), Nothing)
            End If
        Catch ex As Exception
            HandleError(String.Format("Error Renaming Template CID {0}.", oldCIDName), ex)
        End Try

    End Sub
    ''' <summary>
    ''' Reads the templates tree's focused node, not the displayed workspace node. Level-0 roots and
    ''' direct children of the node with Id 0 are not editable; every other focused node, deeper
    ''' sub-nodes included, is.
    ''' </summary>
    Public Function TemplateIsEditable() As Boolean
        Dim isEditable As Boolean
        Try
            Dim returnVal As Boolean = True
            Dim selectedtemplateitem As TreeListNode = _mainForm.uiTemplatesTreeList.FocusedNode
            If selectedtemplateitem Is Nothing Then
                returnVal = False
            ElseIf selectedtemplateitem.Level = 0 OrElse selectedtemplateitem.ParentNode.Id = 0 Then
                returnVal = False
            End If

            isEditable = returnVal
        Catch ex As Exception
            HandleError("Error Determining Whether Or Not Template Is Editable.", ex)
            isEditable = False
        End Try
        Return isEditable
    End Function
    Public Sub RemoveTemplateCID(ByVal node As TreeListNode)
        Try
            ' Column 3 is the Editable flag set by RefreshTemplateNodes, so only user templates
            ' pass this test; Basler template rows are never removed here. The ParentNode check
            ' skips the root rows.
            If node IsNot Nothing AndAlso node.ParentNode IsNot Nothing AndAlso CBool(node.GetValue(3)) Then 'only remove if a child of "user templates"
                Dim cidName As String = node.GetValue(0).ToString

                ' Display confirmation messsage
                Dim msg As String = String.Format("Are you sure you want to remove template '{0}' from the User CID Template area?", cidName)
                If CustomMessageBoxController.ShowMessage(_mainForm, msg, "", "Remove User CID Template", MessageBoxButtons.YesNo, MessageBoxIcon.Information, False, True) = DialogResult.No Then
                    Return
                End If


                ' No SCD name applies to templates. AndAlso means the tree node is removed only
                ' after the manager succeeds, and the message appears only if both steps succeed.
                If _sclManager.RemoveCID(cidName, Nothing, IEDType.UserCIDTemplates) AndAlso RemoveTemplateTreeNode(node) Then
                    HandleMessages(String.Format("User CID Template {0} removed.", cidName))
                End If
            End If
        Catch ex As Exception
            HandleError(String.Format("Error removing User CID Template {0}.", ex), Nothing)
        End Try
    End Sub

#End Region


#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Copies the template row into the workspace and returns the new workspace node, or Nothing if
    ''' no copy was made. A row flagged with multiple templates (column 4) first asks the manager
    ''' which device template to use, and stops if no template name comes back.
    ''' </summary>
    Public Function CopyCIDTemplateToWorkspace(ByVal copyNode As TreeListNode) As TreeListNode
        Dim newNode As TreeListNode = Nothing
        Try
            Dim isMultipleTemplate As Boolean = CBool(copyNode.Item(4))
            Dim templateNodeName As String = copyNode.GetValue(0).ToString
            Dim deviceTemplate As New TemplateData 'template cid's can hold multiple templates within them, so they needs to be references as a cid:template
            Dim templatename As String = Nothing

            If isMultipleTemplate Then
                deviceTemplate = _sclManager.GetDeviceTemplateName(copyNode.GetValue(0).ToString)
                ' An empty TemplateName ends the copy before anything is written to the workspace.
                If String.IsNullOrEmpty(deviceTemplate.TemplateName) Then
                    Return Nothing
                Else
                    templatename = deviceTemplate.cidName
                End If
            Else
                ' For a single-template row, deviceTemplate stays a fresh TemplateData, so its
                ' TemplateName and TemplateVersion keep their default values.
                templatename = copyNode.GetValue(0).ToString
            End If

            Dim relayModelName As String = Nothing
            If copyNode.ParentNode.Level <> 0 Then 'lvl 0 is parent root
                relayModelName = copyNode.ParentNode.GetValue(0).ToString 'relay model name should be the parent name
            End If

            ' A root node with Id 0 is taken as the Basler Templates root. Basler copies also
            ' pass the node name and the template name and version; user copies pass only the
            ' file name.
            If copyNode.RootNode.Id = 0 Then
                ' The manager returns the name under which the CID was placed in the workspace;
                ' that name replaces templatename for the steps below.
                templatename = _sclManager.CopyCIDTemplateToWorkspace(TemplateType.Basler, templatename, templateNodeName, deviceTemplate.TemplateName, deviceTemplate.TemplateVersion)
            Else
                templatename = _sclManager.CopyCIDTemplateToWorkspace(TemplateType.User, templatename)
            End If

            ' An empty returned name means nothing was copied, so no workspace node is appended.
            If Not String.IsNullOrEmpty(templatename) Then
                ' The workspace node takes its display name from the template row, but the
                ' IsBasler flag comes from the copied CID as the manager now holds it.
                Dim isBasler As Boolean = _sclManager.WorkspaceCID(templatename, Nothing, True).IsBasler
                newNode = AppendIEDToWorkspace(copyNode.GetValue(0).ToString, templatename, isBasler, 0, isBasler)
            End If
        Catch ex As Exception
            HandleError("Error Copying CID Template To Workspace.", ex)
            Return Nothing
        End Try
        Return newNode
    End Function

    ''' <summary>
    ''' Drop handler for templates dragged onto the workspace tree. The copy happens first; the new
    ''' node is then moved to the index of the node under the cursor. A drop on empty space leaves
    ''' the node where it was appended.
    ''' </summary>
    Public Sub CopyTemplateToWorkspace(sender As Object, e As System.Windows.Forms.DragEventArgs)
        Try
            Dim newNode As TreeListNode = CopyCIDTemplateToWorkspace(_currentDraggingNode)
            If newNode IsNot Nothing Then

                Dim tree As TreeList = DirectCast(sender, TreeList)
                ' Drag event coordinates are in screen space, so they are converted to tree-client
                ' coordinates before hit-testing.
                Dim targetPoint As Point = tree.PointToClient(New Point(e.X, e.Y))
                Dim targetNode As TreeListNode = tree.CalcHitInfo(targetPoint).Node
                'Add the drop target node at the specified index.
                If targetNode IsNot Nothing Then
                    Dim targetN As Integer = tree.GetNodeIndex(targetNode)
                    tree.SetNodeIndex(newNode, targetN)
                End If
                e.Effect = DragDropEffects.None
                _mainForm.uiWorkSpaceTreeList.FocusedNode = newNode
            End If
            ' Focus returns to the workspace tree even when the copy produced no node.
            _mainForm.uiWorkSpaceTreeList.Focus()
        Catch ex As Exception
            HandleError("Error Copying Template To Workspace.", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Drop handler for saving a dragged node as a template. The drop index is worked out before
    ''' SaveCIDTemplate runs, because that call receives it.
    ''' </summary>
    Public Sub SaveTemplate(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Try
            Dim newNode As TreeListNode = Nothing

            Dim tree As TreeList = DirectCast(sender, TreeList)
            Dim targetPoint As Point = tree.PointToClient(New Point(e.X, e.Y))
            Dim targetNode As TreeListNode = tree.CalcHitInfo(targetPoint).Node
            ' -1 marks "no node under the cursor". It is passed to SaveCIDTemplate and also skips
            ' the reorder step below.
            Dim targetN As Integer = -1
            'Add the drop target node at the specified index.
            If targetNode IsNot Nothing Then
                targetN = tree.GetNodeIndex(targetNode)
            End If
            newNode = SaveCIDTemplate(_currentDraggingNode, targetN)
            If newNode IsNot Nothing AndAlso targetN <> -1 Then
                tree.SetNodeIndex(newNode, targetN)
            End If

            e.Effect = DragDropEffects.None
        Catch ex As Exception
            HandleError("Error Saving Template.", ex)
        End Try
    End Sub
#Region " Template Tree Nodes: "

    ''' <summary>
    ''' Rebuilds the template tree from scratch: clear it, append the "Basler Templates" and "User
    ''' Templates" roots, then hang each template under the right root. For example, a template with
    ''' Editable False and two SubNodes becomes a child of the first root with two grandchildren.
    ''' SubNodes are read to one level only.
    ''' </summary>
    Public Sub RefreshTemplateNodes()
        Try
            Dim templates As List(Of TreeNode) = _sclManager.GetAllTemplates()

            Dim parentID As Integer
            _mainForm.uiTemplatesTreeList.ClearNodes()
            ' Root rows carry only name and icon, so their columns 2 to 4 stay empty;
            ' RemoveTemplateCID's ParentNode check keeps these rows out.
            _mainForm.uiTemplatesTreeList.AppendNode(New Object() {"Basler Templates", LEDIcons.None}, -1)
            _mainForm.uiTemplatesTreeList.AppendNode(New Object() {"User Templates", LEDIcons.None}, -1)
            For Each node As TreeNode In templates
                ' Nodes.LastNode and FirstNode are root-level nodes, and template rows are added
                ' as children, so these stay the User and Basler roots for the whole loop.
                If node.Editable Then parentID = _mainForm.uiTemplatesTreeList.Nodes.LastNode.Id 'user templates will get added to last node
                If Not node.Editable Then parentID = _mainForm.uiTemplatesTreeList.Nodes.FirstNode.Id 'basler template
                ' Column order matches what other methods read: 2 IsBasler, 3 Editable, 4
                ' HasMultipleTemplates.
                Dim parentNode As TreeListNode = _mainForm.uiTemplatesTreeList.AppendNode(New Object() {node.DisplayName, node.Icon, node.IsBaslerNode, node.Editable, node.HasMultipleTemplates}, parentID)
                If node.SubNodes IsNot Nothing AndAlso node.SubNodes.Count > 0 Then
                    For Each node2 As TreeNode In node.SubNodes
                        Dim childNode As TreeListNode = _mainForm.uiTemplatesTreeList.AppendNode(New Object() {node2.DisplayName, node2.Icon, node2.IsBaslerNode, node2.Editable, node2.HasMultipleTemplates}, parentNode.Id)
                    Next

                End If
            Next

            _mainForm.uiTemplatesTreeList.ExpandAll()
        Catch ex As Exception
            HandleError("Error Refreshing Template Nodes.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' A parentID of 0 is read as "no parent given" and replaced by the last root, the User
    ''' Templates node. That means a node with Id 0 can never be targeted through this method.
    ''' </summary>
    Private Function AppendTemplateTreeNode(ByVal node As Object, Optional ByVal parentID As Integer = 0) As TreeListNode
        If parentID = 0 Then
            parentID = _mainForm.uiTemplatesTreeList.Nodes.LastNode.Id
        End If
        Dim newnode As TreeListNode = _mainForm.uiTemplatesTreeList.AppendNode(node, parentID)
        ' Only when a TreeListNode with a non-empty column 3 is passed is the template order saved
        ' via UpdateDBTemplateOrder.
        Dim listNode As TreeListNode = TryCast(node, TreeListNode)
        If listNode IsNot Nothing Then
            If listNode.GetValue(3) IsNot Nothing AndAlso listNode.GetValue(3).ToString <> String.Empty Then
                Dim success As Boolean = UpdateDBTemplateOrder()
                ' If saving the order fails, this returns Nothing, though the appended node
                ' remains in the tree.
                If Not success Then newnode = Nothing
            End If
        End If
        _mainForm.uiTemplatesTreeList.ExpandAll()
        Return newnode
    End Function

#End Region


#End Region


End Class
