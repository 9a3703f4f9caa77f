' Runs the workspace and template tree menus and the device transfer work: it validates a
' workspace CID, uploads it to a connected device and downloads a CID from a device. An upload or
' download first connects and records the device name, then checks code compatibility, IEC 61850
' style support and template version in that order, and always disconnects afterwards. The private
' fields _connectDeviceName and _connectedDeviceCC tie these steps together.
' GetCommunicationCommonKeys and CheckDeviceCC fill them in, later checks read them, and
' DisconnectFromDevice resets them. Failures are reported through HandleError, AddToLog or message
' boxes rather than thrown to the caller.
Imports System.IO
Imports System.Xml
Imports Basler.BEST61850.Logic
Imports Basler.BESTCOMS.CustomControls
Imports Basler.BESTCOMS.Communications
Imports Basler.Utilities
Imports Basler.DeviceLibrary
Imports DevExpress.XtraBars
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes


Partial Public Class MainFormController

#Region "Private Vars"
#End Region

#Region "Private Properties"


#End Region

#Region "Public Properties"



#End Region

#Region "Enumerations"


#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Looks up the CID and SCD names for the node, validates it, sets the node's LED icon green or
    ''' red, and returns the result. Any other result, or a Nothing node, gives NA and leaves the
    ''' icon as it was. WorkspaceChanged is set even when validation fails, because validation can
    ''' rewrite workspace data.
    ''' </summary>
    Public Function ValidateCurrentNode(nodeToValidate As TreeListNode) As Validated
        If Not nodeToValidate Is Nothing Then
            Dim curCIDName As String = Nothing
            Dim curSCDName As String = Nothing
            ' Both name variables start as Nothing and are filled by reference. For a CID that
            ' sits directly under the workspace, curSCDName may stay Nothing.
            PopulateCIDAndSCDVariables(nodeToValidate, curCIDName, curSCDName, Basler.BEST61850.Logic.SCLManager.IEDType.Workspace, Nothing)
            Dim result As Validated = Me.ValidateCID(nodeToValidate, curCIDName, curSCDName)
            WorkspaceChanged = True

            Select Case result
                Case Validated.Yes
                    UpdateCIDIcon(nodeToValidate, LEDIcons.GreenLED)
                    Return Validated.Yes
                Case Validated.No
                    UpdateCIDIcon(nodeToValidate, LEDIcons.RedLED)
                    Return Validated.No
                Case Else
                    Return Validated.NA
            End Select
        Else
            Return Validated.NA
        End If
    End Function

    ''' <summary>
    ''' Compares each report control's ReportID with the path built from the CID, SCD and control
    ''' name. For a standalone CID (scdName Nothing), a mismatched ID is replaced by that path, and
    ''' it counts as an error only if the path is over 65 characters. Inside an SCD nothing is
    ''' rewritten, and any mismatch is an error.
    ''' </summary>
    Private Function ValidateReportIDNames(cidName As String, scdName As String) As Validated
        Dim numOfReportsInError As Int32
        Dim invalidReportIDs As List(Of String) = New List(Of String)()
        ' The CID is fetched once, before the loop, so the controls removed and re-added below
        ' change the manager's copy rather than this list as it is walked.
        Dim cid As EasyIED = _sclManager.WorkspaceCID(cidName, scdName, True)

        For Each rptControl As ReportControlData In cid.ReportControls
            Dim curRptControlPath As String = GetReportControlPathForCID(cidName, scdName, rptControl.Name)
            ' Example: a control named rpt1 whose ReportID already equals its computed path is
            ' skipped entirely and never counted.
            If rptControl.ReportID <> curRptControlPath Then

                ' ReportControlData is rebuilt with every field copied and only the ReportID set
                ' to the path. It is then swapped in by remove-then-add under the same name.
                If scdName Is Nothing Then
                    Dim newRptData As ReportControlData = New ReportControlData(rptControl.Name, rptControl.ConfRev, rptControl.DatasetName, rptControl.IntegretyPeriod,
                  curRptControlPath, rptControl.Buffered, rptControl.BufferTime, rptControl.DataChange, rptControl.QualityChange, rptControl.DataUpdate, rptControl.SequenceNumber, rptControl.TimeStamp, rptControl.DataSet, rptControl.ReasonCode, rptControl.EntryID, rptControl.ConfigurationReference, rptControl.Period, rptControl.DataReference, rptControl.MaxEnabledReport)

                    _sclManager.RemoveReportControl(cidName, scdName, rptControl.Name)
                    _sclManager.AddReportControl(cidName, scdName, newRptData)
                End If

                ' Or evaluates both sides. A 70-character path in a standalone CID is counted even
                ' though its ID was just rewritten, while a 40-character one is silently
                ' corrected.
                If curRptControlPath.Length > 65 Or Not scdName Is Nothing Then
                    invalidReportIDs.Add(rptControl.Name)
                    numOfReportsInError += 1
                End If
            End If
        Next

        ' Only the count decides the result; the list of names is used just for the message below.
        If numOfReportsInError = 0 Then
            Return Validated.Yes
        Else

            Dim message As String
            If scdName Is Nothing Then
                message = "The following Report Controls have Report ID's that are longer than 65 characters"
            Else
                message = "The following Report Controls have Report ID's that are invalid or longer than 65 characters"

            End If

            ' Names follow a blank line, one per line, so the dialog lists every failing control.
            message += vbCrLf & vbCrLf
            For Each name As String In invalidReportIDs
                message += name & vbCrLf
            Next

            MessageBox.Show(message, "Validation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Validated.No
        End If
    End Function

    ''' <summary>
    ''' Right-click handler for the workspace tree. Nothing happens unless the form's Validate
    ''' succeeds, so pending edits are committed or rejected before a menu appears.
    ''' </summary>
    Public Sub WorkspaceMouseClick(e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            If _mainForm.Validate Then
                ' The hit test uses client coordinates from the mouse event. The popups below
                ' convert the same point to screen coordinates.
                Dim hitInfo As TreeListHitInfo = Me._mainForm.uiWorkSpaceTreeList.CalcHitInfo(New Point(e.X, e.Y))

                ' Level 0 is the root, so right-clicking the root or empty space falls through to
                ' the general workspace menu.
                If (hitInfo.HitInfoType = HitInfoType.Cell Or hitInfo.HitInfoType = HitInfoType.RowIndicator) AndAlso hitInfo.Node.Level > 0 Then
                    Me._mainForm.uiWorkSpaceTreeList.SetFocusedNode(hitInfo.Node)

                    ' An empty third column or child nodes mark an SCD node (an opened workspace
                    ' gives SCDs True there). True marks a CID that can be validated and uploaded.
                    ' False at level 1 leaves only Remove, and False deeper shows no menu.
                    If hitInfo.Node.GetValue(2).ToString().Length = 0 OrElse hitInfo.Node.HasChildren Then
                        ' The SCD menu is chosen before the Boolean column is parsed, so an empty
                        ' third column is never passed to Convert.ToBoolean.
                        Me._mainForm.cmWorkspaceSCD.ShowPopup(Me._mainForm.uiBarManager, Me._mainForm.uiWorkSpaceTreeList.PointToScreen(New Point(e.X, e.Y)))
                    ElseIf Convert.ToBoolean(hitInfo.Node.GetValue(2)) Then
                        ' Menu item visibility is shared by the CID popup, so each branch sets
                        ' every item it depends on rather than relying on the previous click.
                        Me._mainForm.cmValidation.Visibility = BarItemVisibility.Always
                        Me._mainForm.cmUpload.Visibility = BarItemVisibility.Always
                        Me._mainForm.cmSaveCIDTemplate.Visibility = BarItemVisibility.Always

                        ' Remove and Export apply only to top-level CIDs. A CID nested in an SCD
                        ' (level 2 or deeper) can be validated and uploaded but not removed or
                        ' exported on its own.
                        If hitInfo.Node.Level = 1 Then
                            Me._mainForm.cmRemoveCID.Visibility = BarItemVisibility.Always
                            Me._mainForm.cmExport.Visibility = BarItemVisibility.Always
                        Else
                            Me._mainForm.cmRemoveCID.Visibility = BarItemVisibility.Never
                            Me._mainForm.cmExport.Visibility = BarItemVisibility.Never
                        End If

                        Me._mainForm.cmWorkspaceCID.ShowPopup(Me._mainForm.uiBarManager, Me._mainForm.uiWorkSpaceTreeList.PointToScreen(New Point(e.X, e.Y)))

                    ElseIf hitInfo.Node.Level = 1 Then
                        ' Hides the other items but still shows the CID popup so the level-1 entry
                        ' can be removed.
                        Me._mainForm.cmValidation.Visibility = BarItemVisibility.Never
                        Me._mainForm.cmUpload.Visibility = BarItemVisibility.Never
                        Me._mainForm.cmExport.Visibility = BarItemVisibility.Never
                        Me._mainForm.cmSaveCIDTemplate.Visibility = BarItemVisibility.Never
                        Me._mainForm.cmRemoveCID.Visibility = BarItemVisibility.Always

                        Me._mainForm.cmWorkspaceCID.ShowPopup(Me._mainForm.uiBarManager, Me._mainForm.uiWorkSpaceTreeList.PointToScreen(New Point(e.X, e.Y)))
                    End If
                Else ' where there is no node under right click
                    ' Shown for empty space, column headers, or the root node.
                    Me._mainForm.cmWorkspaceOther.ShowPopup(Me._mainForm.uiBarManager, Me._mainForm.uiWorkSpaceTreeList.PointToScreen(New Point(e.X, e.Y)))
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Right-click handler for the template tree. As in the workspace handler, it needs the form's
    ''' Validate to succeed and a node below the root.
    ''' </summary>
    Public Sub TemplateMouseClick(e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            If _mainForm.Validate Then
                Dim hitInfo As TreeListHitInfo = Me._mainForm.uiTemplatesTreeList.CalcHitInfo(New Point(e.X, e.Y))

                If (hitInfo.HitInfoType = HitInfoType.Cell Or hitInfo.HitInfoType = HitInfoType.RowIndicator) AndAlso hitInfo.Node.Level > 0 Then
                    Me._mainForm.uiTemplatesTreeList.SetFocusedNode(hitInfo.Node)
                    ' need to check for the Base's Child and not the Base itself, so let's hide the delete for the Base only
                    If hitInfo.Node.ParentNode IsNot Nothing AndAlso hitInfo.Node.ParentNode.Id = 0 Then
                        Me._mainForm.cmRemoveTemplateCID.Visibility = BarItemVisibility.Never
                    Else
                        Me._mainForm.cmRemoveTemplateCID.Visibility = BarItemVisibility.Always
                    End If
                    ' The same CID popup serves every template node; only the remove item changes.
                    Me._mainForm.cmTemplateCID.ShowPopup(Me._mainForm.uiBarManager, Me._mainForm.uiTemplatesTreeList.PointToScreen(New Point(e.X, e.Y)))

                Else
                    Me._mainForm.cmTemplateOther.ShowPopup(Me._mainForm.uiBarManager, Me._mainForm.uiTemplatesTreeList.PointToScreen(New Point(e.X, e.Y)))
                End If

            End If
        End If


    End Sub

    ''' <summary>
    ''' Double-clicking a template cell copies that template into the workspace. Root-level nodes
    ''' have no parent and are ignored.
    ''' </summary>
    Public Sub TemplateMouseDoubleClick(e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            Dim hitInfo As TreeListHitInfo = Me._mainForm.uiTemplatesTreeList.CalcHitInfo(New Point(e.X, e.Y))

            ' Only cell hits count, so double-clicking a row indicator or expand button does
            ' nothing.
            If hitInfo.HitInfoType = HitInfoType.Cell Then
                If hitInfo.Node.ParentNode IsNot Nothing Then
                    If hitInfo.Node.ParentNode.Level >= 0 Then
                        ' The parent's level is never negative, so any non-root cell copies.
                        CopyCIDTemplateToWorkspace(hitInfo.Node)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Private Functions"

    ' Reset the connected info after done with device
    Private Sub DisconnectFromDevice()
        'Do all disconnect stuff here
        _commManager.Logout()
        ' Logs out before disconnecting so the device session is closed while the link is still
        ' open.
        _commManager.Disconnect()
        _connectDeviceName = String.Empty       ' reset the name
        ' -1 marks no connected device. CheckTemplateVersion and the upload path read this value,
        ' so it must be set again by CheckDeviceCC before they run.
        _connectedDeviceCC = -1

    End Sub

    ''' <summary>
    ''' Check if the device's code compatibility version is compatible with the code compatibility version that is recognized by this software.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CheckDeviceCC(deviceName As String) As Boolean
        ' Only one device name has real supported and minimum CC values. Any other name gets
        ' "9999" for both fields, and the comparison below then decides its outcome.
        Dim minimumCC As String
        Dim supportedCCField As String

        If deviceName = "BE1-11" Then
            supportedCCField = ProgramData.BE1_11_DEFAULT_CC_VERSION
            minimumCC = ProgramData.BE1_11_MINIMUM_CC_VERSION
        Else
            supportedCCField = "9999"
            minimumCC = "9999"
        End If

        Dim getKeys As List(Of String) = New List(Of String)()
        ' A single key is read, so a successful read yields one result at index 0.
        getKeys.Add(_sclManager.GetDeviceKey("Version Number", deviceName))


        Dim readResults As Basler.BESTCOMS.Communications.SendDataEventArgs.DeviceData() =
             _commManager.ReadDataFromDevice(getKeys, "Device Version", Nothing, ProgramData.READ_TIMEOUT_MS)
        ' The read must return at least one result, and that value must pass the version format
        ' check, before the CC is parsed. Otherwise only the read error below is shown.
        If readResults IsNot Nothing AndAlso readResults.Length > 0 AndAlso
            VersionUtils.IsValidVersion(readResults(0).Value, True) Then
            'This checks device cc against the software cc
            Dim version As String = readResults(0).Value
            HandleMessages(String.Format("{0} Version:{1}", deviceName, VersionUtils.FormatVerForBasler(version, False)))
            ' Stored before the compatibility check so later steps can use it. It stays set even
            ' when this method returns False; only DisconnectFromDevice resets it.
            _connectedDeviceCC = CInt(VersionUtils.ParseCCFromVersion(version))
            ' Passes only if the device CC is in the supported field. Every other path falls
            ' through to return False.
            If CCIsIncludedInCCField(supportedCCField, _connectedDeviceCC) Then
                Return True
            Else
                AddDevMessage(String.Format("Version Error: {0} version {1}, program cc version {2}",
                                    deviceName, version, supportedCCField))
                ' A device CC below the minimum gets the "device needs new software" message. A CC
                ' at or above the minimum that is still unsupported gets the "new program version
                ' available" message.
                If CInt(VersionUtils.ParseCCFromVersion(version)) < CInt(minimumCC) Then
                    HandleError(String.Format("The device needs a new version software.{0}" &
                                              "In order to communicate to this device you need to get the new version.",
                                              vbCrLf), Nothing)
                Else
                    HandleError(String.Format("The device indicates there is a new version of {0} available.{1}" &
                                              "{2}", "BEST61850™", vbCrLf,
                                              "In order to communicate to this device you need to get the new version"), Nothing)
                End If
            End If

        Else
            ' Covers no result, an empty result and a value that is not a valid version.
            HandleError(String.Format("Could Not Read {0} Application Version", deviceName), Nothing)
        End If

        ' Reached on every failure path; True is returned only from inside the success branch.
        Return False
    End Function

    ''' <summary>
    ''' Check device style number to support for IEC61850.
    ''' </summary>
    Private Function CheckDeviceStyleFor61850(deviceName As String) As Boolean
        ' Index into the style number string and the characters accepted there. For the recognized
        ' device, the 13th character (index 12) must be "5" or "6".
        Dim style_charIn As Int32
        Dim style_charValue As List(Of String) = New List(Of String)()

        ' Example: if the style number read back has "5" or "6" at index 12, the check passes; any
        ' other character there reports the device as lacking IEC 61850 support.
        If deviceName = "BE1-11" Then

            style_charIn = 12
            style_charValue.Add("5")
            style_charValue.Add("6")

        Else

            ' Other device names get index -1 and the placeholder "NA", so no real style character
            ' can match.
            style_charIn = -1
            style_charValue.Add("NA")
        End If

        Dim getKeys As List(Of String) = New List(Of String)()
        getKeys.Add(_sclManager.GetDeviceKey("Style Number", deviceName))

        Dim readResults As Basler.BESTCOMS.Communications.SendDataEventArgs.DeviceData() =
            _commManager.ReadDataFromDevice(getKeys, "Style Number", Nothing, ProgramData.READ_TIMEOUT_MS)
        ' Only Nothing is tested here; the value is taken from the first result.
        If readResults IsNot Nothing Then
            Dim style_Number As String = readResults(0).Value
            HandleMessages(String.Format("{0} Style Number:{1}", deviceName, style_Number))

            ' Indexing a String yields a Char, and CStr turns it into a one-character string so
            ' List.Contains can compare it.
            If style_charValue.Contains(CStr(style_Number(style_charIn))) = False Then
                HandleError(String.Format("The device does not support IEC61850.{0}" &
                                              "In order to communicate to this device " &
                                              "the style number would need to be upgraded to support IEC61850.", vbCrLf), Nothing)
            Else
                Return True
            End If
        Else
            HandleError(String.Format("Could Not Read {0} Style Number", deviceName), Nothing)
        End If

        Return False
    End Function


    ''' <summary>
    ''' Returns True only when the device's template version equals the version recorded in the IED
    ''' being uploaded. It uses _connectDeviceName and _connectedDeviceCC, so it must run after
    ''' GetCommunicationCommonKeys and CheckDeviceCC.
    ''' </summary>
    Private Function CheckTemplateVersion(deviceName As String, curIED As EasyIED) As Boolean
        Dim rc As Boolean = False
        Dim devRules As IDeviceRules = DeviceRulesFactory.GetDeviceRules(deviceName)
        ' The device rules map the connected CC to a template version. -1 means the rules have no
        ' mapping, so the version is read from the device's own CID instead.
        Dim curDeviceTempVersion As Int32 = devRules.GetTemplateVersion(_connectedDeviceCC)

        ' If the download or parse fails, the version stays -1. The method then returns False
        ' without reaching the comparison messages.
        If curDeviceTempVersion = -1 Then
            ' try get the template version from device by getting the CID from the device
            Try
                Dim key As String = _sclManager.GetDeviceKey("CID", _connectDeviceName)
                Dim bytes As Byte() = Nothing
                ' DownloadFile fills bytes by reference, and it is read only after a True return.
                If _commManager.DownloadFile(key, bytes, _mainForm) Then
                    Dim xmlDoc As XmlDocument
                    Using st As New MemoryStream(bytes)
                        st.Flush()
                        st.Position = 0
                        xmlDoc = New XmlDocument()
                        ' With no resolver, loading the downloaded XML cannot fetch external DTDs
                        ' or entities.
                        xmlDoc.XmlResolver = Nothing
                        xmlDoc.Load(st)
                    End Using
                    ' The version comes from the icdFileVersion in the CID's private data, parsed
                    ' by the same helper used for the comparison below.
                    curDeviceTempVersion = BaseDeviceRules.GetTemplateVersion(_sclManager.GetBEST61850DataFromXML(xmlDoc).BEST61850Data.icdFileVersion)
                Else
                    HandleError("Failed To Get Template Version From Device", Nothing)
                End If
            Catch ex As Exception
                HandleError("Failed To Get Template Version From Device", ex)
            End Try

        End If

        ' Each mismatch case shows its own message, and rc stays False.
        If curDeviceTempVersion <> -1 Then
            ' Both sides go through BaseDeviceRules.GetTemplateVersion, so the device value and
            ' the file's icdFileVersion are compared as integers.
            If curDeviceTempVersion = BaseDeviceRules.GetTemplateVersion(curIED.PrivateData.BEST61850Data.icdFileVersion) Then
                rc = True
            Else
                ' A device template newer than the newest this software knows is reported as a
                ' program update. Any other mismatch, older or newer but still known, gets the
                ' detailed application version message.
                If curDeviceTempVersion > BaseDeviceRules.GetTemplateVersion(devRules.ICDTemplateVersionString) Then
                    HandleError(String.Format("The device indicates there is a new version of {0} available.{1}" &
                                               "In order to communicate with this device you need to get the new version.",
                                               "BEST61850™", vbCrLf), Nothing)
                Else
                    ' The integer template versions are turned into application version strings
                    ' for the message.
                    Dim deviceVerData = New DeviceVersionData(New Best61850DB(), deviceName)
                    Dim deviceVer As String = deviceVerData.GetAppVersionString(curDeviceTempVersion)
                    Dim fileVer As String = deviceVerData.GetAppVersionString(
                        BaseDeviceRules.GetTemplateVersion(curIED.PrivateData.BEST61850Data.icdFileVersion))
                    HandleError("The application version of the ICD file being uploaded does not match the " &
                                "application version required by the device." & vbCrLf &
                                "Device Application Version: " & deviceVer & vbCrLf &
                                "File Application Version: " & fileVer, Nothing)
                End If
            End If
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Connects with keys already built, as in the upload path.
    ''' </summary>
    Private Function ConnectToDevice(commonKey As CommunicationCommonKeys) As Boolean
        Return _commManager.Connect(commonKey)

    End Function

    ''' <summary>
    ''' Overload that passes a key-building delegate to the comm manager instead of finished keys;
    ''' DownloadCID uses it.
    ''' </summary>
    Private Function ConnectToDevice(getcomKeys As GetCommunicationCommonKeys) As Boolean
        Return _commManager.Connect(getcomKeys)
    End Function

    ''' <summary>
    ''' Entry point for the validate-and-upload menu action.
    ''' </summary>
    Public Sub ValidateThenUploadCurrentNode(node As TreeListNode)

        ' In development mode validation is skipped entirely. Otherwise OrElse runs
        ' ValidateCurrentNode, with its icon update and dialogs, and uploads only on Yes.
        If InDevMode OrElse
           ValidateCurrentNode(node) = Validated.Yes Then
            UploadCurrentNode(node)
        End If
    End Sub

    ''' <summary>
    ''' Builds keys from a device name alone, with no tree node.
    ''' </summary>
    Private Function GetCommunicationCommonKeys(deviceName As String) As CommunicationCommonKeys
        Return GetCommunicationCommonKeys(Nothing, deviceName)
    End Function

    ''' <summary>
    ''' Builds the login, logout, port access, save and style number keys, then sets
    ''' _connectDeviceName as a side effect. Later checks read that name, so this must run before
    ''' them.
    ''' </summary>
    Private Function GetCommunicationCommonKeys(Optional node As TreeListNode = Nothing, _
                                                Optional deviceName As String = "") As CommunicationCommonKeys
        Dim getCommonKeys As CommunicationCommonKeys
        If node IsNot Nothing Then
            ' The node's first column holds the CID name.
            Dim cidName As String = node(0).ToString()
            Dim scdName As String = Nothing
            ' A parent at level 0 is the root, so the CID is standalone and scdName stays Nothing.
            ' Otherwise the parent is the SCD that holds the CID.
            If node.ParentNode.Level <> 0 Then
                scdName = node.ParentNode.GetValue(0).ToString()
            End If
            getCommonKeys.Login = _sclManager.GetDeviceKey("Login", cidName, scdName)
            getCommonKeys.Login_Logout_DataType = DeviceDataType.string
            getCommonKeys.Logout = _sclManager.GetDeviceKey("Logout", cidName, scdName)
            getCommonKeys.PortAccess = _sclManager.GetDeviceKey("Port Access", cidName, scdName)
            getCommonKeys.PortAccess_DataType = DeviceDataType.HEX2
            getCommonKeys.Save = _sclManager.GetDeviceKey("Save", cidName, scdName)
            getCommonKeys.Style_Number = _sclManager.GetDeviceKey("Style Number", cidName, scdName)

            ' The device name comes from the workspace CID itself, so the deviceName argument is
            ' ignored on this path.
            _connectDeviceName = _sclManager.GetDeviceName(cidName, scdName)

        Else
            ' Without a node, the caller's device name is used both for the key lookups and as the
            ' connected device name.
            _connectDeviceName = deviceName
            getCommonKeys.Login = _sclManager.GetDeviceKey("Login", deviceName)
            getCommonKeys.Login_Logout_DataType = DeviceDataType.string
            getCommonKeys.Logout = _sclManager.GetDeviceKey("Logout", deviceName)
            getCommonKeys.PortAccess = _sclManager.GetDeviceKey("Port Access", deviceName)
            getCommonKeys.PortAccess_DataType = DeviceDataType.HEX2
            getCommonKeys.Save = _sclManager.GetDeviceKey("Save", deviceName)
            getCommonKeys.Style_Number = _sclManager.GetDeviceKey("Style Number", deviceName)
        End If
        Return getCommonKeys
    End Function

    ''' <summary>
    ''' Uploads a workspace CID to the device, writes the IED name and access point, saves, and
    ''' offers a restart on devices that support it. Every path that leaves the link open ends in
    ''' DisconnectFromDevice.
    ''' </summary>
    Private Sub UploadCurrentNode(node As TreeListNode)
        Dim cidName As String
        Dim scdName As String

        If node IsNot Nothing Then
            cidName = node.GetValue(Me._mainForm.uiWorkSpaceTreeList.Columns(0)).ToString()
            ' GetNodeSCD gives the SCD name that holds the node, which selects the right CID when
            ' names repeat across SCDs.
            scdName = GetNodeSCD(node)


            Dim curIED As EasyIED = _sclManager.WorkspaceCID(cidName, scdName, True)

            ' AndAlso stops at the first failing step, and each check reports its own error.
            ' GetCommunicationCommonKeys is evaluated before ConnectToDevice, so
            ' _connectDeviceName is set when CheckDeviceCC reads it. CheckDeviceCC in turn sets
            ' _connectedDeviceCC for CheckTemplateVersion.
            If ConnectToDevice(GetCommunicationCommonKeys(node, "")) AndAlso
               CheckDeviceCC(_connectDeviceName) AndAlso
               CheckDeviceStyleFor61850(_connectDeviceName) AndAlso
               CheckTemplateVersion(_connectDeviceName, curIED) AndAlso
               CheckStyleNumber(curIED.PrivateData.BEST61850Data.styleNumber, cidName, scdName) AndAlso
               CheckNetworkSettings(cidName, scdName) Then
                ' The workspace CID is exported as a device template and its XML text is converted
                ' to bytes with the ASCII helper for transfer.
                Dim bytes() As Byte = BinaryUtils.AsciiToByteArray(_sclManager.ExportCID(cidName, scdName, Basler.BEST61850.Logic.SCLManager.IEDType.Workspace, Basler.BEST61850.Logic.SCLManager.TemplateType.Device).OuterXml)

                Dim curDevRule As IDeviceRules = DeviceRulesFactory.GetDeviceRules(_connectDeviceName)
                ' Administrator access is required before the file transfer. Whether all
                ' capability checks are enforced depends on the device rules for the connected CC.
                If _commManager.CheckAccessLevel(ISecurity.AccessLevels.Administrator, curDevRule.EnforceAllCaps(_connectedDeviceCC)) AndAlso
                   UploadCID(bytes, cidName, scdName, _mainForm) Then
                    Dim getKeysIEDName As List(Of String) = New List(Of String)()
                    Dim sendValuesIEDName As List(Of String) = New List(Of String)()
                    Dim nameDataTypeList As List(Of DeviceDataType) = New List(Of DeviceDataType)()

                    ' The two keys, values and data types are kept in parallel lists, so their
                    ' positions must line up.
                    getKeysIEDName.Add(_sclManager.GetDeviceKey("IED Name", cidName, scdName))
                    sendValuesIEDName.Add(curIED.IEDProperties.IEDName)
                    nameDataTypeList.Add(DeviceDataType.string)

                    getKeysIEDName.Add(_sclManager.GetDeviceKey("Access Point", cidName, scdName))
                    sendValuesIEDName.Add(curIED.IEDProperties.AccessPoint)
                    nameDataTypeList.Add(DeviceDataType.string)

                    ' The IED settings are written after the CID upload and before Save, with a
                    ' 5000 ms argument.
                    If _commManager.SendDataToDevice(getKeysIEDName, sendValuesIEDName, "Update IED Settings", nameDataTypeList, 5000) Then
                        ' The Save argument grows with the uploaded file size; for example, a
                        ' 10,000-byte CID passes 40,000.
                        If _commManager.Save(4 * bytes.Length, _mainForm) Then
                            ' Only devices with CC 13 or higher are offered a restart from here.
                            ' Older ones are told to restart manually.
                            If _connectedDeviceCC >= 13 Then
                                CustomMessageBoxController.ShowMessage(_mainForm, "Successfully Uploaded CID", "", "Successful", MessageBoxButtons.OK, MessageBoxIcon.Information, False, True)
                                HandleMessages("Successfully Uploaded CID")

                                If CustomMessageBoxController.ShowMessage(_mainForm, "To use the uploaded CID the device must be restarted. Would you like to restart now?", "", "Restart Device", MessageBoxButtons.YesNo, MessageBoxIcon.Information, False, True) = DialogResult.Yes Then
                                    getKeysIEDName.Clear()
                                    sendValuesIEDName.Clear() 'restart
                                    nameDataTypeList.Clear()

                                    ' The same lists are reused for the restart command: a single
                                    ' reset key written with the value "1" as HEX2.
                                    getKeysIEDName.Add(_sclManager.GetDeviceKey("Reset Device", cidName, scdName))
                                    sendValuesIEDName.Add("1")
                                    nameDataTypeList.Add(DeviceDataType.HEX2)
                                    ' Access is checked again before logging on and sending the
                                    ' reset.
                                    If _commManager.CheckAccessLevel(ISecurity.AccessLevels.Administrator, curDevRule.EnforceAllCaps(_connectedDeviceCC)) Then

                                        If _commManager.RequestLogOn("<DEVICE_PASSWORD>", "<DEVICE_PASSWORD>", DialogResult.None, Nothing, False) Then 'A Proper initial password needs to be entered when uploading a CID file
                                            If _commManager.SendDataToDevice(getKeysIEDName, sendValuesIEDName, "Restart Device", nameDataTypeList, 5000) Then
                                                HandleMessages("Device Restarted")
                                                ' A successful restart jumps past the failure
                                                ' message. Every other path through this block
                                                ' reaches it.
                                                GoTo Restart
                                            End If
                                        End If

                                    End If

                                    HandleError("Failed To Restart Device.", Nothing)
Restart:
                                End If
                            Else
                                ' Devices below CC 13 still get a success message, with a manual
                                ' restart instruction added.
                                CustomMessageBoxController.ShowMessage(_mainForm, "Successfully Uploaded CID.  To use the uploaded CID the device must be manually restarted.", "", "Successful", MessageBoxButtons.OK, MessageBoxIcon.Information, False, True)
                                HandleMessages("Successfully Uploaded CID.  To use the uploaded CID the device must be manually restarted.")

                            End If

                        Else
                            HandleError("Failed To Upload CID To Device.", Nothing)
                        End If

                    Else
                        HandleError("Failed To Upload CID To Device.", Nothing)
                    End If

                Else
                    HandleError("Failed To Upload CID To Device.", Nothing)
                End If

            Else
                AddToLog("Failed to connect to device", Color.Red)
            End If

        End If

        ' Runs after every branch, including failed checks, so a partly completed connection is
        ' always closed.
        If _commManager.IsOpen Then
            DisconnectFromDevice()
        End If

    End Sub
    ''' <summary>
    ''' Reads the device style number and compares it with the CID's using CompareStyleNumbers. Any
    ''' mismatch, failed read or exception returns False.
    ''' </summary>
    Private Function CheckStyleNumber(CID_Style_Num As String, cidName As String, scdName As String) As Boolean
        Dim getKeys As List(Of String) = New List(Of String)()
        Dim rc As Boolean = False

        Try
            getKeys.Add(_sclManager.GetDeviceKey("Style Number", cidName, scdName))
            Dim style_Number As String
            Dim readResults As Basler.BESTCOMS.Communications.SendDataEventArgs.DeviceData() =
            _commManager.ReadDataFromDevice(getKeys, "Download Style From Device", Nothing, ProgramData.READ_TIMEOUT_MS)
            style_Number = ""
            ' If the read returns Nothing, rc stays False and the message below shows an empty
            ' device style number.
            If Not readResults Is Nothing Then
                ' if true we got the styleNumber
                style_Number = readResults(0).Value
                rc = CompareStyleNumbers(CID_Style_Num, style_Number)
            End If
            ' Both style numbers are upper-cased only for the message; the comparison itself is
            ' left to CompareStyleNumbers.
            If Not rc Then
                AddToLog("Style Number invalid", Color.Red)
                CustomMessageBoxController.ShowMessage(_mainForm, String.Format("The CID style number ({0}) does not match the device style number ({1}).", CID_Style_Num.ToUpper, style_Number.ToUpper), "", "Cannot Upload CID", MessageBoxButtons.OK, MessageBoxIcon.Error, False, True)

            End If
        Catch ex As Exception
            ' Exceptions return False directly and skip the style mismatch dialog.
            HandleError("Unable To Check Device Style Number", ex)
            Return False
        End Try
        Return rc
    End Function
    ''' <summary>
    ''' Writes the CID bytes to the device under the CID key for this CID and SCD, and returns the
    ''' transfer result.
    ''' </summary>
    Private Function UploadCID(bytes As Byte(), cidName As String, scdName As String, Optional owner As Form = Nothing) As Boolean
        Return _commManager.UploadFile(_sclManager.GetDeviceKey("CID", cidName, scdName), bytes, owner) 'upload file
    End Function

    ''' <summary>
    ''' Downloads the device's CID and returns it as an SCL, or Nothing on any failure. A CID whose
    ''' template name is DEFAULT is replaced by a template built from the style number and template
    ''' version; any other CID is parsed as it is.
    ''' </summary>
    Public Function DownloadCID() As SCL

        Dim scl As SCL = Nothing
        ' The comm manager gets the delegate and builds the common keys itself, so this path never
        ' receives a tree node.
        If ConnectToDevice(New GetCommunicationCommonKeys(AddressOf GetCommunicationCommonKeys)) Then
            If CheckDeviceCC(_connectDeviceName) Then
                If CheckDeviceStyleFor61850(_connectDeviceName) Then  ' validate if the device style supports 61850
                    Try
                        Dim key As String = _sclManager.GetDeviceKey("CID", _connectDeviceName)
                        Dim bytes As Byte() = Nothing
                        ' The download stays inside the Try, so parse errors are reported as
                        ' download failures and scl stays Nothing.
                        If _commManager.DownloadFile(key, bytes, _mainForm) Then
                            Dim curXmlDoc As XmlDocument
                            Dim curBest61850Data As BEST61850PrivateData
                            Dim devRules As IDeviceRules
                            Dim deviceTemplateVersion As Integer

                            Using st As New MemoryStream(bytes)
                                st.Flush()
                                st.Position = 0
                                curXmlDoc = New XmlDocument()
                                ' No resolver is set, so loading the XML does not fetch external
                                ' resources.
                                curXmlDoc.XmlResolver = Nothing
                                curXmlDoc.Load(st)
                            End Using
                            ' The private data gives the template name, device name and
                            ' icdFileVersion used below.
                            curBest61850Data = _sclManager.GetBEST61850DataFromXML(curXmlDoc)

                            ' check if the device's template version is > than the software's, show error with same message as
                            ' when you select a software\device with higher version
                            devRules = DeviceRulesFactory.GetDeviceRules(_connectDeviceName)
                            deviceTemplateVersion = BaseDeviceRules.GetTemplateVersion(curBest61850Data.BEST61850Data.icdFileVersion)
                            ' A device template newer than this software knows stops the download
                            ' with the update message. An equal or older one continues.
                            If deviceTemplateVersion > BaseDeviceRules.GetTemplateVersion(devRules.ICDTemplateVersionString) Then
                                HandleError(String.Format("The device indicates there is a new version of {0} available.{1}" &
                                                          "In order to communicate with this device you need to get the new version.", "BEST61850™", vbCrLf), Nothing)
                            Else
                                ' The comparison ignores case. A default CID is rebuilt from the
                                ' template database rather than used as downloaded.
                                If curBest61850Data.BEST61850Data.templateName.ToUpper = "DEFAULT" Then
                                    Dim getKeysStyleNumber As New List(Of String)()

                                    ' get style number (A2)
                                    getKeysStyleNumber.Add(_sclManager.GetDeviceKey("Style Number", curBest61850Data.BEST61850Data.deviceName))
                                    Dim readResults As Basler.BESTCOMS.Communications.SendDataEventArgs.DeviceData() = _commManager.ReadDataFromDevice(getKeysStyleNumber, "Style Number", Nothing, ProgramData.READ_TIMEOUT_MS)

                                    If Not readResults Is Nothing Then
                                        ' For the recognized device, template version 2 in the
                                        ' file is replaced by the version the device rules give
                                        ' for the connected CC.
                                        If _connectDeviceName = "BE1-11" AndAlso deviceTemplateVersion = 2 Then
                                            deviceTemplateVersion = devRules.GetTemplateVersion(_connectedDeviceCC)
                                        End If

                                        ' GenerateTemplateName add 'style' to the template name for use in searching the template DB
                                        Dim templateIED As SCL = _sclManager.GenerateTemplateSCL(curBest61850Data.BEST61850Data.deviceName, devRules.GenerateTemplateName(readResults(0).Value), deviceTemplateVersion)
                                        ' If no template is found, scl stays Nothing and no error
                                        ' is shown.
                                        If Not templateIED Is Nothing Then
                                            scl = templateIED
                                        End If
                                    End If
                                Else

                                    ' Non-default CIDs are converted from the downloaded document
                                    ' as they are.
                                    Dim tempScl As SCL = _sclManager.GetSCL(curXmlDoc)
                                    If Not tempScl Is Nothing Then
                                        scl = tempScl

                                    End If
                                End If
                            End If

                        Else
                            HandleError("Failed To Download CID From Device", Nothing)
                        End If
                    Catch ex As Exception
                        HandleError("Failed To Download CID From Device", ex)
                    End Try

                End If
            End If

        End If
        ' Runs whether or not the download succeeded, and resets the connected device name and CC.
        If _commManager.IsOpen Then
            DisconnectFromDevice()
        End If
        Return scl
    End Function
#End Region

End Class
