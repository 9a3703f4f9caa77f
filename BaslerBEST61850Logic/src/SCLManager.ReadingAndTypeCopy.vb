' Reads SCL documents from a file or an XmlDocument through the shared _sclSerializer. It turns
' the first IED of a CID into an EasyIED summary, and rebuilds an ICD-style SCL from the CID's
' private data and device rules. It also copies data type templates from one tDataTypeTemplates
' into another. For the copy, PopulateDataTypeTemplatesFromLNodeType finds an LNodeType and
' AddLNodeType appends it; AddDOType, AddDAType and AddEnumType then recursively pull each
' referenced type from the source templates through the GetDOTypes and GetDATypes lookups,
' skipping ids already present. Failures found by these checks are reported through the SCLError
' or SCLErrorWithException events and signalled to the caller by a Nothing or False return.
Imports Basler.BEST61850.IEC61850.SCL
Imports Basler.BEST61850.Objects
Imports System.Xml.Serialization
Imports System.IO

Partial Public Class SCLManager

#Region "Events"

#End Region

#Region "Deserialization"

#Region "ICD from CID"
    ''' <summary>
    ''' Builds an SCL object that should be identical to the ICD.
    ''' This entire file is only intended to be a temporary solution to a cross platform compile problem.
    ''' Eventually, we will reproduce all of the ICD file generation code in the file with code that attempts
    ''' a complete cross-platform conversion, properly using SCL functionality, to generate ICDs from CIDs
    ''' without the use of BEST61850 Rules Engine Database.
    ''' </summary>
    Private Function GetICD(ByVal cid As tCID) As SCL
        ' Only the first IED is read, and a missing Private section is reported before the private
        ' data builder is asked for anything.
        If cid.SCL.IED(0).Private Is Nothing = True Then
            RaiseEvent SCLError(String.Format("Error Getting ICD For {0}: No private section exists.", cid.Name))
            Return Nothing
        End If

        Dim privData As BEST61850PrivateData = _privateBuilder.GetBEST61850PrivateData(cid.SCL.IED(0), True)

        ' A Nothing result from the builder returns without raising an event here, while a result
        ' that lacks BEST61850Data is reported as an error before returning Nothing.
        If privData Is Nothing = True Then
            Return Nothing
        ElseIf privData.BEST61850Data Is Nothing = True Then
            RaiseEvent SCLError(String.Format("Error Getting ICD: Cannot find BEST61850 Private Data for CID {0}", cid.Name))
            Return Nothing
        End If

        ' Device rules are looked up by the device name stored in the private data, and an unknown
        ' device returns Nothing without raising an event.
        Dim deviceRules As IDeviceRules = DeviceRulesFactory.GetDeviceRules(privData.BEST61850Data.deviceName)
        If deviceRules Is Nothing = True Then Return Nothing

        ' The template version comes from the icd file version recorded in the private data. The
        ' generator then rebuilds the SCL from _db using only the device name, template name,
        ' version and rules, so nothing else in the CID shapes the result.
        Dim templateVersion As Integer = BaseDeviceRules.GetTemplateVersion(privData.BEST61850Data.icdFileVersion)
        Return DeviceTemplateGenerator.Generate(_db, Me._sclSerializer, _
                                       privData.BEST61850Data.deviceName, _
                                       privData.BEST61850Data.templateName, _
                                       templateVersion,
                                       deviceRules)
    End Function

#End Region

#Region "Easy IED from SCL"
    ''' <summary>
    ''' Walks the CID's first IED once: access points, then tServer items, then LDevices. Each LN
    ''' yields logical node, deadband and GOOSE subscription entries, and each LN0 yields GOOSE
    ''' control and publish entries, datasets and report controls. After the walk, addressing is
    ''' read from the first connected access point and the configuration revision from the NamPlt
    ''' DOI, and everything is packed into one EasyIED.
    ''' </summary>
    Private Function GetEasyIED(ByVal cid As tCID) As EasyIED
        ' Beyond this Nothing check, the method indexes IED(0), AccessPoint(0) and SubNetwork(0)
        ' directly.
        If cid Is Nothing Then Return Nothing

        Dim lnList As New List(Of LogicalNodeData)

        Dim iedPropData As IEDPropertiesData
        Dim gsList As New List(Of GooseSubscribeData)
        Dim gpList As New List(Of GoosePublishData)
        Dim gcList As New List(Of GooseControlData)
        Dim basvList As String = String.Empty
        Dim datasetList As New List(Of DatasetData)
        Dim reportControlList As New List(Of ReportControlData)
        ' privData stays Nothing when cid.IsBasler is False or no Private section exists. It is
        ' handed to the EasyIED and also consulted below to fill in subscription control block
        ' names.
        Dim privData As BEST61850PrivateData = Nothing
        Dim dbList As New List(Of DeadbandData)

        ' Unlike GetICD, a flagged CID whose private data cannot be built makes the whole
        ' conversion return Nothing without raising an event.
        If cid.IsBasler = True Then
            'get private data
            If cid.SCL.IED(0).Private Is Nothing = False Then
                privData = _privateBuilder.GetBEST61850PrivateData(cid.SCL.IED(0), True)
                If privData Is Nothing = True Then Return Nothing
            End If
        End If

        'get ln list
        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            ' Access points without Items contribute nothing, and only items that are tServer are
            ' walked further.
            If accessPoint.Items Is Nothing = False Then
                For Each server As tUnNaming In accessPoint.Items
                    If TypeOf server Is tServer = True Then
                        For Each ld As tLDevice In CType(server, tServer).LDevice
                            If ld.LN Is Nothing = False Then
                                For Each ln As tLN In ld.LN

                                    ' Every LN in ld.LN is recorded whether or not it has
                                    ' deadbands or inputs, with inst turned into a string. LN0 is
                                    ' held separately and does not appear in this list.
                                    lnList.Add(New LogicalNodeData(ln.lnType, ln.lnClass, ln.prefix, ln.inst.ToString))

                                    '-----added for deadand----
                                    'first get deadband
                                    Dim tmpDbList As New List(Of DeadbandDetails)

                                    ' FindDeadBands is called for each DOI with the LN's inst, and
                                    ' the results are pooled per LN. A DeadbandData, keyed by
                                    ' class, type, inst, LDevice inst and prefix, is added only
                                    ' when at least one detail was found.
                                    If ln.DOI Is Nothing = False Then
                                        For Each doi As tDOI In ln.DOI
                                            tmpDbList.AddRange(FindDeadBands(doi, ln.inst))
                                        Next

                                        ' tmpDbList is created just above, so in practice only the
                                        ' Count test decides whether the entry is added.
                                        If tmpDbList Is Nothing = False AndAlso tmpDbList.Count > 0 Then
                                            Dim db As New DeadbandData(ln.lnClass, ln.lnType, ln.inst.ToString, ld.inst, ln.prefix)
                                            db.Items.AddRange(tmpDbList)
                                            dbList.Add(db)
                                        End If

                                    End If
                                    '----------------------


                                    If ln.Inputs Is Nothing = False AndAlso ln.Inputs.ExtRef Is Nothing = False Then
                                        ' Each ExtRef becomes exactly one GooseSubscribeData.
                                        ' cbName and dataSet stay empty unless a matching entry is
                                        ' found in the private GooseSubscription data.
                                        For Each gs As tExtRef In ln.Inputs.ExtRef

                                            Dim cbName As String = String.Empty
                                            Dim dataSet As String = String.Empty
                                            If cid.IsBasler = True Then
                                                If cid.SCL.IED(0).Private Is Nothing = False Then
                                                    If privData Is Nothing = True Then
                                                        cid.SCL.IED(0).Private = Nothing
                                                    Else
                                                        'get information from BESTCOMSPlus
                                                        If privData.GooseSubscription Is Nothing = False Then
                                                            Dim foundData As Boolean = False
                                                            ' A subscription matches on iedName and ldInst.
                                                            ' Within it, an entry matches on prefix, lnClass and
                                                            ' lnInst, and its tdlString must contain intAddr as
                                                            ' a substring, not equal it. The first match wins,
                                                            ' and foundData ends both loops.
                                                            For Each gsubs As GooseSubscription In privData.GooseSubscription
                                                                If gsubs.iedName = gs.iedName AndAlso gsubs.ldInst = gs.ldInst Then
                                                                    For Each ent As GooseRxEntry In gsubs.GooseRxEntry
                                                                        If ent.prefix = gs.prefix AndAlso _
                                                                            ent.lnClass = gs.lnClass AndAlso _
                                                                            ent.lnInst = gs.lnInst AndAlso _
                                                                            gs.intAddr IsNot Nothing AndAlso _
                                                                            ent.tdlString.Contains(gs.intAddr) Then

                                                                            cbName = gsubs.cbName
                                                                            dataSet = gsubs.datSet
                                                                            foundData = True
                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                End If

                                                                If foundData = True Then Exit For
                                                            Next
                                                        End If

                                                    End If
                                                End If
                                            End If

                                            ' The source logical node gets an empty lnType because
                                            ' an ExtRef carries no type id, only class, prefix and
                                            ' instance.
                                            Dim sgs As New SubscribeSource(gs.iedName, gs.ldInst, cbName, dataSet, _
                                                     New DataTags(New LogicalNodeData(String.Empty, gs.lnClass, gs.prefix, gs.lnInst), _
                                                                    gs.doName, _
                                                                    gs.daName))

                                            ' The destination is this IED's name, the LDevice that
                                            ' owns the LN, and the ExtRef's intAddr as the
                                            ' internal address.
                                            Dim sgd As New SubscribeDestination(cid.SCL.IED(0).name, ld.inst, gs.intAddr)
                                            gsList.Add(New GooseSubscribeData(sgs, sgd))

                                        Next
                                    End If
                                Next
                            End If

                            'Get IED data
                            If ld.LN0.GSEControl Is Nothing = False Then
                                ' Each GSEControl is recorded as control data. Its publish data
                                ' needs a dataset in the same LN0 whose name equals datSet;
                                ' without one, no GoosePublishData is produced for that control.
                                For Each gc As tGSEControl In ld.LN0.GSEControl
                                    gcList.Add(New GooseControlData(gc.name, gc.desc, gc.datSet, gc.confRev.ToString, gc.appID))

                                    'if GSE exist
                                    If ld.LN0.DataSet Is Nothing = False Then
                                        For Each ds As tDataSet In ld.LN0.DataSet
                                            If ds.name = gc.datSet Then
                                                Dim publishDetails As New List(Of GoosePublishDataDetails)
                                                For Each fcda As tFCDA In ds.FCDA
                                                    publishDetails.Add(New GoosePublishDataDetails(gc.datSet, fcda.ldInst, fcda.prefix, fcda.lnClass, fcda.lnInst, fcda.doName, fcda.daName, fcda.fc.ToString))
                                                Next

                                                'Data will be here
                                                Dim subNetworkAddress As New SubNetworkAddress
                                                ' maxTime keeps this default unless a matching GSE
                                                ' supplies its own MaxTime.
                                                Dim maxTime As Decimal = CIDValidation.GOOSE_MAX_TIME_MAX 'default to max value
                                                Dim foundGSE As Boolean = False
                                                ' The gpList.Add sits inside this branch, so a CID
                                                ' without a Communication section yields control
                                                ' data but no publish data.
                                                If cid.SCL.Communication Is Nothing = False Then
                                                    For Each sub1 As tSubNetwork In cid.SCL.Communication.SubNetwork
                                                        If sub1.ConnectedAP Is Nothing Then Continue For
                                                        For Each ap As tConnectedAP In sub1.ConnectedAP
                                                            If ap.iedName = cid.SCL.IED(0).name Then
                                                                If ap.GSE Is Nothing = False Then
                                                                    For Each gse As tGSE In ap.GSE
                                                                        ' A GSE matches when it sits under this IED's
                                                                        ' connected AP and has the same ldInst and a cbName
                                                                        ' equal to the control's name. foundGSE then stops
                                                                        ' the GSE, connected-AP and subnetwork loops in
                                                                        ' turn.
                                                                        If gse.ldInst = ld.inst AndAlso _
                                                                            gse.cbName = gc.name Then
                                                                            SetSubNetworkAddress(subNetworkAddress, gse.Address)

                                                                            If gse.MaxTime Is Nothing = False Then
                                                                                maxTime = gse.MaxTime.Value
                                                                            End If

                                                                            foundGSE = True
                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                End If
                                                            End If

                                                            If foundGSE = True Then Exit For
                                                        Next

                                                        If foundGSE = True Then Exit For
                                                    Next

                                                    ' Publish data is added even when no GSE matched;
                                                    ' then the address fields are those of a fresh
                                                    ' SubNetworkAddress and maxTime is the default. Two
                                                    ' app ids are passed: one from the GSE address and
                                                    ' gc.appID from the control itself. The following
                                                    ' Exit For leaves the dataset loop, so each control
                                                    ' gives at most one publish entry.
                                                    gpList.Add(New GoosePublishData(gc.name, gc.datSet, gc.confRev.ToString, _
                                                                                    subNetworkAddress.appId, gc.appID, subNetworkAddress.macAddress, _
                                                                                    subNetworkAddress.vLanID, subNetworkAddress.vLanPriority, publishDetails, maxTime))

                                                    'exit for loop (no need to continue search)
                                                    Exit For
                                                End If
                                            End If

                                        Next
                                    End If
                                Next
                            End If

                            'get dataset
                            If ld.LN0.DataSet Is Nothing = False Then
                                ' Every dataset in LN0 is listed, whether or not a GOOSE control
                                ' uses it. Each member gets the enclosing LDevice's inst and a
                                ' Nothing lnType, whereas the publish details above keep
                                ' fcda.ldInst.
                                For Each ds As tDataSet In ld.LN0.DataSet
                                    Dim datasetDetails As New List(Of DatasetDataDetails)
                                    For Each fcda As tFCDA In ds.FCDA
                                        datasetDetails.Add(New DatasetDataDetails(ld.inst, New LogicalNodeData(Nothing, fcda.lnClass, fcda.prefix, fcda.lnInst), _
                                                                   fcda.doName, fcda.daName, fcda.fc.ToString))
                                    Next
                                    datasetList.Add(New DatasetData(ds.name, ds.desc, datasetDetails))
                                Next
                            End If

                            If ld.LN0.ReportControl Is Nothing = False Then
                                For Each rc As tReportControl In ld.LN0.ReportControl

                                    ' The new tRptEnabled is stored on the CID's own report
                                    ' control, so the input SCL is changed. This guarantees
                                    ' rc.RptEnabled.max can be read below.
                                    If rc.RptEnabled Is Nothing Then
                                        rc.RptEnabled = New tRptEnabled
                                    End If

                                    ' A report control without TrgOps reads as one with no trigger
                                    ' option set. Unlike RptEnabled, none is stored on it.
                                    Dim trgOps As tTrgOps = If(rc.TrgOps, New tTrgOps)

                                    ' The arguments are positional, with the trigger flags and
                                    ' period taken from trgOps and the other options from
                                    ' OptFields. Their order must match the ReportControlData
                                    ' constructor exactly.
                                    reportControlList.Add(New ReportControlData(rc.name, rc.confRev, rc.datSet, rc.intgPd, rc.rptID, _
                                                                                rc.buffered, rc.bufTime, trgOps.dchg, trgOps.qchg, trgOps.dupd, _
                                                                                rc.OptFields.seqNum, rc.OptFields.timeStamp, rc.OptFields.dataSet, rc.OptFields.reasonCode, _
                                                                                rc.OptFields.entryID, rc.OptFields.configRef, trgOps.period, rc.OptFields.dataRef, _
                                                                                rc.RptEnabled.max))
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        'prepare address
        Dim ipAddress As String = String.Empty
        Dim subnetMask As String = String.Empty
        Dim defaultGateway As String = String.Empty

        ' Only the first connected AP of the first subnetwork is read. Address types other than
        ' IP, IP-SUBNET and IP-GATEWAY are ignored, a later entry of the same type overwrites an
        ' earlier one, and any value not found stays an empty string.
        If cid.SCL.Communication Is Nothing = False AndAlso cid.SCL.Communication.SubNetwork(0).ConnectedAP Is Nothing = False Then
            With cid.SCL.Communication.SubNetwork(0).ConnectedAP(0)
                For i As Integer = 0 To .Address.Count - 1
                    Select Case .Address(i).type
                        Case "IP-GATEWAY"
                            defaultGateway = .Address(i).Value
                        Case "IP"
                            ipAddress = .Address(i).Value
                        Case "IP-SUBNET"
                            subnetMask = .Address(i).Value
                    End Select
                Next
            End With
        End If

        'GET CONFIGURATION REVISION -- Start
        Dim iedConfRev As String = String.Empty
        ' This flag separates a configRev DAI with no Val (empty revision, True) from having no
        ' such DAI at all (False).
        Dim configRevFound As Boolean = False

        ' Only the first item of the first access point, and within it the first LDevice's LN0, is
        ' searched. Names are compared in upper case, so NamPlt and configRev match in any casing.
        If cid.SCL.IED(0).AccessPoint(0).Items Is Nothing = False AndAlso TypeOf (cid.SCL.IED(0).AccessPoint(0).Items(0)) Is tServer = True Then

            Dim tServerItem As tServer = CType(cid.SCL.IED(0).AccessPoint(0).Items(0), tServer)

            If tServerItem.LDevice(0).LN0 Is Nothing = False AndAlso tServerItem.LDevice(0).LN0.DOI Is Nothing = False Then
                For Each doi As tDOI In tServerItem.LDevice(0).LN0.DOI
                    If doi.name.ToUpper = "NAMPLT" AndAlso doi.Items Is Nothing = False Then
                        For Each tUN As tUnNaming In doi.Items
                            If TypeOf tUN Is tDAI Then
                                If CType(tUN, tDAI).name.ToUpper = "CONFIGREV" Then
                                    Dim dai As tDAI = CType(tUN, tDAI)
                                    If dai.Val Is Nothing = False AndAlso dai.Val.Count > 0 Then
                                        iedConfRev = dai.Val(0).Value
                                    End If

                                    ' The loops do not stop at a match, so if several configRev
                                    ' DAIs exist, the last one found supplies the value.
                                    configRevFound = True
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        End If
        'GET CONFIGURATION -- End

        With cid.SCL.IED(0)
            ' The access point name stored is always the first access point's, matching where the
            ' revision was looked for.
            iedPropData = New IEDPropertiesData(.name, .manufacturer, .type, .desc, _
                                        subnetMask, ipAddress, _
                                        defaultGateway, cid.SCL.IED(0).AccessPoint(0).name, iedConfRev, configRevFound)
        End With

        '-----------------IED information------------------------------
        Return New EasyIED(cid.Name, lnList, iedPropData, gsList, gpList, gcList, cid.IsBasler, privData, datasetList, reportControlList, dbList)

    End Function
#End Region

#End Region

#Region "GetSCL"
    ''' <summary>
    ''' A missing file and a root object that is not SCL are each reported with SCLError. Any
    ''' exception from reading or parsing is reported with SCLErrorWithException. Every failure
    ''' returns Nothing, so callers must check the result.
    ''' </summary>
    Public Function GetSCL(ByVal fileName As String) As SCL
        Try
            If File.Exists(fileName) = False Then
                RaiseEvent SCLError(String.Format("File {0} does not exist.", fileName))
                Return Nothing
            End If

            Dim sclObject As System.Object

            'Deserialize the XML back into an object.
            Using sReader As New StreamReader(fileName)
                ' The Using block closes the reader before the type check, so the file is released
                ' even when the content is rejected.
                sclObject = _sclSerializer.Deserialize(sReader)
            End Using

            If sclObject Is Nothing = True OrElse TypeOf sclObject Is SCL = False Then
                RaiseEvent SCLError(String.Format("File {0} is not a CID, or SCD file.", fileName))
                Return Nothing
            End If

            Return CType(sclObject, SCL)
        Catch ex As Exception
            RaiseEvent SCLErrorWithException(String.Format("Error Getting File {0}.", fileName), ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The XmlDocument is saved to a temporary file and deserialized from there, so both overloads
    ''' go through the same stream-based serializer call.
    ''' </summary>
    Public Function GetSCL(ByVal xml As System.Xml.XmlDocument) As SCL
        Dim tempFile As String = Nothing
        Try
            ' GetTempFileName creates the empty file right away, so from here tempFile is set and
            ' the Finally block can clean it up.
            tempFile = System.IO.Path.GetTempFileName
            xml.Save(tempFile)

            Dim sclObject As System.Object

            Using filStream As FileStream = New FileStream(tempFile, FileMode.Open)
                sclObject = _sclSerializer.Deserialize(filStream)
            End Using

            ' The file is deleted only after the Using block has closed the stream, because an
            ' open file could not be deleted.
            If IO.File.Exists(tempFile) = True Then IO.File.Delete(tempFile)

            If sclObject Is Nothing = True OrElse TypeOf sclObject Is SCL = False Then
                RaiseEvent SCLError("File is not a CID or SCD file.")
                Return Nothing
            End If

            Return CType(sclObject, SCL)
        Catch ex As Exception
            RaiseEvent SCLErrorWithException("Error Getting File.", ex)
            Return Nothing
        Finally
            ' This covers the paths where Save or Deserialize throws. The Exists check skips the
            ' case where the file was already deleted above.
            If tempFile IsNot Nothing AndAlso IO.File.Exists(tempFile) Then IO.File.Delete(tempFile)
        End Try
    End Function
#End Region

#Region "PopulateDataTypeTemplatesFromLNodeType"
    ''' <summary>
    ''' Returns False when the named LNodeType cannot be found in the source templates or any type
    ''' it depends on is missing. If the id is already in the target, it returns True without
    ''' copying or rechecking the dependencies.
    ''' </summary>
    Private Function PopulateDataTypeTemplatesFromLNodeType(ByVal lNodeType As String, _
                                                            ByVal dataTypeTemplates As tDataTypeTemplates, _
                                                            ByVal mainNodeDataTypeTemplates As tDataTypeTemplates) As Boolean

        Dim newLNodeType As tLNodeType = GetLNodeType(lNodeType, dataTypeTemplates)
        If newLNodeType Is Nothing Then Return False

        'If LnodeType exists, don't try to add it again
        Dim lNodeTypeExists As Boolean = False
        If mainNodeDataTypeTemplates.LNodeType Is Nothing = False Then
            For Each existingLNodeType As tLNodeType In mainNodeDataTypeTemplates.LNodeType
                ' Presence is decided by id alone; the content of an existing type with the same
                ' id is not compared.
                If existingLNodeType.id = newLNodeType.id Then lNodeTypeExists = True
            Next
        End If

        If lNodeTypeExists = False AndAlso _
                    AddLNodeType(newLNodeType, mainNodeDataTypeTemplates, dataTypeTemplates) = False Then
            Return False
        End If

        Return True
    End Function
#End Region

#Region "Add Data Type Nodes"
    ''' <summary>
    ''' The LNodeType is appended before its DOTypes are resolved, so a False return leaves it, and
    ''' any types copied so far, in the target.
    ''' </summary>
    Private Function AddLNodeType(ByVal newLNodeType As tLNodeType, _
                                  ByVal mainNodeDataTypeTemplates As tDataTypeTemplates, _
                                  ByVal originalDataTypeTemplates As tDataTypeTemplates) As Boolean

        With mainNodeDataTypeTemplates
            ' Add the corresponding LNodeType node.
            If .LNodeType Is Nothing Then
                ' The array grows by one slot per addition. For example, a length of 3 becomes
                ' indices 0 to 3, and the new entry goes into slot 3.
                ReDim .LNodeType(0)
            Else
                ReDim Preserve .LNodeType(.LNodeType.Length)
            End If
            .LNodeType(.LNodeType.Length - 1) = newLNodeType

            ' Add the corresponding DOType nodes.
            ' The original (ICD at this point) is used as the template.
            Dim newDOTypes() As tDOType = GetDOTypes(newLNodeType, originalDataTypeTemplates)
            If newDOTypes Is Nothing Then Return False

            ' GetDOTypes returns one entry per DO, so two DOs of the same type give the same
            ' DOType twice. The second copy finds its id already added and is skipped.
            For l As Integer = 0 To newDOTypes.Length - 1
                'If DOType Exists Already Don't Add It Again~~
                Dim doTypeExists As Boolean = False
                If .DOType Is Nothing = False Then
                    For Each existingDOType As tDOType In .DOType
                        If existingDOType.id = newDOTypes(l).id Then doTypeExists = True
                    Next
                End If

                If doTypeExists = False AndAlso AddDOType(newDOTypes(l), mainNodeDataTypeTemplates, originalDataTypeTemplates) = False Then
                    Return False
                End If
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Appends the DOType, then copies in order the struct DATypes it uses, the DOTypes of its SDOs
    ''' and its EnumTypes. Appending before recursing means a nested reference back to this id finds
    ''' it present, which stops the recursion.
    ''' </summary>
    Private Function AddDOType(ByVal newDOType As tDOType, _
                               ByVal mainNodeDataTypeTemplates As tDataTypeTemplates, _
                               ByVal originalDataTypeTemplates As tDataTypeTemplates) As Boolean
        With mainNodeDataTypeTemplates
            ' Add the corresponding DOType node.
            If .DOType Is Nothing Then
                ReDim .DOType(0)
            Else
                ReDim Preserve .DOType(.DOType.Length)
            End If
            .DOType(.DOType.Length - 1) = newDOType

            ' Add the corresponding DAType nodes.
            ' The original (ICD at this point) is used as the template.
            Dim newDATypes() As tDAType = GetDATypes(newDOType, originalDataTypeTemplates)
            If newDATypes Is Nothing Then Return False

            For m As Integer = 0 To newDATypes.Length - 1
                'If DA Type Already Exist Do not add it Again~~~
                Dim datypeExist As Boolean = False
                If .DAType Is Nothing = False Then
                    For Each existingDaTypes As tDAType In .DAType
                        If existingDaTypes.id = newDATypes(m).id Then datypeExist = True
                    Next
                End If

                If datypeExist = False AndAlso AddDAType(newDATypes(m), mainNodeDataTypeTemplates, originalDataTypeTemplates) = False Then
                    Return False
                End If
            Next

            ' Add corresponding DOType nodes.
            ' The original (ICD at this point) is used as the template.
            Dim newDOTypes() As tDOType = GetDOTypes(newDOType, originalDataTypeTemplates)
            If newDOTypes Is Nothing Then Return False

            For l As Integer = 0 To newDOTypes.Length - 1
                'If doType Exist Do not add it again
                Dim DOTypeExist As Boolean = False
                ' No Nothing check is needed here, because newDOType was appended to .DOType
                ' above.
                For Each existingDOType As tDOType In .DOType
                    If existingDOType.id = newDOTypes(l).id Then DOTypeExist = True
                Next

                If DOTypeExist = False AndAlso AddDOType(newDOTypes(l), mainNodeDataTypeTemplates, originalDataTypeTemplates) = False Then
                    Return False
                End If
            Next

            ' Add corresponding EnumType nodes.
            ' The original (ICD at this point) is used as the template.
            Dim newEnumTypes() As tEnumType = GetEnumTypes(newDOType, originalDataTypeTemplates)
            ' A Nothing from the enum lookup ends the copy with False, the same as a missing
            ' DOType or DAType.
            If newEnumTypes Is Nothing Then Return False

            For n As Integer = 0 To newEnumTypes.Length - 1
                'If EnumType Exists Do not add it again
                Dim EnumTypeExist As Boolean = False
                If .EnumType Is Nothing = False Then
                    For Each exisstingEnumType As tEnumType In .EnumType
                        If exisstingEnumType.id = newEnumTypes(n).id Then EnumTypeExist = True
                    Next
                End If

                If EnumTypeExist = False AndAlso AddEnumType(newEnumTypes(n), mainNodeDataTypeTemplates) = False Then
                    Return False
                End If
            Next
        End With

        Return True
    End Function
    ''' <summary>
    ''' Appends the DAType, then its EnumTypes, then the DATypes of its struct BDAs, recursing the
    ''' same way as AddDOType.
    ''' </summary>
    Private Function AddDAType(ByVal newDAType As tDAType, _
                               ByVal mainNodeDataTypeTemplates As tDataTypeTemplates, _
                               ByVal originalDataTypeTemplates As tDataTypeTemplates) As Boolean
        With mainNodeDataTypeTemplates
            ' Add the corresponding DAType node.
            If .DAType Is Nothing Then
                ReDim .DAType(0)
            Else
                ReDim Preserve .DAType(.DAType.Length)
            End If
            .DAType(.DAType.Length - 1) = newDAType

            ' Add the corresponding EnumType nodes.
            ' The original (ICD at this point) is used as the template.
            Dim newEnumTypes() As tEnumType = GetEnumTypes(newDAType, originalDataTypeTemplates)
            If newEnumTypes Is Nothing Then Return False

            For n As Integer = 0 To newEnumTypes.Length - 1
                'If EnumType Exists Do not add it again
                Dim enumTypeExists As Boolean = False
                If .EnumType Is Nothing = False Then
                    For Each existingEnumType As tEnumType In .EnumType
                        If existingEnumType.id = newEnumTypes(n).id Then enumTypeExists = True
                    Next
                End If
                If enumTypeExists = False AndAlso AddEnumType(newEnumTypes(n), mainNodeDataTypeTemplates) = False Then
                    Return False
                End If
            Next

            ' Add the corresponding DAType nodes.
            ' The original (ICD at this point) is used as the template.
            Dim newDATypes() As tDAType = GetDATypes(newDAType, originalDataTypeTemplates)
            ' Unlike the DOType paths, a Nothing from the nested DAType lookup is not treated as
            ' failure here. The DAType stays added and True is returned, after GetDATypes has
            ' already raised SCLError.
            If newDATypes Is Nothing = False Then
                For m As Integer = 0 To newDATypes.Length - 1
                    'If DAType Exist Do not add it again
                    Dim daTypeExists As Boolean = False
                    If .DAType Is Nothing = False Then
                        For Each existingDAType As tDAType In .DAType
                            If existingDAType.id = newDATypes(m).id Then daTypeExists = True
                        Next
                    End If
                    If daTypeExists = False AndAlso AddDAType(newDATypes(m), mainNodeDataTypeTemplates, originalDataTypeTemplates) = False Then
                        Return False
                    End If
                Next
            End If
        End With

        Return True
    End Function
    ''' <summary>
    ''' Appends without checking for duplicates and always returns True; each caller checks the id
    ''' first.
    ''' </summary>
    Private Shared Function AddEnumType(ByVal newEnumType As tEnumType, _
                                  ByVal mainNodeDataTypeTemplates As tDataTypeTemplates) As Boolean

        With mainNodeDataTypeTemplates
            If .EnumType Is Nothing Then
                ReDim .EnumType(0)
            Else
                ReDim Preserve .EnumType(.EnumType.Length)
            End If
            .EnumType(.EnumType.Length - 1) = newEnumType
        End With

        Return True
    End Function
#End Region

#Region "GetDataType (Logical Node, DOType, DAType and EnumType)"
    ''' <summary>
    ''' For each DO, every DOType with a matching id is collected, because this loop has no Exit
    ''' For. The first DO with no match raises SCLError and returns Nothing, and anything found so
    ''' far is discarded.
    ''' </summary>
    Private Function GetDOTypes(ByVal lNodeType As tLNodeType, _
                                ByVal dataTypeTemplates As tDataTypeTemplates) As tDOType()
        Dim doTypeList As New List(Of tDOType)
        For Each [dO] As tDO In lNodeType.DO
            Dim doTypeFound As Boolean = False
            For Each doType As tDOType In dataTypeTemplates.DOType
                If doType.id = [dO].type Then
                    doTypeList.Add(doType)
                    doTypeFound = True
                End If
            Next
            If doTypeFound = False Then
                RaiseEvent SCLError(String.Format("No DOType node exists for LNodeType {0}.{1}", lNodeType.id, [dO].name))
                Return Nothing
            End If
        Next
        Return doTypeList.ToArray
    End Function

    ''' <summary>
    ''' Only SDO items are looked up, and DA items are skipped. Each SDO takes the first DOType with
    ''' a matching id, and an unmatched SDO raises SCLError and returns Nothing.
    ''' </summary>
    Private Function GetDOTypes(ByVal doType As tDOType, _
                                ByVal dataTypeTemplates As tDataTypeTemplates) As tDOType()
        Dim doTypeList As New List(Of tDOType)
        For Each element As tBaseElement In doType.Items
            Dim sdo As tSDO = TryCast(element, tSDO)
            If sdo IsNot Nothing Then
                Dim doTypeFound As Boolean = False
                For Each existingDoType As tDOType In dataTypeTemplates.DOType
                    If existingDoType.id = sdo.type Then
                        doTypeList.Add(existingDoType)
                        doTypeFound = True
                        Exit For
                    End If
                Next
                If doTypeFound = False Then
                    RaiseEvent SCLError(String.Format("No DOType node exists for DOType {0}.{1}", doType.id, sdo.name))
                    Return Nothing
                End If
            End If
        Next
        Return doTypeList.ToArray
    End Function

    ''' <summary>
    ''' Only DAs whose bType is struct, in any casing, refer to a DAType, so a DOType with no struct
    ''' DAs gives an empty array rather than Nothing.
    ''' </summary>
    Private Function GetDATypes(ByVal doType As tDOType, _
                                ByVal dataTypeTemplates As tDataTypeTemplates) As tDAType()
        Dim daTypeList As New List(Of tDAType)
        For Each element As tBaseElement In doType.Items
            Dim da As tDA = TryCast(element, tDA)
            If da IsNot Nothing AndAlso da.bType.ToLower = "struct" Then
                Dim daTypeFound As Boolean = False
                For Each daType As tDAType In dataTypeTemplates.DAType
                    If daType.id = da.type Then
                        daTypeList.Add(daType)
                        daTypeFound = True
                        Exit For
                    End If
                Next
                If daTypeFound = False Then
                    RaiseEvent SCLError(String.Format("No DAType node exists for DOType {0}.{1}", doType.id, da.name))
                    Return Nothing
                End If
            End If
        Next

        Return daTypeList.ToArray
    End Function

    ''' <summary>
    ''' A BDA with no type is skipped before its bType is examined. Other BDAs resolve like the
    ''' DOType overload, and an unmatched struct BDA raises SCLError and returns Nothing.
    ''' </summary>
    Private Function GetDATypes(ByVal daType As tDAType, _
                                ByVal dataTypeTemplates As tDataTypeTemplates) As tDAType()
        Dim daTypeList As New List(Of tDAType)
        For Each bda As tBDA In daType.BDA
            If bda.type Is Nothing = False AndAlso bda.bType.ToLower = "struct" Then
                Dim daTypeFound As Boolean = False
                For Each existingDAType As tDAType In dataTypeTemplates.DAType
                    If existingDAType.id = bda.type Then
                        daTypeList.Add(existingDAType)
                        daTypeFound = True
                        Exit For
                    End If
                Next
                If daTypeFound = False Then
                    RaiseEvent SCLError(String.Format("No DAType node exists for DAType {0}.{1}", daType.id, bda.name))
                    Return Nothing
                End If
            End If
        Next

        Return daTypeList.ToArray
    End Function

#End Region

End Class
