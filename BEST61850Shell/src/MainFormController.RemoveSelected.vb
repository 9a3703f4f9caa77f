#Region " Imports "

Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Text
Imports Basler.BEST61850.Logic
Imports Basler.BESTCOMS.Communications
Imports Basler.DeviceLibrary
Imports Basler.Updater
Imports Basler.Utilities
Imports BEST61850Shell.MainForm
Imports BEST61850Shell.MainFormController
Imports DevExpress
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Nodes.Operations
Imports System.IO.Ports

#End Region

Partial Public Class MainFormController

#Region " Fields "

#End Region

#Region " Methods "

#Region " Check Network Settings"

    ''' <summary>
    ''' Checks the device's network settings against the CID being uploaded and allows the user to set the device's 
    ''' network settings to match the CID being uploaded, if they are different.
    ''' </summary>
    ''' <param name="cidName">The name of the CID file.</param>
    ''' <returns>True if no discrepancies were found or if the user successfully changed the device's network settings
    ''' to match those of the CID.
    ''' <para />
    ''' <para>False if the user chose not to accept the device's network settings, or if an error occurred while trying
    ''' to retrieve or change the device's network settings.</para></returns>
    Private Function CheckNetworkSettings(ByVal cidName As String, ByVal scdName As String) As Boolean
        ' These two lists run in parallel: the key at each index is read or written with the type
        ' at the same index. The read results are taken by position further down (0 IP, 1 subnet,
        ' 2 gateway, 3 DHCP), so this order has to stay as it is.
        Dim parameterKeys As New List(Of String)
        Dim parameterTypes As New List(Of Basler.Utilities.DeviceDataType)
        Dim differences As New StringBuilder
        Dim updatedValues As New List(Of String)
        Dim continueWithUpload = True

        ' Add the network setting parameters to check.
        parameterKeys.Add(_sclManager.GetDeviceKey("Ip Address", cidName, scdName))
        parameterKeys.Add(_sclManager.GetDeviceKey("Subnet", cidName, scdName))
        parameterKeys.Add(_sclManager.GetDeviceKey("Gateway", cidName, scdName))
        parameterKeys.Add(_sclManager.GetDeviceKey("Use DHCP", cidName, scdName))
        parameterTypes.Add(DeviceDataType.IpAddress)
        parameterTypes.Add(DeviceDataType.IpAddress)
        parameterTypes.Add(DeviceDataType.IpAddress)
        parameterTypes.Add(DeviceDataType.UNSIGNED8)

        Dim networkSettings = _commManager.ReadDataFromDevice(parameterKeys, "Download Network Settings", parameterTypes)
        ' A failed read returns Nothing. In that case the comparison is skipped and the upload is
        ' stopped.
        If networkSettings IsNot Nothing Then
            Dim successfullySet = True

            ' Convert the current values in the device to IP address format, then compare them with the current values 
            ' in the CID being uploaded.
            Dim currentIpAddress = FormatDeviceAddressToIP(networkSettings(0).Value)
            Dim currentSubnet = FormatDeviceAddressToIP(networkSettings(1).Value)
            Dim currentGateway = FormatDeviceAddressToIP(networkSettings(2).Value)
            ' DHCP counts as on only when the device value is exactly 1.
            Dim currentUseDHCP = Convert.ToInt32(networkSettings(3).Value) = 1

            ' Get network settings from new CID.  
            Dim newDeviceSettings = _sclManager.WorkspaceCID(cidName, scdName)

            ' Compare current device settings with new CID network settings.
            ' Build the list of parameter values being set if they do not match.
            parameterKeys.Clear()
            parameterTypes.Clear()
            ' The lists are cleared and reused for the write. Only settings that differ are added,
            ' each with its key, type and value at the same index. The write order (IP, gateway,
            ' subnet, DHCP) does not need to match the read order.
            If currentIpAddress <> newDeviceSettings.IEDProperties.IPAddress Then
                differences.AppendLine("IP Address")
                parameterKeys.Add(_sclManager.GetDeviceKey("Ip Address", cidName, scdName))
                parameterTypes.Add(DeviceDataType.IpAddress)
                Dim formattedVal As String = ""
                successfullySet = successfullySet And FormatIPtoDeviceAddress(newDeviceSettings.IEDProperties.IPAddress, formattedVal)
                updatedValues.Add(formattedVal)
            End If
            If currentGateway <> newDeviceSettings.IEDProperties.Gateway Then
                differences.AppendLine("Gateway Address")
                parameterKeys.Add(_sclManager.GetDeviceKey("Gateway", cidName, scdName))
                parameterTypes.Add(DeviceDataType.IpAddress)
                Dim formattedVal As String = ""
                successfullySet = successfullySet And FormatIPtoDeviceAddress(newDeviceSettings.IEDProperties.Gateway, formattedVal)
                updatedValues.Add(formattedVal)
            End If
            If currentSubnet <> newDeviceSettings.IEDProperties.Subnet Then
                differences.AppendLine("Subnet Address")
                parameterKeys.Add(_sclManager.GetDeviceKey("Subnet", cidName, scdName))
                parameterTypes.Add(DeviceDataType.IpAddress)
                Dim formattedVal As String = ""
                successfullySet = successfullySet And FormatIPtoDeviceAddress(newDeviceSettings.IEDProperties.Subnet, formattedVal)
                updatedValues.Add(formattedVal)
            End If
            ' DHCP counts as a difference whenever it is on. The value "0" turns it off, so the
            ' static addresses from the CID take effect.
            If currentUseDHCP Then
                differences.AppendLine("Use DHCP")
                parameterKeys.Add(_sclManager.GetDeviceKey("Use DHCP", cidName, scdName))
                parameterTypes.Add(DeviceDataType.UNSIGNED8)
                updatedValues.Add("0")
            End If


            ' If there is a difference between the device network settings and the CID network settings, then
            ' allow the user to change the device network settings to the CID network settings.
            If parameterKeys.Count > 0 Then
                Dim message As String
                If successfullySet Then
                    message = String.Format("There are differences between the network settings in the device " _
                    & "and the CID you are trying to upload.  Would you like to change the network settings " _
                    & "that are different in the device to match those in the CID you are trying to upload?  " _
                    & "Note: This will require Admin access.", Global.Microsoft.VisualBasic.vbCrLf)
                    Dim response = CustomMessageBoxController.ShowMessage(_mainForm, message, "The following network settings are different:" _
                    & Global.Microsoft.VisualBasic.vbCrLf & differences.ToString(), "Network Settings Are Different", MessageBoxButtons.YesNoCancel,
                                                    MessageBoxIcon.Information)
                    ' Only Yes changes the device, and only after administrator access has been
                    ' confirmed. If access is not granted, or the write fails, the upload still
                    ' goes ahead with continueWithUpload left True. No leaves the device
                    ' unchanged and goes on with the upload. Only Cancel stops it.
                    If response = DialogResult.Yes Then
                        Dim deviceRules = DeviceRulesFactory.GetDeviceRules(_connectDeviceName)
                        If _commManager.CheckAccessLevel(ISecurity.AccessLevels.AdministratorAccess, deviceRules.EnforceAllCaps(_connectedDeviceCC)) Then
                            If Not _commManager.SendDataToDevice(parameterKeys, updatedValues, "Update Network Settings", parameterTypes) Then
                                HandleError("Failed to set device network settings.")
                            End If
                        End If
                    ElseIf response = DialogResult.Cancel Then
                        continueWithUpload = False
                    End If
                Else
                    ' Format error
                    message = String.Format("There are problems with the network settings in you CID." &
                                            "{0}The network settings will not be set in the device." &
                                            "{0}Do you want to continue with the upload of the CID?", Global.Microsoft.VisualBasic.vbCrLf)

                    ' When a CID address could not be converted, nothing is written to the device.
                    ' The user can only choose between uploading anyway and stopping.
                    Dim response = CustomMessageBoxController.ShowMessage(_mainForm, message, "", "Network Setting Problems",
                                                                          MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                    If response = DialogResult.No Then
                        continueWithUpload = False
                    End If
                End If
            End If
        Else
            AddToLog("Unable to check network settings.", Drawing.Color.Red)
            continueWithUpload = False
        End If

        Return continueWithUpload

    End Function

    Private Function FormatDeviceAddressToIP(ByVal value As String) As String
        Dim returnValue As String = "0.0.0.0"
        Try
            Dim tempIP As New System.Net.IPAddress(Convert.ToInt64(value))
            returnValue = String.Format("{0}.{1}.{2}.{3}", tempIP.GetAddressBytes()(3).ToString,
                                        tempIP.GetAddressBytes()(2).ToString,
                                        tempIP.GetAddressBytes()(1).ToString,
                                        tempIP.GetAddressBytes()(0).ToString)
        Catch ex As Exception
            HandleError("Network Setting In Device Not Formatted Correctly", ex)
        End Try
        Return returnValue
    End Function

    Private Function FormatIPtoDeviceAddress(ByVal value As String, ByRef formattedValue As String) As Boolean
        formattedValue = "0.0.0.0"
        Dim returnValue As Boolean = True
        Dim ipOctets As String()
        Dim tempLong As Int64
        Try
            ipOctets = value.Split("."c)
            tempLong = tempLong + Convert.ToInt64(ipOctets(3))
            tempLong = tempLong + 256 * Convert.ToInt64(ipOctets(2))
            ' Math.Pow returns a Double. CLng converts it back exactly, because every product here
            ' stays below 2^53.
            tempLong = tempLong + CLng(Math.Pow(256, 2) * Convert.ToInt64(ipOctets(1)))
            tempLong = tempLong + CLng(Math.Pow(256, 3) * Convert.ToInt64(ipOctets(0)))
            Dim tempIP As New System.Net.IPAddress(tempLong)
            formattedValue = BinaryUtils.ByteArrayToUInt32(tempIP.GetAddressBytes()).ToString
        Catch ex As Exception
            HandleError(String.Format("Network Settings In CID Not Formatted Correctly (value: {0})", value), ex)
            returnValue = False
        End Try
        Return returnValue
    End Function

#End Region


#Region " Populate IED Info"

    ''' <summary>
    ''' A method for testing if a Node is fully validated or not.
    ''' </summary>
    ''' <param name="Node">The node to check</param>
    ''' <returns>True if it is fully validated, 
    ''' <para>False otherwise.</para></returns>
    Public Shared Function NodeIsValidated(ByVal node As TreeListNode) As Boolean
        ' The value in column 1 is checked before it is cast to LEDIcons, so a node with no status
        ' counts as not validated.
        Return ((node.GetValue(1) IsNot Nothing) AndAlso (CType(node.GetValue(1), LEDIcons) = LEDIcons.Good))
    End Function


    ''' <summary>
    ''' Populates all the Summary Grids. Note: This does NOT update the Workspace Cid from the controls.  That only happens with a Download, or Save.        
    ''' </summary>
    ''' <param name="iedName">The name of the IED used in it's basic CID.</param>
    ''' <param name="iedType">Template or Workspace.</param>
    ''' <param name="templateType">Used to tell which template type we are populating. It can be ICD or SCL.
    ''' This is only needed when the IEDType is Template. It should be set to NotSet if this is the Workspace tree.</param>
    ''' <param name="iedIsEditable">To let the user delete published or subscribed goose.</param>
    ''' <param name="scdName">The name of the SCD that contains the IED.</param>
    Public Sub PopulateIEDInfo(iedName As String, ByVal iedType As SCLManager.IEDType, ByVal templateType As _
                               SCLManager.TemplateType, ByVal iedIsEditable As Boolean, Optional scdName As String = Nothing)
        ' Only a Basler IED from the workspace is flagged as editable. The iedIsEditable argument
        ' is passed separately to each tab.
        Dim cid As EasyIED
        Select Case iedType
            Case SCLManager.IEDType.TemplateIED
                cid = _sclManager.TemplateCID(templateType, iedName)
            Case SCLManager.IEDType.WorkspaceIED
                cid = _sclManager.WorkspaceCID(iedName, scdName)
            Case Else
                cid = Nothing
        End Select

        If cid IsNot Nothing Then
            If cid.IsBasler AndAlso iedType = SCLManager.IEDType.WorkspaceIED Then
                _displayedIEDIsEditable = True
            Else
                _displayedIEDIsEditable = False
            End If
            PopulateDeviceInfoTab(cid, iedType, templateType, iedIsEditable)
            PopulatePublishedGooseTab(cid, iedType, templateType, iedIsEditable)
            PopulateSubscribedGooseTab(cid, iedType, templateType, iedIsEditable)
            PopulateDatasetTab(cid, iedType, templateType, iedIsEditable)
            PopulateReportControlTab(cid, iedType, templateType, iedIsEditable)
            PopulateFileViewerTab(iedName, scdName, iedType, templateType)
            PopulateDeadbandsTab(cid, iedType, templateType, iedIsEditable)
        Else
            ' When no CID is found, every tab is still populated with Nothing, so the previous
            ' IED's details are not left on screen.
            _displayedIEDIsEditable = False
            PopulateDeviceInfoTab(Nothing, iedType, templateType, iedIsEditable)
            PopulatePublishedGooseTab(Nothing, iedType, templateType, iedIsEditable)
            PopulateSubscribedGooseTab(Nothing, iedType, templateType, iedIsEditable)
            PopulateDatasetTab(Nothing, iedType, templateType, iedIsEditable)
            PopulateReportControlTab(Nothing, iedType, templateType, iedIsEditable)
            PopulateFileViewerTab(Nothing, scdName, iedType, templateType)
            PopulateDeadbandsTab(Nothing, iedType, templateType, iedIsEditable)
        End If
    End Sub

    ''' <summary>
    ''' When a Workspace Validated Device is clicked. The summary grids are populated with the information for that IED.   
    ''' </summary>
    ''' <param name="type">The tree type, Workspace or Template</param>
    ''' <param name="templateType">Tells if this is an ICD or SCL template.</param>
    Public Sub PopulateIEDInfoForCurrentCID(type As SCLManager.IEDType, templateType As SCLManager.TemplateType)
        Dim cidName As String = Nothing
        Dim scdName As String = Nothing
        PopulateCIDAndSCDVariables(cidName, scdName, type, Nothing)
        PopulateIEDInfo(cidName, type, templateType, CurrentlyDisplayedTreeNode.ValidAddEditNode, scdName)
    End Sub

    ''' <summary>
    ''' When a Node is selected it's attributes are populated in the datagrid.
    ''' </summary>
    ''' <param name="node">The selected network</param>
    Public Sub PopulateNodeAttributes(ByVal node As TreeListNode)
        ' A node without an Attributes value produces an empty table, which clears the grid rather
        ' than leaving the previous node's attributes in place.
        Dim tempTable As New DataTable
        tempTable.Columns.Add("AttributeName")
        tempTable.Columns.Add("AttributeValue")

        Dim attributes As Attributes
        If node.GetValue("Attributes") IsNot Nothing Then
            attributes = DirectCast(node.GetValue("Attributes"), Attributes)
        Else
            attributes = New Attributes()
        End If

        If attributes.Attribute IsNot Nothing Then
            For Each attribute In attributes.Attribute
                tempTable.Rows.Add(attribute.Name, attribute.Value)
            Next
        End If
        _mainForm.dgvAttributes.DataSource = tempTable
    End Sub
#End Region

#Region " SCD Tree"

    ''' <summary>
    ''' A function to get the SCD name relevant to the provided node.
    ''' </summary>
    ''' <param name="node">The node beneath which the SCD name will be retrieved.</param>
    ''' <returns>The SCD name if the node is an IED, otherwise Nothing.</returns>
    Private Shared Function GetNodeSCD(ByVal node As TreeListNode) As String
        ' if the selected node is a device
        If node.Level = 2 Then
            ' get the parent (network) node of the device node
            Return node.ParentNode(0).ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Each "*" in the model number matches any character at that position in the style number.
    ''' Characters past the end of the model number are ignored. For example, "a*c" matches "ABCxyz"
    ''' but not "ABDxyz". "And" keeps the loop going over every position even after a mismatch, and
    ''' the result is the same.
    ''' </summary>
    Public Shared Function CompareStyleNumbers(modelNum As String, styleNumber As String) As Boolean
        Dim allMatch As Boolean = True
        ' setting everything to lowercase makes the comparison case insensitive
        modelNum = modelNum.ToLower
        styleNumber = styleNumber.ToLower
        ' Handle exactly the same as the Shell drop downs, which compare the Model Number with the Style Number string, char by char.
        ' Note that if for any reason the Style Number is shorter than the Model Number, this code will throw an out of range exception.
        ' This appears to be the same behavior as the Shell.
        For x As Integer = 0 To modelNum.Length - 1
            If Not modelNum(x) = "*"c Then
                allMatch = allMatch And (modelNum(x) = styleNumber(x))
            End If
        Next
        Return allMatch
    End Function

#End Region

#Region " Select App Version "

    ''' <summary>
    ''' Selects the version of the device application.
    ''' </summary>
    Public Sub SelectDeviceApplicationVersion()
        Try
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing AndAlso CurrentlyDisplayedTreeNode.ValidAddEditNode Then
                Dim cidName As String = Nothing
                Dim scdName As String = Nothing
                PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.WorkspaceIED, Nothing)

                ' Check to see if there is a CID name.  This variable will be Nothing if there is no SCD name.
                If cidName Is Nothing Then
                    Exit Sub
                End If

                Dim originalVersion As Integer = _sclManager.GetICDTemplateVersion(cidName, scdName)
                Dim deviceVersionData = _sclManager.GetDeviceVersionData(cidName, scdName)
                ' The workspace changes only when the user confirms a version different from the
                ' original and ModifyICDTemplateVersion succeeds. In that case the IED is
                ' redisplayed and marked as needing upload.
                Using versionSelectionDialog As New AppVersionSelectionView(originalVersion, deviceVersionData)
                    If versionSelectionDialog.ShowDialog(_mainForm) = DialogResult.OK Then
                        If versionSelectionDialog.SelectedVersion <> originalVersion Then
                            Dim result As Boolean = _sclManager.ModifyICDTemplateVersion(cidName, scdName, originalVersion, versionSelectionDialog.SelectedVersion)
                            If result Then
                                PopulateIEDInfo(cidName, SCLManager.IEDType.WorkspaceIED, SCLManager.TemplateType.NotSet, True, scdName)
                                UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.NeedsUpload)
                                WorkspaceChanged = True
                            End If
                        End If
                    End If
                End Using
            End If
        Catch ex As Exception
            HandleError("Error changing the device application version.", ex)
        End Try
    End Sub

#End Region

#Region " Published Goose "

    ''' <summary>
    ''' Checks to see if another node with the same name already exists at the level of the given node.
    ''' </summary>
    ''' <param name="treeList">The tree that the check will be done on</param>
    ''' <param name="newNode">The node to check its children</param>
    ''' <param name="iedType">The type of IED being added</param>
    ''' <returns>True if the Node is in the list, False if it is not.</returns>
    Public Function NodeAlreadyInList(ByVal treeList As TreeList, ByVal newNode As TreeListNode, ByVal iedType As SCLManager.IEDType) As Boolean
        ' The template tree is searched under its last root node and the workspace tree under its
        ' first.
        Dim returnValue As Boolean = False
        Dim network As TreeListNodes

        If iedType = SCLManager.IEDType.TemplateIED Then
            network = treeList.Nodes.LastNode.Nodes
        Else
            network = treeList.Nodes.FirstNode.Nodes
        End If

        Select Case newNode.Level
            Case 1    ' Checks all IEDs in a SCD.
                ' At level 1, a node is a duplicate only if the name matches ignoring case and
                ' both nodes either have children or both have none. The Id check keeps the node
                ' from matching itself. Any other level returns False.
                For Each iedNode As TreeListNode In network
                    If (iedNode.Id <> newNode.Id) AndAlso
                        (iedNode.GetValue(0).ToString.ToLower = newNode.GetValue(0).ToString.ToLower) AndAlso
                        (iedNode.HasChildren = newNode.HasChildren) Then
                        returnValue = True
                    End If
                Next
            Case 2    ' Checks all devices in an IED.
                ' For each sub network node in each SCD node
                For Each subNetwork As TreeListNode In network
                    ' At level 2, only the devices under the new node's own parent are compared.
                    ' The search stops once that parent has been handled.
                    If subNetwork.Id = newNode.ParentNode.Id Then
                        ' For each device node in each network
                        For Each iedNode As TreeListNode In subNetwork.Nodes
                            If (iedNode.Id <> newNode.Id) AndAlso
                                (iedNode.GetValue(0).ToString.ToLower = newNode.GetValue(0).ToString.ToLower) Then
                                returnValue = True
                            End If
                        Next
                        Exit For
                    End If
                Next
        End Select

        If returnValue Then
            HandleError($"IED Name {newNode.GetValue(0).ToString} Already Exists.", Nothing)
        End If

        Return returnValue
    End Function

    Private Function GetGoosePublishDataFromSelected() As GoosePublishData
        Dim gpd As GoosePublishData
        If _mainForm.gvPublishedGoose.RowCount > 0 Then
            Dim row As DataRowView = TryCast(_mainForm.gvPublishedGoose.GetRow(_mainForm.gvPublishedGoose.GetSelectedRows()(0)), DataRowView)
            If row IsNot Nothing Then
                ' Column 1 is not used to build the publish data.
                gpd = New GoosePublishData(row(0).ToString(), ' cb name
                                            row(2).ToString(), ' app id
                                            row(3).ToString(), ' dest mac
                                            row(4).ToString(), ' vlan id
                                            row(5).ToString(), ' vlan priority
                                            row(6).ToString(), ' min time
                                            row(7).ToString(), ' max time
                                            row(8).ToString(), ' data set
                                            Nothing, ' details
                                            If(row(9) IsNot Nothing, CDec(row(9)), CDec("65536"))) ' Config Version (Nothing would be better, but it breaks other things)
            Else
                gpd = Nothing
            End If
        Else
            gpd = Nothing
        End If
        Return gpd
    End Function

    Private Function GetDatasetDataFromSelected() As DatasetData
        Dim dd As DatasetData
        If _mainForm.gvDataset.RowCount > 0 Then
            Dim row As DataRowView = TryCast(_mainForm.gvDataset.GetRow(_mainForm.gvDataset.GetSelectedRows()(0)), DataRowView)
            If row IsNot Nothing Then
                ' Read in existing FCD Data
                Dim fcda As New List(Of DatasetDataDetails)
                ' Every row currently in gvFCDA is read, and those rows become the members of the
                ' dataset being removed.
                For i As Integer = 0 To _mainForm.gvFCDA.RowCount - 1
                    Dim fRow As DataRowView = TryCast(_mainForm.gvFCDA.GetRow(i), DataRowView)
                    If fRow IsNot Nothing Then
                        fcda.Add(New DatasetDataDetails(fRow(0).ToString(), ' EmptyParent
                                                        New LogicalNodeData(Nothing, fRow(2).ToString(),
                                                                            fRow(1).ToString(), fRow(3).ToString()), ' EmptySCDName
                                                        fRow(5).ToString(), ' CDCName
                                                        fRow(6).ToString(), ' DAName
                                                        fRow(4).ToString())) ' FC
                    End If
                Next
                dd = New DatasetData(row(0).ToString(), ' LDInst
                                     row(1).ToString(), ' Dataset Name
                                     fcda)
            Else
                dd = Nothing
            End If
        Else
            dd = Nothing
        End If
        Return dd
    End Function

#End Region

#Region " Remove Elements"

    ''' <summary>
    ''' This removes a Dataset from the CID that is currently loaded in the current tree node.  
    ''' </summary>
    ''' <returns>True if it completed successfully, false otherwise.</returns>
    Public Function RemoveSelectedDataset(Optional ignoreConstraints As Boolean = False) As Boolean
        Try
            ' Ensure there is a SCL file selected.
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing AndAlso CurrentlyDisplayedTreeNode.ValidAddEditNode Then
                Dim datasetData As DatasetData = GetDatasetDataFromSelected()
                If datasetData Is Nothing Then
                    Return False
                Else
                    ' The selected index is captured before PopulateIEDInfo rebuilds the grids, so
                    ' focus can be put back at the same position afterwards.
                    Dim currentRowIndex As Integer = _mainForm.gvDataset.GetSelectedRows()(0)

                    ' Populate the cid and scd names to remove the dataset
                    Dim cidName As String = Nothing
                    Dim scdName As String = Nothing
                    PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.WorkspaceIED, Nothing)

                    ' Check to see if there is a CID name.  This variable will be Nothing if there is no SCD name.
                    If cidName Is Nothing Then
                        Return False
                    End If

                    ' ignoreConstraints is passed through unchanged to SCLManager.RemoveDataset.
                    If _sclManager.RemoveDataset(cidName, scdName, datasetData, ignoreConstraints) Then
                        PopulateIEDInfo(cidName, SCLManager.IEDType.WorkspaceIED, SCLManager.TemplateType.NotSet, True, scdName)
                        UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.NeedsUpload)
                        _mainForm.gvDataset.FocusedRowHandle = currentRowIndex
                        WorkspaceChanged = True
                        Return True
                    End If

                    Return False
                End If
            End If
            Return False
        Catch ex As Exception
            HandleError("Error Removing Dataset.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This removes the selected publish goose from the CID that is currently loaded in the current tree node.  
    ''' </summary>
    ''' <returns>True if it completed successfully, false otherwise.</returns>
    Public Function RemoveSelectedPublishedGoose() As Boolean
        Try
            ' Ensure there is a SCL file selected.
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing AndAlso CurrentlyDisplayedTreeNode.ValidAddEditNode Then
                Dim gooseData As GoosePublishData = GetGoosePublishDataFromSelected()
                If gooseData Is Nothing Then
                    Return False
                Else
                    Dim currentRowIndex As Integer = _mainForm.gvPublishedGoose.GetSelectedRows()(0)
                    Return RemovePublishedGoose(gooseData.CBName, currentRowIndex)
                End If
            End If
            Return False
        Catch ex As Exception
            HandleError("Error Removing GOOSE Publish.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This removes the specified publish goose from the CID that is currently loaded in the current tree node.  
    ''' </summary>
    ''' <param name="goosePublishName">The GOOSE Publish name to remove.</param>
    ''' <param name="rowIndex">The index of the row that was selected in the Summary Grid</param>
    Public Function RemovePublishedGoose(ByVal goosePublishName As String, ByVal rowIndex As Integer) As Boolean
        Try
            ' Ensure there is a SCL file selected.
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing AndAlso CurrentlyDisplayedTreeNode.ValidAddEditNode Then
                Dim cidName As String = Nothing
                Dim scdName As String = Nothing
                PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.WorkspaceIED, Nothing)

                ' Check to see if there is a CID name.  This variable will be Nothing if there is no SCD name.
                If cidName Is Nothing Then
                    Return False
                End If

                If _sclManager.RemovePublishedGoose(cidName, scdName, goosePublishName, SCLManager.IEDType.WorkspaceIED) Then
                    PopulateIEDInfo(cidName, SCLManager.IEDType.WorkspaceIED, SCLManager.TemplateType.NotSet, True, scdName)
                    UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.NeedsUpload)
                    ' A rowIndex of -1 means the caller has no row to refocus.
                    If rowIndex <> -1 Then
                        _mainForm.gvPublishedGoose.FocusedRowHandle = rowIndex
                    End If
                    WorkspaceChanged = True
                    Return True
                End If

                Return False
            End If
            Return False
        Catch ex As Exception
            HandleError("Error Removing GOOSE Publish.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a GooseSubscribeData build from current values in the readonly summary grid on the subscribed tab.
    ''' </summary>
    ''' <returns>GooseSubscribeData that represents a row in the grid.</returns>
    Private Function GetGooseSubscribedDataFromSelected() As GooseSubscribeData
        Dim gsd As GooseSubscribeData
        If _mainForm.gvSubscribedGooseDestinationView.RowCount > 0 Then
            Dim rowIndex As Integer = _mainForm.gvSubscribedGooseDestinationView.GetSelectedRows()(0)
            Dim rowDest As DataRowView = TryCast(_mainForm.gvSubscribedGooseDestinationView.GetRow(rowIndex), DataRowView)
            ' The destination and source views are expected to stay row-aligned, so the same index
            ' picks the matching row in each. Both rows must exist, or Nothing is returned.
            Dim rowSor As DataRowView = TryCast(_mainForm.gvSubscribedGooseSourceView.GetRow(rowIndex), DataRowView)
            If rowDest IsNot Nothing AndAlso rowSor IsNot Nothing Then
                gsd = New GooseSubscribeData(New SubscribeSource(rowSor(0).ToString(),
                                                                 rowSor(1).ToString(),
                                                                 rowSor(2).ToString(),
                                                                 rowSor(3).ToString(),
                                                                 rowSor(4).ToString()),
                                             New SubscribeDestination(rowDest(0).ToString(),
                                                                      rowDest(1).ToString(),
                                                                      rowDest(2).ToString()))
            Else
                gsd = Nothing
            End If
        Else
            gsd = Nothing
        End If
        Return gsd
    End Function

    ''' <summary>
    ''' This removes a Subscribed Goose from the CID from the tree node selected in the tree.
    ''' </summary>
    ''' <returns>True if it completed successfully, false otherwise.</returns>
    Public Function RemoveSelectedSubscribedGoose() As Boolean
        Try
            ' Ensure there is a SCL file selected.
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing AndAlso CurrentlyDisplayedTreeNode.ValidAddEditNode Then
                Dim gooseData As GooseSubscribeData = GetGooseSubscribedDataFromSelected()
                If gooseData Is Nothing Then
                    Return False
                Else
                    Dim currentRowIndex As Integer = _mainForm.gvSubscribedGooseDestinationView.GetSelectedRows()(0)

                    ' Populate the cid and scd names to remove the goose subscribed.
                    Dim cidName As String = Nothing
                    Dim scdName As String = Nothing
                    PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.WorkspaceIED, Nothing)

                    ' Check to see if there is a CID name.  This variable will be Nothing if there is no SCD name.
                    If cidName Is Nothing Then
                        Return False
                    End If

                    If _sclManager.RemoveSubscribedGoose(cidName, scdName, gooseData, SCLManager.IEDType.WorkspaceIED) Then
                        PopulateIEDInfo(cidName, SCLManager.IEDType.WorkspaceIED, SCLManager.TemplateType.NotSet, True, scdName)
                        UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.NeedsUpload)
                        _mainForm.gvSubscribedGooseDestinationView.FocusedRowHandle = currentRowIndex
                        _mainForm.gvSubscribedGooseSourceView.FocusedRowHandle = currentRowIndex
                        WorkspaceChanged = True
                        Return True
                    End If

                    Return False
                End If
            End If
            Return False
        Catch ex As Exception
            ' After the error is handled, the function falls through and returns the default
            ' False.
            HandleError("Error Removing GOOSE Subscribe.", ex)
        End Try
    End Function

    Private Function GetReportControlDataFromSelected() As ReportControlData
        Dim rcd As ReportControlData
        If _mainForm.gvReportControls.RowCount > 0 Then
            Dim row As DataRowView = TryCast(_mainForm.gvReportControls.GetRow(_mainForm.gvReportControls.GetSelectedRows()(0)), DataRowView)
            If row IsNot Nothing Then
                ' The grid columns do not map to the constructor arguments in order. Column 1
                ' comes first and column 0 fifth, 9 comes before 8, and 10 and 15 come near the
                ' end. Keep this mapping in step with the ReportControlData constructor whenever
                ' grid columns are added or moved. A column value that cannot be cast throws to
                ' the caller, which catches it.
                rcd = New ReportControlData(row(1).ToString(),
                                            CType(row(2), UInteger),
                                            row(3).ToString(),
                                            CType(row(4), UInteger),
                                            row(0).ToString(),
                                            CType(row(5), Boolean),
                                            CType(row(6), UInteger),
                                            CType(row(7), Boolean),
                                            CType(row(9), Boolean),
                                            CType(row(8), Boolean),
                                            CType(row(11), Boolean),
                                            CType(row(12), Boolean),
                                            CType(row(13), Boolean),
                                            CType(row(14), Boolean),
                                            CType(row(16), Boolean),
                                            CType(row(17), Boolean),
                                            CType(row(10), Boolean),
                                            CType(row(15), Boolean),
                                            CType(row(18), UInteger))
            Else
                rcd = Nothing
            End If
        Else
            rcd = Nothing
        End If
        Return rcd
    End Function

    ''' <summary>
    ''' Removes the selected report control from the CID.
    ''' </summary>
    ''' <returns>True if successfully removed, False if it fails.</returns>
    Public Function RemoveSelectedReportControl() As Boolean
        Try
            ' Ensure there is a SCL file selected.
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing AndAlso CurrentlyDisplayedTreeNode.ValidAddEditNode Then
                Dim reportControlData As ReportControlData = GetReportControlDataFromSelected()
                If reportControlData Is Nothing Then
                    Return False
                Else
                    Dim currentRowIndex As Integer = _mainForm.gvReportControls.GetSelectedRows()(0)
                    Return RemoveReportControl(reportControlData.Name, currentRowIndex)
                End If
            End If
            Return False
        Catch ex As Exception
            HandleError("Error Removing Report Control.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the specified report control from the CID.
    ''' </summary>
    ''' <param name="reportControlName">The name of the report control to remove.</param>
    ''' <param name="rowIndex">The index of the row that is expected to be focused after
    ''' the report control is removed.</param>
    ''' <returns>True if successfully removed, False if it fails.</returns>
    Public Function RemoveReportControl(ByVal reportControlName As String, ByVal rowIndex As Integer) As Boolean
        Try
            ' Ensure there is a SCL file selected.
            If CurrentlyDisplayedTreeNode.Node IsNot Nothing AndAlso CurrentlyDisplayedTreeNode.ValidAddEditNode Then
                Dim cidName As String = Nothing
                Dim scdName As String = Nothing
                PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.WorkspaceIED, Nothing)

                ' Check to see if there is a CID name.  This variable will be Nothing if there is no SCD name.
                If cidName Is Nothing Then
                    Return False
                End If

                If _sclManager.RemoveReportControl(cidName, scdName, reportControlName) Then
                    PopulateIEDInfo(cidName, SCLManager.IEDType.WorkspaceIED, SCLManager.TemplateType.NotSet, True, scdName)
                    UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.NeedsUpload)
                    If rowIndex <> -1 Then
                        _mainForm.gvReportControls.FocusedRowHandle = rowIndex
                    End If
                    WorkspaceChanged = True
                    Return True
                End If

                Return False
            End If
            Return False
        Catch ex As Exception
            HandleError("Error Removing Report Control.", ex)
            Return False
        End Try
    End Function

#End Region


#End Region

#Region " Properties "

#End Region

End Class
