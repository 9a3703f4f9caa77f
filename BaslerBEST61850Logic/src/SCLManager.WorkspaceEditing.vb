Imports System.Data.SqlServerCe
Imports System.Xml
Imports System.Xml.Serialization
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading.Timer
Imports System.Windows.Forms
Imports System.IO.Path
Imports Basler.BEST61850.Interface
Imports Basler.TracerX
Imports Basler.Utilities

Partial Public Class SCLManager

#Region "Member Variables"

#End Region

#Region "Properties"

    ' Const define access point and LDevice name used in workspace CID cpl pages 

#End Region

#Region "Public Methods"

#Region "Remove Subscribed GOOSE"

    ''' <summary>
    ''' Remove the given subscribed GOOSE record from the given CID
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="gooseSubscribeData"></param>
    ''' <param name="type"></param>
    ''' <returns>True if the goose record was successfully removed, else false.</returns>
    ''' <remarks></remarks>
    Public Function RemoveSubscribedGoose(ByVal cidName As String,
                                          ByVal scdName As String,
                                          ByVal gooseSubscribeData As GooseSubscribeData,
                                          ByVal type As IEDType) As Boolean

        Dim cid As tCID = Me.GetCID(cidName, scdName, type, TemplateType.User, True)
        Dim removed As Boolean = False

        Dim sclClone As SCL

        'goose subscriptions are stored with the external references. delete them from the external refs.
        'get a copy of the SCL, so we don't mess with the original in case of error
        Using stream As New MemoryStream
            ' Serializing and deserializing the SCL gives a separate object graph to edit. The
            ' original CID keeps its SCL until every change has succeeded, so an exception
            ' part way through leaves the workspace file as it was.
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(SCL))
            serializer.Serialize(stream, cid.SCL)
            Dim deep As MemoryStream = CloneObject(stream)
            ' The stream from CloneObject must be rewound to the start before Deserialize,
            ' which reads from the current position.
            deep.Position = 0
            sclClone = TryCast(serializer.Deserialize(deep), SCL)
        End Using

        ' Only the first IED is searched, and only the access point named S1 and the LDevice
        ' whose inst is PRO, both compared without regard to case.
        For Each ap As tAccessPoint In sclClone.IED(0).AccessPoint
            If ap.Items IsNot Nothing AndAlso ap.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each item As tUnNaming In ap.Items
                    Dim server As tServer = TryCast(item, tServer)
                    If server IsNot Nothing Then
                        For Each ld As tLDevice In server.LDevice
                            If ld.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then
                                Dim lnList As New List(Of tLN)
                                For Each ln As tLN In ld.LN
                                    If ln.Inputs IsNot Nothing AndAlso ln.Inputs.ExtRef IsNot Nothing Then
                                        Dim extRefList As New List(Of tExtRef)
                                        With gooseSubscribeData
                                            For Each extRef As tExtRef In ln.Inputs.ExtRef
                                                'get the tags
                                                Dim extRefTags As New DataTags(New LogicalNodeData(String.Empty, extRef.lnClass, extRef.prefix, extRef.lnInst), extRef.doName, extRef.daName)
                                                ' An ExtRef matches only when all four agree: source
                                                ' LD instance, data tags text, source IED name and
                                                ' destination internal address. The tags are built
                                                ' with an empty first field, so both sides must be
                                                ' formatted the same way by DataTags.ToString. Every
                                                ' matching ExtRef in the LN is dropped, not just the
                                                ' first.
                                                If extRef.ldInst = .Source.LDInst AndAlso extRefTags.ToString = .Source.DataTags.ToString AndAlso extRef.iedName = .Source.IEDName AndAlso extRef.intAddr = .Destination.InternalAddress Then
                                                    'found extref
                                                    removed = True
                                                Else
                                                    'add to list
                                                    extRefList.Add(extRef)
                                                End If
                                            Next
                                            ' The LN is always kept in the list; only its Inputs
                                            ' are rewritten, through the last list entry, which
                                            ' is this same LN.
                                            lnList.Add(ln)
                                            If removed Then
                                                'remove the extref from the ln node
                                                If extRefList.Count = 0 Then
                                                    'Delete extref tag items if all extref items are being removed
                                                    lnList(lnList.Count - 1).Inputs = Nothing
                                                Else
                                                    ' When some ExtRefs remain, the matching entry in
                                                    ' the Basler private data of the Inputs must also be
                                                    ' removed so it no longer names the GOOSE control
                                                    ' block. When none remain, Inputs is cleared above
                                                    ' and that private data goes with it.
                                                    lnList(lnList.Count - 1).Inputs.ExtRef = extRefList.ToArray
                                                    'remove the goose control block from the inputs private tag
                                                    Dim extRefPrivate As BaslerExtRefDataPrivate = ExtRefPrivateBuilder.GetBaslerExtRefPrivateData(ln.Inputs)
                                                    extRefPrivate = ExtRefPrivateBuilder.RemoveBaslerExtRefDataItem(extRefPrivate, .Source.GooseControlBlock, .Source.LDInst, .Source.DataTags.ToString, .Source.IEDName, .Destination.InternalAddress)
                                                    ExtRefPrivateBuilder.SaveBaslerExtRefPrivateData(lnList(lnList.Count - 1).Inputs, extRefPrivate)
                                                End If
                                            End If
                                        End With
                                    Else 'add node to list if it doesn't have any external references
                                        lnList.Add(ln)
                                    End If
                                Next
                                ' This returns inside the first PRO LDevice that is searched.
                                ' If nothing matched there, the clone is discarded and the
                                ' original SCL is untouched.
                                If Not removed Then Return False
                                If lnList.Count = 0 Then
                                    'delete LN tag if it is empty
                                    ld.LN = Nothing
                                Else
                                    ld.LN = lnList.ToArray
                                End If
                            End If
                            If removed Then Exit For 'exit 3rd For loop
                        Next
                    End If
                    If removed Then Exit For 'exit 2nd For loop
                Next
            End If
            If removed Then Exit For 'exit 1st For loop
        Next

        Dim retVal As Boolean = False
        If removed Then
            '************ at this point we have done all the modifications to the SCL without error
            'we can replace the original scl
            cid.SCL = sclClone
            retVal = True
        End If
        Return retVal

    End Function

#End Region

#Region "Remove Dataset"

    ''' <summary>
    ''' Remove the given dataset from the given cid
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="datasetData"></param>
    ''' <param name="ignoreConstraints"></param>
    ''' <returns>True if the dataset was successfully removed, else false.</returns>
    ''' <remarks></remarks>
    Public Function RemoveDataset(ByVal cidName As String,
                                  ByVal scdName As String,
                                  ByVal datasetData As DatasetData,
                                  ByVal ignoreConstraints As Boolean) As Boolean

        ' Unlike RemoveSubscribedGoose, this edits the workspace SCL in place, with no clone.
        Dim cid As tCID = Me.GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, True)
        Dim removed As Boolean = False

        'GOOSE removal is already handled in the gooseControlBlockEdtior
        'Report control removal is done from the dataset editor.

        For Each ap As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing AndAlso ap.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each item As tUnNaming In ap.Items
                    Dim server As tServer = TryCast(item, tServer)
                    If server IsNot Nothing Then
                        For Each ld As tLDevice In server.LDevice
                            If ld.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then
                                Dim dataSetList As New List(Of tDataSet)
                                If ld.LN0.DataSet IsNot Nothing Then
                                    For Each dataSetItem As tDataSet In ld.LN0.DataSet
                                        ' A data set is removed only when both its name and
                                        ' its description match. Every matching entry is
                                        ' dropped.
                                        If dataSetItem.name = datasetData.Name AndAlso
                                            dataSetItem.desc = datasetData.Description Then
                                            removed = True
                                        Else
                                            dataSetList.Add(dataSetItem)
                                        End If
                                    Next
                                End If
                                ' The reference checks run before LN0.DataSet is reassigned. A
                                ' refused removal raises SCLError and returns False, leaving
                                ' the data set array untouched.
                                If removed Then
                                    'check if referenced by a report control
                                    If ld.LN0.ReportControl IsNot Nothing Then
                                        Dim foundReference As Boolean = False
                                        For Each reportControl As tReportControl In ld.LN0.ReportControl
                                            ' References are found by data set name alone. The
                                            ' description is not compared here.
                                            If reportControl.datSet = datasetData.Name Then
                                                foundReference = True
                                            End If
                                        Next
                                        ' With ignoreConstraints set, the data set is removed
                                        ' even while a report or GSE control block still names
                                        ' it in datSet.
                                        If Not ignoreConstraints Then
                                            'throw error event - new data from XML project file may contain a referenced dataset
                                            If foundReference Then
                                                RaiseEvent SCLError(String.Format("Error Removing Dataset {0}: Dataset is referenced by ReportControl node, so it cannot be deleted.", datasetData.Name))
                                                Return False
                                            End If
                                        End If
                                    End If

                                    'check if referenced by a GSE Control Block
                                    If ld.LN0.GSEControl IsNot Nothing Then
                                        Dim foundReference As Boolean = False
                                        For Each gseControlBlock As tGSEControl In ld.LN0.GSEControl
                                            If gseControlBlock.datSet = datasetData.Name Then
                                                foundReference = True
                                            End If
                                        Next
                                        If Not ignoreConstraints Then
                                            'throw error event - new data from XML project file may contain a referenced dataset
                                            If foundReference Then
                                                RaiseEvent SCLError(String.Format("Error Removing Dataset {0}: Dataset is referenced by a GSEControl node, so it cannot be deleted.", datasetData.Name))
                                                Return False
                                            End If
                                        End If
                                    End If

                                    ' An empty result becomes Nothing rather than an empty
                                    ' array, the same state as a file that never had DataSet
                                    ' elements.
                                    If dataSetList.Count = 0 Then
                                        ld.LN0.DataSet = Nothing
                                    Else
                                        ld.LN0.DataSet = dataSetList.ToArray
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' This is False when no PRO LDevice held a data set with both the given name and
        ' description.
        Return removed

    End Function

#End Region

#Region "Remove ReportControl Method"

    ''' <summary>
    ''' Remove a report control block from the given CID.
    ''' </summary>
    ''' <param name="cidName">Name of the CID to remove the report control from.</param>
    ''' <param name="scdName"></param>
    ''' <param name="reportControlName">The report control block to be removed.</param>
    ''' <remarks></remarks>
    Public Function RemoveReportControl(ByVal cidName As String,
                                        ByVal scdName As String,
                                        ByVal reportControlName As String) As Boolean

        ' The workspace SCL is edited in place. There is no rollback if a later step throws.
        Dim cid As tCID = Me.GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, True)
        Dim removed As Boolean = False

        For Each ap As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing AndAlso ap.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each uNaming As tUnNaming In ap.Items
                    Dim server As tServer = TryCast(uNaming, tServer)
                    If server IsNot Nothing Then
                        For Each ld As tLDevice In server.LDevice
                            If ld.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then
                                Dim reportControlList As New List(Of tReportControl)
                                If ld.LN0.ReportControl IsNot Nothing Then
                                    For Each reportControl As tReportControl In ld.LN0.ReportControl
                                        If reportControl.name = reportControlName Then
                                            removed = True
                                        Else
                                            reportControlList.Add(reportControl)
                                        End If
                                    Next
                                End If
                                ' Each PRO LDevice visited has its ReportControl array
                                ' rebuilt, even when nothing matched. An LDevice with no
                                ' report controls ends up with Nothing, as before.
                                If reportControlList.Count = 0 Then
                                    ld.LN0.ReportControl = Nothing
                                Else
                                    ld.LN0.ReportControl = reportControlList.ToArray
                                End If
                            End If
                            ' The search stops after the first LDevice where a block with this
                            ' name was removed. A same-named block in a later PRO LDevice
                            ' stays.
                            If removed Then
                                Exit For
                            End If
                        Next
                    End If
                    If removed Then
                        Exit For
                    End If
                Next
            End If
            If removed Then
                Exit For
            End If
        Next

        Return removed

    End Function

#End Region

#Region "Update Properties"

    ''' <summary>
    ''' Updates the IEDName, IEDDescription, IEDManufacturer and IEDType for both the workspace CID File and the associated SCL.
    ''' IPAddress, Subnet Mask, and Gateway for both the workspace CID File and the associated SCL.
    ''' </summary>
    ''' <param name="cidName">CID to update the properties for.</param>
    ''' <param name="iedProperties">Struct containing the new IED properties.</param>
    ''' <returns>True if the properties were successfully updated.</returns>
    ''' <remarks></remarks>
    Public Function UpdateIEDProperties(ByVal cidName As String,
                                        ByVal iedProperties As IEDPropertiesData) As Boolean

        ' Only CIDs at the workspace root are updated. A CID nested in an SCD is not found
        ' here, and the call returns False.
        If _cidList.Contains(cidName) Then
            Dim sclDoc As SCL = _cidList(cidName).SCL
            sclDoc.IED(0).desc = iedProperties.IEDDescription
            sclDoc.IED(0).manufacturer = iedProperties.IEDManufacturer

            'update the connected ap name before the ied name, because it is used to search for the previous value.
            Dim connectedAp As tConnectedAP
            ' Only the first subnetwork is searched. Every ConnectedAP there that still
            ' carries the old IED name is moved to the new one.
            For Each connectedAp In sclDoc.Communication.SubNetwork(0).ConnectedAP
                If connectedAp.iedName = sclDoc.IED(0).name Then
                    connectedAp.iedName = iedProperties.IEDName
                End If
            Next

            sclDoc.IED(0).name = iedProperties.IEDName
            sclDoc.IED(0).type = iedProperties.IEDType

            ' Addresses are written only on the first ConnectedAP of the first subnetwork.
            ' Type names are compared case-insensitively, and any address type other than the
            ' three below keeps its value.
            For Each address As tP In sclDoc.Communication.SubNetwork(0).ConnectedAP(0).Address
                Select Case address.type.ToLower
                    Case "ip"
                        address.Value = iedProperties.IPAddress
                    Case "ip-subnet"
                        address.Value = iedProperties.Subnet
                    Case "ip-gateway"
                        address.Value = iedProperties.Gateway
                End Select
            Next

            'At this point in time, the only properties that can be changed on a config file are the ConfigRev and ConfigAvailable property.
            'Some CID's are locked and can only be changed when the device is live. These CID's can have their ConfigRev and ConfigAvailable properties updated
            If iedProperties.ConfigAvailable Then
                ' This assumes the first item of the first access point is a tServer.
                ' DirectCast throws if it is not.
                Dim server As tServer = DirectCast(sclDoc.IED(0).AccessPoint(0).Items(0), tServer)
                If server.LDevice(0).LN0 IsNot Nothing Then
                    ' Only NamPlt in LN0 of the first LDevice is searched. ConfigRev is
                    ' written to its first Val only; a DAI with no Val keeps no value and gets
                    ' none added.
                    For Each doi As tDOI In server.LDevice(0).LN0.DOI
                        If doi.name.ToUpper() = "NAMPLT" Then
                            For Each item As tUnNaming In doi.Items
                                If TypeOf item Is tDAI Then
                                    Dim dai As tDAI = DirectCast(item, tDAI)
                                    If dai.name.ToUpper = "CONFIGREV" Then
                                        If (dai.Val IsNot Nothing) AndAlso (dai.Val.Count > 0) Then
                                            dai.Val(0).Value = iedProperties.ConfigRev
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            'Refresh the reference
            sclDoc = Nothing
            Return True
        End If
        Return False

    End Function

#End Region

#Region "Update CID Icon"

    ''' <summary>
    ''' Updates the status of the CID in the workspace.
    ''' </summary>
    ''' <param name="cidName">CID to update the status for.</param>
    ''' <param name="scdName">SCD File name.</param>
    ''' <param name="icon">CID LED enum updating to.</param>
    ''' <returns>True if the CID was successfully found and updated.</returns>
    ''' <remarks></remarks>
    Public Function UpdateCIDIcon(ByVal cidName As String,
                                  ByVal scdName As String,
                                  ByVal icon As LEDIcons) As Boolean

        ' A scdName of Nothing means the CID sits at the workspace root. Otherwise it is
        ' looked up inside that SCD.
        If (scdName Is Nothing) Then
            If _cidList.Contains(cidName) Then
                _cidList(cidName).Icon = icon
                Return True
            End If
        ElseIf _scdList.Contains(scdName) Then
            If _scdList(scdName).CIDs.Contains(cidName) Then
                _scdList(scdName).CIDs(cidName).Icon = icon
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

#End Region

#Region "Exist - Methods"

    ''' <summary>
    ''' Check to see if the workspace CID exists.  Will return a false if either the SCL or the CID do not exist.
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName">Default is null.  Set to the SCD name if workspace CID is nested in an SCD file otherwise we will check in the list of CIDs imported directly to the workspace root</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WorkspaceCIDExists(ByVal cidName As String, Optional ByVal scdName As String = Nothing) As Boolean

        ' A cidName of Nothing always gives False.
        If Not (cidName Is Nothing) Then
            'no SCD involved
            If (scdName Is Nothing) Then
                If _cidList.Contains(cidName) Then
                    Return True
                End If
                'the CID is in an SCD
            Else
                If _scdList.Contains(scdName) AndAlso
                _scdList(scdName).CIDs.Contains(cidName) Then
                    Return True
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Check to see if the workspace SCD exists.
    ''' </summary>
    ''' <param name="scdName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WorkspaceSCDExists(ByVal scdName As String) As Boolean

        If Not (scdName Is Nothing) Then
            'SCD involved
            If _scdList.Contains(scdName) Then
                Return True
            End If

        End If

        Return False

    End Function

#End Region

    'get the cid led icon based on whether the template is basler or not
    Public Shared Function GetTemplateCIDLEDIcon(ByVal isBasler As Boolean) As LEDIcons

        If isBasler Then
            Return LEDIcons.Green
        Else
            Return LEDIcons.NonBaslerLogo
        End If

    End Function

    ''' <summary>
    ''' Rename a CID file with the name of an iedName parameter in the workspace.
    ''' The SCL and everything else is not affected at all.
    ''' </summary>
    ''' <param name="oldCIDName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="newCIDName"></param>
    ''' <param name="iedType"></param>
    Public Function RenameCID(ByVal oldCIDName As String,
                              ByVal scdName As String,
                              ByVal newCIDName As String,
                              ByVal iedType As IEDType) As Boolean

        Dim retVal As Boolean
        retVal = False

        Select Case iedType
            Case IEDType.Template
                retVal = _db.RenameTemplateCID(oldCIDName, newCIDName, scdName)
            Case Else
                If scdName Is Nothing Then
                    'cid is not in a SCD
                    If _cidList.Contains(oldCIDName) Then
                        _cidList(oldCIDName).Name = newCIDName
                        retVal = True
                    End If
                Else
                    ' Both the SCD and the CID inside it must exist; otherwise nothing is
                    ' renamed and the result is False.
                    If _scdList.Contains(scdName) AndAlso
                       _scdList(scdName).CIDs.Contains(oldCIDName) Then
                        _scdList(scdName).CIDs(oldCIDName).Name = newCIDName
                        retVal = True
                    End If
                End If
        End Select

        Return retVal

    End Function


    ''' <summary>
    ''' Rename a SCD file with the name of an iedName parameter in the workspace.
    ''' The SCL and everything else is not affected at all.
    ''' </summary>
    ''' <param name="oldSCDName"></param>
    ''' <param name="newSCDName"></param>
    ''' <param name="iedType"></param>
    Public Function RenameSCD(ByVal oldSCDName As String,
                              ByVal newSCDName As String,
                              ByVal iedType As IEDType) As Boolean
        Dim retVal As Boolean
        retVal = False
        Select Case iedType
            Case IEDType.Template
                retVal = _db.RenameTemplateSCD(oldSCDName, newSCDName)
            Case Else
                ' Only the workspace SCD entry is renamed. The CIDs it holds keep their names.
                If _scdList.Contains(oldSCDName) Then
                    _scdList(oldSCDName).Name = newSCDName
                    retVal = True
                End If
        End Select

        Return retVal

    End Function

    ''' <summary>
    ''' Copies a CID template to the workspace.
    ''' </summary>
    ''' <param name="type">Type of template we are adding to the workspace.  Standard or user-defined.</param>
    ''' <param name="name">Name of the CID template to copy to the workspace.</param>
    ''' <returns>The name of the CID in the workspace, or an empty string if the copy failed.</returns>
    Public Function CopyCIDTemplateToWorkspace(ByVal type As TemplateType,
                                               ByVal name As String) As String
        Try
            Dim newCIDName As String = name

            Dim tcid As tCID = Me.GetTemplateCID(type, name, Nothing)
            ' On a name clash, a new name is derived from the original. The IED name and the
            ' first ConnectedAP iedName are set to it, so the SCL agrees with the workspace
            ' name. Without a clash, the template's own IED name is left as it is.
            If _cidList.Contains(name) Then
                newCIDName = GetNewNameBasedOnOriginal(name, _cidList.Names.ToList)
                tcid.SCL.IED(0).name = newCIDName
                tcid.SCL.Communication.SubNetwork(0).ConnectedAP(0).iedName = newCIDName
            End If
            ' The icon follows IsBasler: Green for Basler templates, NonBaslerLogo otherwise.
            _cidList.Add(newCIDName, tcid.IsBasler, GetTemplateCIDLEDIcon(tcid.IsBasler), tcid.SCL)

            Return newCIDName

        Catch ex As Exception
            RaiseEvent SCLErrorWithException("Error Adding CID Template " + name + " To Workspace.", ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Adds a CID template to the workspace when connecting to a live device.
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="deviceName"></param>
    ''' <param name="type"></param>
    ''' <param name="templateName"></param>
    ''' <param name="templateVersion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyCIDTemplateToWorkspace(ByVal type As TemplateType,
                                               ByVal cidName As String,
                                               ByVal deviceName As String,
                                               ByVal templateName As String,
                                               ByVal templateVersion As Integer) As String
        Try
            Dim newCIDName As String = cidName

            ' The CID is generated from the template chosen for the device, not copied from a
            ' stored template. Name clashes are then resolved as in the overload above.
            Dim tcid As tCID = Me.GenerateTemplateCID(deviceName, templateName, templateVersion)
            If _cidList.Contains(cidName) Then
                newCIDName = GetNewNameBasedOnOriginal(cidName, _cidList.Names.ToList)
                tcid.SCL.IED(0).name = newCIDName
                tcid.SCL.Communication.SubNetwork(0).ConnectedAP(0).iedName = newCIDName
            End If
            _cidList.Add(newCIDName, tcid.IsBasler, GetTemplateCIDLEDIcon(tcid.IsBasler), tcid.SCL)

            Return newCIDName

        Catch ex As Exception
            RaiseEvent SCLErrorWithException("Error Adding CID Template " + templateName + " To Workspace.", ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Get template name and version based on subnetwork and ied name
    ''' </summary>
    ''' <param name="deviceName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDeviceTemplateName(ByVal deviceName As String) As TemplateData

        ' Without a rules engine for this device name, no dialog is shown and Nothing is
        ' returned.
        Dim rulesEngine As IDeviceRules = DeviceRulesFactory.GetDeviceRules(deviceName)
        If rulesEngine Is Nothing Then
            Return Nothing

        Else
            'show the dialog to get the new template
            Using controller As New TemplateSelectionController(_db, deviceName, rulesEngine)
                controller.ShowSelectionView()

                ' The template and version are read from the controller after
                ' ShowSelectionView returns. The CID name is taken from the rules engine for
                ' the selected template.
                Dim selectedTemplate As New TemplateData
                selectedTemplate.TemplateName = controller.SelectedTemplate
                selectedTemplate.TemplateVersion = controller.SelectedTemplateVersion

                selectedTemplate.cidName = rulesEngine.GetIEDName(selectedTemplate.TemplateName)

                'Use templateName, templateVersion, and deviceName to generate a new CID.
                Return selectedTemplate

            End Using
        End If
    End Function

    ''' <summary>
    ''' Method which returns CIDNames based on CID file for a given filename
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks>null if the file could not be read</remarks>
    Public Function GetCIDNamesFromFile(ByVal filename As String) As List(Of String)

        Dim sclDoc As SCL = Me.GetSCL(filename)
        ' This returns Nothing when the file cannot be read as SCL. The caller must tell that
        ' apart from an empty list.
        If sclDoc Is Nothing Then Return Nothing

        'next, add this scl to the workspace and return a list of CIDs it contains
        Dim cidList As New List(Of String)
        ' A file with more than one IED is treated as an SCD, and one CID is built per IED.
        ' IEDs for which no CID is produced are skipped.
        If sclDoc.IED.Count > 1 Then
            'this was imported form an scd. Add all of the cids to the workspace
            For Each ied As tIED In sclDoc.IED
                Dim cid As tCID = GetCIDFromSCD(sclDoc, ied, True)
                If Not cid Is Nothing Then cidList.Add(cid.Name)
            Next
            Return cidList
        Else

            'don't add this to the workspace. That will only happen when import is specified
            cidList.Add(sclDoc.IED(0).name)
            Return cidList

        End If

    End Function

    'This method does two things
    'One: Add the specified CID file to the workspace, or
    'Two: Return a list of CIDs already in the workspace from the project and scd file specified
    Public Function SetWorkspaceCID(ByVal fileName As String,
                                    Optional ByVal scdName As String = Nothing,
                                    Optional iedNameToLoad As String = Nothing) As List(Of EasyIED)

        Dim sclDoc As SCL = Me.GetSCL(fileName)
        Return SetWorkspaceCID(sclDoc, scdName, iedNameToLoad)

    End Function

    Public Function SetWorkspaceCID(ByVal xml As XmlDocument, Optional ByVal scdName As String = Nothing) As List(Of EasyIED)

        Dim sclDoc As SCL = Me.GetSCL(xml)
        Return SetWorkspaceCID(sclDoc, scdName, Nothing)

    End Function

    Public Function GetIEDNameFromXML(ByVal xml As XmlDocument) As String

        Dim sclDoc As SCL = Me.GetSCL(xml)

        ' Only the first IED is read. The result is Nothing when the XML did not parse as SCL.
        If (Not sclDoc Is Nothing) Then
            Return sclDoc.IED(0).name
        Else
            Return Nothing
        End If

    End Function

    Public Function GetBEST61850DataFromXML(ByVal xml As XmlDocument) As BEST61850PrivateData
        'attempt to build the private data object
        Dim privateData As BEST61850PrivateData = Nothing
        Dim sclDoc As SCL = Me.GetSCL(xml)
        If (Not sclDoc Is Nothing) Then
            ' Private data is built from the first IED only. The result stays Nothing when the
            ' XML did not parse as SCL.
            privateData = _privateBuilder.GetBEST61850PrivateData(sclDoc.IED(0), False)
        End If
        Return privateData
    End Function


    ''' <summary>
    ''' Replaces the Basler Private CID Section for a given CID file.  When a Basler CID file is moved from one
    ''' device to another, the externalSignalTags externalreferences in the Basler Private CID Section will have
    ''' invalid name for the iedName and desc attributes.  This code fixes things for these attributes.
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="cidFileNames"></param>
    ''' <param name="cidNamesInProject"></param>
    ''' <param name="scdName">The project scd name relating to the cid</param>
    Public Function ReplacePrivateSectionForCID(ByVal cidName As String,
                                                ByVal cidFileNames As List(Of String),
                                                ByVal cidNamesInProject As CIDNames,
                                                Optional ByVal scdName As String = Nothing) As Boolean
        Try
            'Create a list for the complete list of acceptable cidNames in this project
            Dim acceptableCIDs As New List(Of tCID)

            'Get the Basler cid for this project
            Dim baslerCID As tCID = GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, True)

            'Since the interface does not give me the IED name, find it in the associated scl private
            'section
            If baslerCID IsNot Nothing Then
                'This private section only needs to be modified if this in a Basler CID
                If baslerCID.IsBasler Then
                    'Place all the acceptable CID names file names in the list
                    If cidFileNames IsNot Nothing Then
                        For Each filename As String In cidFileNames
                            'get the scl so we can extract the cids
                            Dim sclDoc As SCL
                            ' FileMode.Open throws on a missing file. The Catch below then
                            ' turns that into an error event and a False result for the whole
                            ' call.
                            Using xmlStream As New FileStream(filename, FileMode.Open, FileAccess.Read)
                                sclDoc = TryCast(_sclSerializer.Deserialize(xmlStream), SCL)
                            End Using

                            'add the scl to the project, and return a list of CIDs
                            If sclDoc IsNot Nothing Then
                                For Each ied As tIED In sclDoc.IED
                                    'get the cid from the scl
                                    acceptableCIDs.Add(GetCIDFromSCD(sclDoc, ied, True))
                                Next
                            End If
                        Next
                    End If

                    'Place all the acceptable cid names already in the project into the list
                    If cidNamesInProject.Items IsNot Nothing Then
                        For Each iedName As CIDName In cidNamesInProject.Items
                            acceptableCIDs.Add(GetCID(iedName.DisplayName, cidNamesInProject.SCDName, IEDType.Workspace, TemplateType.User, True))
                        Next
                    End If

                    'Also add any cid files in the current scd file already in the project in case one is being replaced
                    If scdName IsNot Nothing Then
                        If _scdList.Contains(scdName) Then
                            _scdList(scdName).CIDs.CID.ForEach(AddressOf acceptableCIDs.Add)
                        End If
                    End If

                    'Get the private data for this CID and start editing it
                    Dim privateData As BEST61850PrivateData = GetPrivateDataForIED(baslerCID.SCL, baslerCID.SCL.IED(0).name)

                    ' This stops before any change when the Basler private section cannot be
                    ' read.
                    If privateData Is Nothing Then
                        Return False
                    End If

                    ' The private section is replaced only after validation passes. On
                    ' failure, False is returned and the CID keeps its existing private data.
                    If (_cidValidation.ValidateBEST61850PrivateSection(privateData, True)) Then

                        ' Replace the Private Section in the CID file with the fixed up Basler Private data.
                        baslerCID.SCL.IED(0).Private = New tPrivate(0) {}
                        ' The IED ends up with exactly one Private element, the rebuilt Basler
                        ' one. Any other Private entries on the IED are dropped.
                        baslerCID.SCL.IED(0).Private(0) = _privateBuilder.ConvertBEST61850PrivateDataToTPrivate(privateData)
                    Else
                        Return False
                    End If
                End If

                ' The SCL is written back to the list it came from: the workspace root when
                ' scdName is Nothing, otherwise the named SCD. A non-Basler CID skips the
                ' private edit but still reaches this point and returns True.
                If scdName Is Nothing Then
                    _cidList(cidName).SCL = baslerCID.SCL
                Else
                    _scdList(scdName).CIDs(cidName).SCL = baslerCID.SCL
                End If
                RaiseEvent AddMessageToLog($"External References refreshed for CID {cidName}.")
                Return True
            End If
            ' This is reached only when the CID is not in the workspace.
            Return False
        Catch ex As Exception
            RaiseEvent SCLErrorWithException($"Error Refreshing External References For CID {cidName}.", ex)
            Return False
        End Try
    End Function

    Public Function GetGSEControlNames(ByVal cidName As String,
                                       ByVal scdname As String) As List(Of String)

        ' Unlike the removal methods, this walks every access point and LDevice, not just S1
        ' and PRO. Names repeated across LDevices appear more than once.
        Dim cid As tCID = Me.GetCID(cidName, scdname, IEDType.Workspace, TemplateType.User, False)
        Dim nameList As New List(Of String)

        For Each ap As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing Then
                For Each uNaming As tUnNaming In ap.Items
                    Dim server As tServer = TryCast(uNaming, tServer)
                    If server IsNot Nothing Then
                        For Each ld As tLDevice In server.LDevice
                            If ld.LN0.GSEControl IsNot Nothing Then
                                For Each gseControl As tGSEControl In ld.LN0.GSEControl
                                    nameList.Add(gseControl.name)
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
        Return nameList
    End Function

    Public Function GetReportControlNames(ByVal cidName As String,
                                          ByVal scdname As String,
                                          ByVal iedType As IEDType,
                                          ByVal templateType As TemplateType) As List(Of String)

        ' All access points and LDevices are walked. The IED and template type are passed
        ' through, so template CIDs can be listed as well.
        Dim cid As tCID = Me.GetCID(cidName, scdname, iedType, templateType, False)
        Dim nameList As New List(Of String)

        For Each ap As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing Then
                For Each uNaming As tUnNaming In ap.Items
                    Dim server As tServer = TryCast(uNaming, tServer)
                    If server IsNot Nothing Then
                        For Each ld As tLDevice In server.LDevice
                            If ld.LN0.ReportControl IsNot Nothing Then
                                For Each reportControl As tReportControl In ld.LN0.ReportControl
                                    nameList.Add(reportControl.name)
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
        Return nameList

    End Function

    Public Function GetAvailableDataSetsForCID(ByVal cidName As String,
                                               ByVal scdName As String,
                                               ByVal iedType As IEDType,
                                               ByVal templateType As TemplateType) As List(Of String)
        ' All access points and LDevices are walked. Data set names are returned in file
        ' order, and duplicates across LDevices are kept.
        Dim cid As tCID = Me.GetCID(cidName, scdName, iedType, templateType, False)
        Dim nameList As New List(Of String)

        For Each ap As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing Then
                For Each uNaming As tUnNaming In ap.Items
                    Dim server As tServer = TryCast(uNaming, tServer)
                    If server IsNot Nothing Then
                        For Each ld As tLDevice In server.LDevice
                            If ld.LN0.DataSet IsNot Nothing Then
                                For Each dataSetItem As tDataSet In ld.LN0.DataSet
                                    nameList.Add(dataSetItem.name)
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
        Return nameList

    End Function

#End Region

End Class
