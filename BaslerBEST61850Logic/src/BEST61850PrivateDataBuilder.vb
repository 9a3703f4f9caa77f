' Reads and writes a vendor-specific private section attached to an SCL IED element and records
' GOOSE subscriptions in it. On the read side, the one matching tPrivate is parsed into a
' BEST61850PrivateData object. On the write side, that object is serialized back into a tPrivate
' whose Any array holds the generated XML nodes. The GooseSubscription region resolves an ExtRef
' to exactly one publishing GSEControl and one FCDA position, using the publisher IED's LN0 data
' sets and the shared DataTypeTemplates. It then adds or extends a GooseSubscription with a
' GooseRxEntry at that position. Failures are reported through the two events, and callers see
' Nothing, False or -1.
Option Explicit On
Option Strict On

Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports Basler.BEST61850API

Friend Class BEST61850PrivateDataBuilder

    ''' <summary>
    ''' Raised only by the public GetBEST61850PrivateData when parsing throws; every other failure
    ''' in this class is reported through PrivateError, mostly only when the caller passes
    ''' displayMessages as True.
    ''' </summary>
    Public Event PrivateErrorWithException(ByVal message As String, ByVal ex As Exception) 'Raised when private data cannot be retieved
    Public Event PrivateError(ByVal message As String) 'Raised when private data cannot be retieved

    ''' <summary>
    ''' Picks the private section to parse by scanning every tPrivate of the IED and remembering the
    ''' index of the last one whose type matches, case-insensitively. A section is parsed only when
    ''' exactly one matches, so zero or duplicate sections give Nothing without any message.
    ''' </summary>
    Public Function GetBEST61850PrivateData(ByVal ied As tIED, Optional ByVal displayMessages As Boolean = True) As BEST61850PrivateData
        Dim result As BEST61850PrivateData = Nothing
        Try
            Dim iedInfoPosition As Integer = -1
            Dim iedInfoCount As Integer = 0
            Dim privatePosition As Integer = 0
            ' An IED with no Private array returns Nothing without raising any event.
            If ied.Private IsNot Nothing Then
                For Each current As tPrivate In ied.Private
                    If current.type.ToUpper = BEST61850PrivateDataType.BE_IedInfo2.ToString.ToUpper Then
                        iedInfoPosition = privatePosition
                        iedInfoCount += 1
                    End If
                    privatePosition += 1
                Next

                ' Both conditions are needed: iedInfoCount = 1 rejects duplicates, and the
                ' position check guards the index below.
                If iedInfoPosition <> -1 AndAlso iedInfoCount = 1 Then
                    ' An empty Any raises a message, but an Any that is Nothing makes Count throw
                    ' and lands in the catch below instead.
                    If ied.Private(iedInfoPosition).Any.Count >= 1 Then
                        result = GetBEST61850PrivateData(ied.Private(iedInfoPosition))
                    ElseIf displayMessages Then
                        RaiseEvent PrivateError("Error Getting Private Section: No private section exists.")
                    End If
                End If
            End If
        Catch ex As Exception
            ' Also reached when the parser dereferences a required attribute that is missing,
            ' because XmlAttributeCollection.ItemOf returns Nothing for an unknown name.
            If displayMessages Then
                RaiseEvent PrivateErrorWithException("Error Getting Private Section: Private section is not formatted correctly.  Ignoring private section for this item.", ex)
            End If
            Return Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Parses in two passes over the same child nodes. The first pass counts gooseSubscription
    ''' elements so the array can be sized once. The second pass fills that array in document order
    ''' and reads the best61850data element.
    ''' </summary>
    Private Function GetBEST61850PrivateData(ByVal sclPrivateNode As tPrivate) As BEST61850PrivateData
        Dim result As New BEST61850PrivateData
        If sclPrivateNode IsNot Nothing Then
            If sclPrivateNode.type.ToUpper = BEST61850PrivateDataType.BE_IedInfo2.ToString.ToUpper Then
                If sclPrivateNode.Any.Count >= 1 Then
                    Dim gooseSubsCribeCount As Integer = 0
                    For Each currentChildNode As XmlNode In sclPrivateNode.Any
                        If currentChildNode.LocalName.ToLower = "gooseSubscription".ToLower Then gooseSubsCribeCount += 1
                    Next
                    ' With no gooseSubscription children this ReDims to upper bound -1, which is
                    ' an empty array, not Nothing.
                    ReDim result.GooseSubscription(gooseSubsCribeCount - 1)

                    Dim gooseSubsCribeItemPosition As Integer = 0
                    For Each currentChildNode As XmlNode In sclPrivateNode.Any
                        ' Local names are compared in lower case, so element casing and namespace
                        ' prefixes do not matter. If several best61850data elements appear, the
                        ' last one overwrites the earlier ones.
                        If currentChildNode.LocalName.ToLower = "best61850data" Then
                            Dim childAttributes As XmlAttributeCollection = currentChildNode.Attributes

                            result.BEST61850Data = New BEST61850Data
                            ' Every attribute here except BEST61850CCVersion is required: a
                            ' missing one throws a NullReferenceException that aborts the whole
                            ' parse.
                            result.BEST61850Data.manufacturer = childAttributes.ItemOf("manufacturer").Value
                            result.BEST61850Data.deviceName = childAttributes.ItemOf("deviceName").Value
                            result.BEST61850Data.templateName = childAttributes.ItemOf("templateName").Value
                            result.BEST61850Data.styleNumber = childAttributes.ItemOf("styleNumber").Value
                            result.BEST61850Data.icdFileVersion = childAttributes.ItemOf("icdFileVersion").Value
                            ' BEST61850CCVersion is optional, so its absence is caught locally and
                            ' replaced by the fixed default "VER=01" instead of failing the parse.
                            Try
                                result.BEST61850Data.BEST61850CCVersion = childAttributes.ItemOf("BEST61850CCVersion").Value
                            Catch ex As Exception
                                result.BEST61850Data.BEST61850CCVersion = "VER=01"
                            End Try

                        ElseIf currentChildNode.LocalName.ToLower = "gooseSubscription".ToLower Then
                            Dim gooseChildAttributes As XmlAttributeCollection = currentChildNode.Attributes

                            ' gooseSubsCribeItemPosition advances only on gooseSubscription
                            ' elements, so it cannot exceed the count taken in the first pass.
                            result.GooseSubscription(gooseSubsCribeItemPosition) = New GooseSubscription
                            result.GooseSubscription(gooseSubsCribeItemPosition).iedName = gooseChildAttributes.ItemOf("iedName").Value
                            result.GooseSubscription(gooseSubsCribeItemPosition).ldInst = gooseChildAttributes.ItemOf("ldInst").Value
                            result.GooseSubscription(gooseSubsCribeItemPosition).cbName = gooseChildAttributes.ItemOf("cbName").Value
                            result.GooseSubscription(gooseSubsCribeItemPosition).datSet = gooseChildAttributes.ItemOf("datSet").Value
                            result.GooseSubscription(gooseSubsCribeItemPosition).confRev = gooseChildAttributes.ItemOf("confRev").Value
                            result.GooseSubscription(gooseSubsCribeItemPosition).mAddr = gooseChildAttributes.ItemOf("mAddr").Value
                            result.GooseSubscription(gooseSubsCribeItemPosition).appId = gooseChildAttributes.ItemOf("appId").Value
                            result.GooseSubscription(gooseSubsCribeItemPosition).goCbRef = gooseChildAttributes.ItemOf("goCbRef").Value
                            result.GooseSubscription(gooseSubsCribeItemPosition).datSetRef = gooseChildAttributes.ItemOf("datSetRef").Value

                            Dim gooseRxEntryPosition As Integer = 0
                            ' One GooseRxEntry slot is allocated per child node, so entry N keeps
                            ' the position of the Nth child. Slot positions correspond to FCDA
                            ' positions in the publisher's data set, which
                            ' UpdatePrivateGooseSubscribes indexes by directly.
                            ReDim result.GooseSubscription(gooseSubsCribeItemPosition).GooseRxEntry(currentChildNode.ChildNodes.Count - 1)
                            For Each currentGooseChildNode As XmlNode In currentChildNode.ChildNodes
                                result.GooseSubscription(gooseSubsCribeItemPosition).GooseRxEntry(gooseRxEntryPosition) = New GooseRxEntry
                                ' A child without tdlString still occupies its slot as an empty
                                ' GooseRxEntry, which keeps later positions aligned. When
                                ' tdlString is present, lnClass becomes required, while lnInst and
                                ' prefix default to empty strings.
                                If currentGooseChildNode.Attributes("tdlString") IsNot Nothing Then
                                    result.GooseSubscription(gooseSubsCribeItemPosition).GooseRxEntry(gooseRxEntryPosition).tdlString = currentGooseChildNode.Attributes("tdlString").Value
                                    result.GooseSubscription(gooseSubsCribeItemPosition).GooseRxEntry(gooseRxEntryPosition).lnClass = currentGooseChildNode.Attributes("lnClass").Value
                                    result.GooseSubscription(gooseSubsCribeItemPosition).GooseRxEntry(gooseRxEntryPosition).lnInst = If(currentGooseChildNode.Attributes("lnInst") Is Nothing, "", currentGooseChildNode.Attributes("lnInst").Value)

                                    Dim strPrefix As String = String.Empty
                                    If currentGooseChildNode.Attributes("prefix") IsNot Nothing Then strPrefix = (currentGooseChildNode.Attributes("prefix").Value)
                                    result.GooseSubscription(gooseSubsCribeItemPosition).GooseRxEntry(gooseRxEntryPosition).prefix = strPrefix
                                End If
                                gooseRxEntryPosition += 1
                            Next
                            gooseSubsCribeItemPosition += 1
                        End If
                    Next
                    ' Returned even when no best61850data element was seen, in which case
                    ' BEST61850Data is left as the new object set it.
                    Return result
                End If
            End If
        End If
        ' Reached for a Nothing node, a node of another type, or one with no children.
        Return Nothing
    End Function

    ''' <summary>
    ''' Serializes the object with XmlSerializer and re-reads the output into an XmlDocument. The
    ''' children of the root element become the Any nodes, which mirrors the parser above reading
    ''' its elements from Any.
    ''' </summary>
    Public Function ConvertBEST61850PrivateDataToTPrivate(ByVal p As BEST61850PrivateData) As tPrivate
        Dim returnPrivate As New tPrivate
        Using memStream As New IO.MemoryStream()
            ' The empty prefix/namespace pair keeps the serializer from emitting its default xsi
            ' and xsd declarations, and "ebe" is bound to the vendor namespace.
            Dim xmlNameSpaceProvider As New XmlSerializerNamespaces() 'prevents the creation of blank namespaces by the serializer
            xmlNameSpaceProvider.Add("", "")
            xmlNameSpaceProvider.Add("ebe", "http://vendor.example/61850/2012/best61850")

            Dim xmlS As New XmlSerializer(GetType(BEST61850PrivateData))
            xmlS.Serialize(memStream, p, xmlNameSpaceProvider)
            Dim xmlDoc As New XmlDocument()

            ' After Serialize the stream position is at the end, and loading from there would fail
            ' with no root element.
            memStream.Position = 0 'Resets the position of the new memstream to allow for xmlDoc.Load(memStream) to actually do something
            xmlDoc.Load(memStream)

            ' The tPrivate type comes from the object's own type value, so a round trip keeps the
            ' same type string that GetBEST61850PrivateData later matches.
            returnPrivate.type = p.type.ToString

            Dim integerPosition As Integer = 0
            ' The document element wraps the serialized object, and only its children are copied.
            ' The wrapper element itself is not kept in the tPrivate.
            For Each CurrentXMLNode As XmlNode In xmlDoc.LastChild 'This is how I skip over the namespace xmlDoc.FirstChild.xmlns. XMLDoc.LastChild is the entire set of data in the xml
                ' Any grows by one element per child. If the root has no children, Any is never
                ' allocated and stays as the new tPrivate left it.
                ReDim Preserve returnPrivate.Any(integerPosition)
                returnPrivate.Any(integerPosition) = CurrentXMLNode
                integerPosition = integerPosition + 1
            Next
        End Using

        Return returnPrivate
    End Function

#Region "GooseSubscription"
    ''' <summary>
    ''' Holds one candidate match found by GetGooseControlByExtRef: nodeID identifies the value
    ''' within the matched FCDA, itemCount is the number of FCDAs in the data set, and itemPosition
    ''' is the matched FCDA's index in it.
    ''' </summary>
    Private Structure BaslertGSEControlStruc
        Public nodeID As Integer
        Public itemCount As Integer
        Public itemPosition As Integer
        Public data As tGSEControl

        Public Sub New(ByVal nodeID As Integer, ByVal itemCount As Integer, ByVal itemPosition As Integer, ByVal data As tGSEControl)
            Me.nodeID = nodeID
            Me.itemCount = itemCount
            Me.itemPosition = itemPosition
            Me.data = data
        End Sub
    End Structure

    ''' <summary>
    ''' Tries each CID whose first IED is the ExtRef's publisher as the source for the subscription,
    ''' and stops at the first one that succeeds. Returns False when no CID matches or every attempt
    ''' fails.
    ''' </summary>
    Public Function UpdateGooseSubscribesByExtRef(ByVal privateSection As BEST61850PrivateData, ByVal extRefDataItem As BaslerExtRefData, ByVal iedName As String, ByVal ldInstWithExtRef As String, ByVal lnWithExtRef As tLN, ByVal extRef As tExtRef, ByVal cidList As List(Of SCL), Optional ByVal displayMessages As Boolean = True) As Boolean
        For Each currentCID As SCL In cidList
            ' Only IED(0) of each CID is compared, so a CID must carry at least one IED and is
            ' identified by its first.
            If currentCID.IED(0).name = extRef.iedName Then
                If UpdatePrivateGooseSubscribes(privateSection, extRefDataItem, iedName, ldInstWithExtRef, lnWithExtRef, extRef, currentCID, displayMessages) = True Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Resolves the ExtRef to a single GSEControl, data-set size and FCDA position. Optionally
    ''' records the chosen control block in the subscribing LN's Inputs private data. Then either
    ''' extends the matching GooseSubscription or appends a new one. Returns False only when no
    ''' unique GSEControl is found.
    ''' </summary>
    Public Function UpdatePrivateGooseSubscribes(ByVal privateSection As BEST61850PrivateData, ByVal extRefDataItem As BaslerExtRefData, ByVal iedName As String, ByVal ldInstWithExtRef As String, ByVal lnWithExtRef As tLN, ByVal extRef As tExtRef, ByVal scdOrCIDSource As SCL, Optional ByVal displayMessages As Boolean = True) As Boolean
        Dim gooseControlNode As Integer = 0
        Dim gooseEntryCount As Integer = 0
        Dim gooseEntryPosition As Integer = 0
        ' The concatenated prefix, lnClass and inst string is passed only for use in the "IED does
        ' not exist" message.
        Dim gsecData As tGSEControl = GetGooseControlByExtRef(extRef, extRefDataItem, iedName, lnWithExtRef.prefix & lnWithExtRef.lnClass & lnWithExtRef.inst, scdOrCIDSource, gooseControlNode, gooseEntryCount, gooseEntryPosition, displayMessages)
        If gsecData IsNot Nothing Then
            ' With no prior BaslerExtRefData, the match was made against every GSEControl, so the
            ' chosen cbName is stored. Later calls that pass this item restrict
            ' GetGooseControlByExtRef to that control block.
            If extRefDataItem Is Nothing Then
                Dim baslerExtRefInputs As BaslerExtRefDataPrivate = ExtRefPrivateBuilder.GetBaslerExtRefPrivateData(lnWithExtRef.Inputs)
                If baslerExtRefInputs Is Nothing Then
                    baslerExtRefInputs = New BaslerExtRefDataPrivate
                    ReDim baslerExtRefInputs.ExtRefData(0)
                Else
                    ' Grows the existing ExtRefData array by exactly one slot, so earlier entries
                    ' are preserved and the new one is always last.
                    ReDim Preserve baslerExtRefInputs.ExtRefData(baslerExtRefInputs.ExtRefData.Count)
                End If

                baslerExtRefInputs.ExtRefData(baslerExtRefInputs.ExtRefData.Count - 1) = New BaslerExtRefData
                Dim baslerExtRef As BaslerExtRefData = baslerExtRefInputs.ExtRefData(baslerExtRefInputs.ExtRefData.Count - 1)
                baslerExtRef.intAddr = extRef.intAddr
                baslerExtRef.iedName = extRef.iedName
                baslerExtRef.ldInst = extRef.ldInst
                baslerExtRef.lnClass = extRef.lnClass
                baslerExtRef.lnInst = extRef.lnInst
                baslerExtRef.prefix = extRef.prefix
                baslerExtRef.doName = extRef.doName
                baslerExtRef.daName = extRef.daName

                ' cbName is the only field taken from the resolved GSEControl; the rest is copied
                ' from the ExtRef.
                baslerExtRef.cbName = gsecData.name

                ExtRefPrivateBuilder.SaveBaslerExtRefPrivateData(lnWithExtRef.Inputs, baslerExtRefInputs)
            End If

            ' An existing subscription is recognised by the publisher's iedName and ldInst plus
            ' the control block's datSet and name.
            Dim gooseSubscribePosition As Integer = GetGooseSubscriptionPosition(extRef, gsecData, privateSection.GooseSubscription)
            If gooseSubscribePosition <> -1 Then
                Dim gooseSubscriptionCount As Integer = privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry.Count
                ' The entry array is only ever grown to the data-set size, never shrunk. Example:
                ' 2 existing entries and a 5-FCDA data set give slots 2 to 4 as new empty entries.
                If gooseSubscriptionCount < gooseEntryCount Then
                    ReDim Preserve privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(gooseEntryCount - 1)
                    For currentGooseEntry As Integer = gooseSubscriptionCount To gooseEntryCount - 1
                        privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(currentGooseEntry) = (New GooseRxEntry)
                    Next
                End If

                ' Several ExtRefs can share one FCDA. Each contributes a fragment like
                ' ";2:IED1LD0$IN1" built from the value id, the subscribing IED and LDevice, and
                ' the ExtRef intAddr.
                Dim tdlString As String = GetGooseRxEntryTdlString(gooseControlNode, iedName, ldInstWithExtRef, extRef.intAddr)

                ' A Nothing tdlString is treated as empty by VB string concatenation, so the first
                ' fragment becomes the whole value. A fragment already present in the text is not
                ' appended again.
                If privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(gooseEntryPosition).tdlString Is Nothing OrElse privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(gooseEntryPosition).tdlString.Contains(tdlString) = False Then
                    privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(gooseEntryPosition).tdlString += tdlString
                End If

                ' lnClass, lnInst and prefix are overwritten with the latest ExtRef's values,
                ' whereas tdlString accumulates.
                privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(gooseEntryPosition).lnClass = extRef.lnClass
                privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(gooseEntryPosition).lnInst = extRef.lnInst
                If extRef.prefix Is Nothing Then
                    privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(gooseEntryPosition).prefix = String.Empty
                Else
                    privateSection.GooseSubscription(gooseSubscribePosition).GooseRxEntry(gooseEntryPosition).prefix = extRef.prefix
                End If
            Else
                ' If the subscription array is still Nothing, the new subscription becomes element
                ' 0; otherwise it is appended after the last one.
                Dim gooseSubscriptionCount As Integer = 0
                If privateSection.GooseSubscription IsNot Nothing Then gooseSubscriptionCount = privateSection.GooseSubscription.Count
                ReDim Preserve privateSection.GooseSubscription(gooseSubscriptionCount)
                privateSection.GooseSubscription(gooseSubscriptionCount) = (New GooseSubscription)
                With privateSection.GooseSubscription(gooseSubscriptionCount)
                    .iedName = extRef.iedName
                    .ldInst = extRef.ldInst
                    .appId = gsecData.appID
                    .cbName = gsecData.name
                    .datSet = gsecData.datSet
                    .confRev = gsecData.confRev.ToString
                    ' Example: iedName "P1", ldInst "LD0" and control block "gcb1" give
                    ' "P1LD0/LLN0$GO$gcb1". The data-set reference uses the same layout without
                    ' "GO$".
                    .goCbRef = String.Format("{0}{1}/{2}$GO${3}", extRef.iedName, extRef.ldInst, "LLN0", gsecData.name)
                    .datSetRef = String.Format("{0}{1}/{2}${3}", extRef.iedName, extRef.ldInst, "LLN0", gsecData.datSet)
                    ' If the GSE address cannot be found, GetSubNetworkAddress returns a fresh
                    ' SubNetworkAddress, so mAddr takes whatever macAddress that holds.
                    .mAddr = GetSubNetworkAddress(scdOrCIDSource, extRef, gsecData, displayMessages).macAddress
                    ' gooseEntryCount is the data set's FCDA count, so every FCDA gets a slot.
                    ' Only the slot at gooseEntryPosition is filled; the others stay empty
                    ' placeholders.
                    ReDim .GooseRxEntry(gooseEntryCount - 1)

                    For currentTdlString As Integer = 0 To gooseEntryCount - 1
                        .GooseRxEntry(currentTdlString) = (New GooseRxEntry)
                        If currentTdlString = gooseEntryPosition Then
                            .GooseRxEntry(currentTdlString).tdlString = GetGooseRxEntryTdlString(gooseControlNode, iedName, ldInstWithExtRef, extRef.intAddr)
                            .GooseRxEntry(currentTdlString).lnClass = extRef.lnClass
                            .GooseRxEntry(currentTdlString).lnInst = extRef.lnInst
                            If extRef.prefix Is Nothing Then
                                .GooseRxEntry(currentTdlString).prefix = String.Empty
                            Else
                                .GooseRxEntry(currentTdlString).prefix = extRef.prefix
                            End If
                        End If
                    Next
                End With
            End If
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Example: nodeID 2, iedName "IED1", ldInst "LD0" and intAddr "IN1" give ";2:IED1LD0$IN1". The
    ''' leading semicolon separates accumulated fragments.
    ''' </summary>
    Private Function GetGooseRxEntryTdlString(ByVal nodeID As Integer, ByVal iedName As String, ByVal ldInst As String, ByVal intAddr As String) As String
        Return String.Format(";{0}:{1}{2}${3}", nodeID, iedName, ldInst, intAddr)
    End Function

    ''' <summary>
    ''' Returns the index of the first subscription that matches on publisher iedName, ldInst, data
    ''' set and control block name. Returns -1 when there is none or the array is Nothing.
    ''' </summary>
    Private Function GetGooseSubscriptionPosition(ByVal extRef As tExtRef, ByVal gsec As tGSEControl, ByVal gooseSubscription As GooseSubscription()) As Integer
        If gooseSubscription IsNot Nothing Then
            For currentPosition As Integer = 0 To gooseSubscription.Count - 1
                If gooseSubscription(currentPosition).iedName = extRef.iedName AndAlso gooseSubscription(currentPosition).ldInst = extRef.ldInst AndAlso gooseSubscription(currentPosition).datSet = gsec.datSet AndAlso gooseSubscription(currentPosition).cbName = gsec.name Then Return currentPosition
            Next
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Finds the GSE entry under Communication whose ConnectedAP belongs to the publishing IED and
    ''' whose ldInst and cbName match. Stops at the first hit across all subnetworks.
    ''' </summary>
    Private Function GetSubNetworkAddress(ByVal scd As SCL, ByVal extRef As tExtRef, ByVal gsec As tGSEControl, Optional ByVal displayMessages As Boolean = True) As SCLManager.SubNetworkAddress
        Dim macAddress As New SCLManager.SubNetworkAddress
        For Each currentSubNetwork As tSubNetwork In scd.Communication.SubNetwork
            If currentSubNetwork.ConnectedAP Is Nothing Then Continue For
            For Each currentConnectedAP As tConnectedAP In currentSubNetwork.ConnectedAP
                If currentConnectedAP IsNot Nothing AndAlso currentConnectedAP.iedName = extRef.iedName Then
                    If currentConnectedAP.GSE IsNot Nothing Then
                        For Each currentGSE As tGSE In currentConnectedAP.GSE
                            If currentGSE IsNot Nothing AndAlso currentGSE.ldInst = extRef.ldInst AndAlso currentGSE.cbName = gsec.name Then
                                ' SCLManager.SetSubNetworkAddress fills the result from the GSE
                                ' Address element.
                                SCLManager.SetSubNetworkAddress(macAddress, currentGSE.Address)

                                Return macAddress
                            End If
                        Next
                    End If
                End If
            Next
        Next

        ' Reached when no subnetwork, access point or GSE matches; the caller still receives a new
        ' SubNetworkAddress.
        If displayMessages Then RaiseEvent PrivateError(String.Format("Could not find GSE {0} under Communication.SubNetwork.ConnectedAP", gsec.name))
        Return New SCLManager.SubNetworkAddress
    End Function

    ''' <summary>
    ''' Scans the LN0 GSEControls of the publisher LDevice named by the ExtRef three times. Each
    ''' pass accepts a different FCDA granularity: a full data attribute, a whole data object, or a
    ''' whole logical node. Every acceptable match is collected, and only a single candidate across
    ''' all three passes is returned.
    ''' </summary>
    Private Function GetGooseControlByExtRef(ByVal extRef As tExtRef, ByVal extRefDataItem As BaslerExtRefData, ByVal iedName As String, ByVal ln As String, ByVal scd As SCL, ByRef nodeID As Integer, ByRef itemCount As Integer, ByRef itemPosition As Integer, Optional ByVal displayMessages As Boolean = True) As tGSEControl
        nodeID = -1

        Dim foundIED As Boolean = False

        ' Candidates from all three passes share this list, so an ExtRef matched by FCDAs of
        ' different granularity counts as ambiguous.
        Dim validGsec As New List(Of BaslertGSEControlStruc)
        For Each currentIED As tIED In scd.IED
            If currentIED.name = extRef.iedName Then
                foundIED = True
                Dim lDeviceNodeByIED As tLDevice = GetLDeviceNodeByIEDNode(extRef.ldInst, currentIED, displayMessages)
                ' A missing LDevice returns immediately with nodeID -1; itemCount and itemPosition
                ' keep the caller's values.
                If lDeviceNodeByIED Is Nothing Then Return Nothing
                If lDeviceNodeByIED.LN0.GSEControl IsNot Nothing Then
                    For Each currentGSEControl In lDeviceNodeByIED.LN0.GSEControl
                        ' Without stored ExtRef data every control block is considered; otherwise
                        ' only the one named by the stored cbName.
                        If extRefDataItem Is Nothing OrElse currentGSEControl.name = extRefDataItem.cbName Then
                            If lDeviceNodeByIED.LN0.DataSet IsNot Nothing Then
                                For Each currentDataSet In lDeviceNodeByIED.LN0.DataSet
                                    If currentDataSet.name = currentGSEControl.datSet Then
                                        ' iCount counts every FCDA in the data set, matched or
                                        ' not, so it equals the FCDA's index and becomes the
                                        ' GooseRxEntry position.
                                        Dim iCount As Integer = 0
                                        For Each currentFCDA In currentDataSet.FCDA
                                            Dim currentLnInst As String = If(String.IsNullOrEmpty(currentFCDA.lnInst), "", currentFCDA.lnInst)
                                            ' lnInst is normalised explicitly, and VB string
                                            ' equality already treats Nothing and "" as equal. A
                                            ' missing prefix on one side therefore still matches
                                            ' an empty one on the other.
                                            If currentFCDA.prefix = extRef.prefix AndAlso _
                                                            currentFCDA.lnClass = extRef.lnClass AndAlso _
                                                            currentLnInst = extRef.lnInst AndAlso _
                                                            currentFCDA.doName = extRef.doName AndAlso _
                                                            currentFCDA.daName = extRef.daName AndAlso _
                                                            currentGSEControl.datSet = currentDataSet.name Then

                                                ' An attribute-level FCDA pointing exactly at
                                                ' SGCB.CnfEdit is accepted with node 0 and no type
                                                ' check. Any other SGCB attribute is rejected with a
                                                ' message.
                                                If extRef.doName = "SGCB" AndAlso extRef.daName = "CnfEdit" Then
                                                    validGsec.Add(New BaslertGSEControlStruc(0, currentDataSet.FCDA.Count, iCount, currentGSEControl))
                                                ElseIf extRef.doName = "SGCB" Then
                                                    RaiseEvent PrivateError(String.Format("ExtRef {0} must specify a boolean value for which to subscribe.", extRef.intAddr))
                                                Else
                                                    ' For an attribute-level FCDA the value is the FCDA
                                                    ' itself, hence node 0. The attribute's bType is
                                                    ' looked up in the DOType only to require a boolean;
                                                    ' if the lookup fails, daType stays empty and
                                                    ' validation rejects it.
                                                    Dim daType As String = String.Empty
                                                    Dim doType As tDOType = GetDOTypeByFCDA(currentFCDA, scd, currentIED, displayMessages)
                                                    If doType IsNot Nothing Then
                                                        For Each currentDa As tBaseElement In doType.Items
                                                            If TypeOf currentDa Is tDA AndAlso CType(currentDa, tDA).name = currentFCDA.daName Then
                                                                daType = CType(currentDa, tDA).bType
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                    If ValidateExtRefSubscriptionType(daType, extRef.daName, extRef.intAddr, displayMessages) = True Then
                                                        validGsec.Add(New BaslertGSEControlStruc(0, currentDataSet.FCDA.Count, iCount, currentGSEControl))
                                                    End If
                                                End If
                                            End If
                                            iCount += 1
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next

                    ' Second pass: the FCDA names a data object with no daName, so the whole DO is
                    ' sent. The node id is the requested attribute's index inside that DO.
                    For Each currentGSEControl In lDeviceNodeByIED.LN0.GSEControl
                        If extRefDataItem Is Nothing OrElse currentGSEControl.name = extRefDataItem.cbName Then
                            If lDeviceNodeByIED.LN0.DataSet IsNot Nothing Then
                                For Each currentDataSet In lDeviceNodeByIED.LN0.DataSet
                                    If currentDataSet.name = currentGSEControl.datSet Then
                                        Dim iCount As Integer = 0
                                        For Each currentFCDA In currentDataSet.FCDA
                                            Dim currentLnInst As String = If(String.IsNullOrEmpty(currentFCDA.lnInst), "", currentFCDA.lnInst)
                                            If currentFCDA.prefix = extRef.prefix AndAlso _
                                                            currentFCDA.lnClass = extRef.lnClass AndAlso _
                                                            currentLnInst = extRef.lnInst AndAlso _
                                                            currentFCDA.doName = extRef.doName AndAlso _
                                                            (currentFCDA.daName Is Nothing OrElse currentFCDA.daName.Length = 0) Then


                                                If currentGSEControl.datSet = currentDataSet.name Then
                                                    ' Only candidates with a valid node id are kept; -1
                                                    ' means the attribute was not found, not boolean, or
                                                    ' not allowed for the FC.
                                                    nodeID = GetNodeIDDOBroadcastRequestingDA(currentFCDA, scd, currentIED, extRef, displayMessages)
                                                    If nodeID <> -1 Then
                                                        validGsec.Add(New BaslertGSEControlStruc(nodeID, currentDataSet.FCDA.Count, iCount, currentGSEControl))
                                                    End If
                                                End If

                                            End If
                                            iCount += 1
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next

                    ' Third pass: the FCDA names only a logical node, so its whole content is
                    ' sent. It must have no doName and no daName.
                    For Each currentGSEControl In lDeviceNodeByIED.LN0.GSEControl
                        If extRefDataItem Is Nothing OrElse currentGSEControl.name = extRefDataItem.cbName Then
                            If lDeviceNodeByIED.LN0.DataSet IsNot Nothing Then
                                For Each currentDataSet In lDeviceNodeByIED.LN0.DataSet
                                    If currentDataSet.name = currentGSEControl.datSet Then

                                        Dim iCount As Integer = 0
                                        For Each currentFCDA In currentDataSet.FCDA
                                            Dim currentLnInst As String = If(String.IsNullOrEmpty(currentFCDA.lnInst), "", currentFCDA.lnInst)
                                            If currentFCDA.prefix = extRef.prefix AndAlso _
                                                            currentFCDA.lnClass = extRef.lnClass AndAlso _
                                                            currentLnInst = extRef.lnInst Then

                                                If currentFCDA.doName Is Nothing OrElse currentFCDA.doName.Length = 0 Then
                                                    If currentFCDA.daName Is Nothing OrElse currentFCDA.daName.Length = 0 Then
                                                        If currentGSEControl.datSet = currentDataSet.name Then
                                                            ' The node id depends on how deep the ExtRef points.
                                                            ' A daName means an attribute index across the LN, a
                                                            ' bare doName means a DO index, and neither means
                                                            ' node 0.
                                                            If extRef.daName IsNot Nothing AndAlso extRef.daName.Length > 0 Then
                                                                nodeID = GetNodeIDLNodeBroadcastRequestingDA(currentFCDA, scd, currentIED, extRef, displayMessages)
                                                            ElseIf extRef.doName IsNot Nothing AndAlso extRef.doName.Length > 0 Then
                                                                nodeID = GetNodeIDLNodeBroadcastRequestingDO(currentFCDA, scd, currentIED, extRef, displayMessages)
                                                            Else
                                                                nodeID = 0
                                                            End If

                                                            If nodeID <> -1 Then
                                                                validGsec.Add(New BaslertGSEControlStruc(nodeID, currentDataSet.FCDA.Count, iCount, currentGSEControl))
                                                            End If
                                                        End If

                                                    End If
                                                End If

                                            End If
                                            iCount += 1
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        Next

        ' With no candidates, the message distinguishes an ExtRef to an IED absent from the source
        ' from a known IED with no matching control.
        If validGsec.Count = 0 Then
            If displayMessages Then
                If Not foundIED Then
                    RaiseEvent PrivateError(String.Format("IED {0} does not exist in SCD file but is referenced from an ExtRef within IED ({1}), LN ({2}).", extRef.iedName, iedName, ln))
                Else
                    RaiseEvent PrivateError(String.Format("No GSEControl found for ExtRef {0}", extRef.intAddr))
                End If
            End If
        ElseIf validGsec.Count > 1 Then
            If displayMessages Then RaiseEvent PrivateError(String.Format("More than one GSEControl found for ExtRef {0}.  This error can be fixed on the Subscribed IED Goose tab.", extRef.intAddr))
        End If
        ' All three ByRef outputs are set from the single candidate. In every other case they are
        ' reset to -1, 0 and 0, overwriting values the passes assigned along the way.
        If validGsec.Count = 1 Then
            nodeID = validGsec.Item(0).nodeID
            itemCount = validGsec.Item(0).itemCount
            itemPosition = validGsec.Item(0).itemPosition
            Return validGsec.Item(0).data
        Else
            nodeID = -1
            itemCount = 0
            itemPosition = 0
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Searches every access point's tServer items and returns the first LDevice whose inst equals
    ''' ldInst.
    ''' </summary>
    Private Function GetLDeviceNodeByIEDNode(ByVal ldInst As String, ByVal ied As tIED, Optional ByVal displayMessages As Boolean = True) As tLDevice
        For Each currentAccessPoint As tAccessPoint In ied.AccessPoint
            If currentAccessPoint.Items IsNot Nothing Then
                For Each currentAccessPointItem In currentAccessPoint.Items
                    If TypeOf currentAccessPointItem Is tServer Then
                        Dim currentServer As tServer = CType(currentAccessPointItem, tServer)
                        For Each currentLDevice In currentServer.LDevice
                            If currentLDevice.inst = ldInst Then Return currentLDevice
                        Next
                    End If
                Next
            End If
        Next
        ' Returning Nothing here makes every caller treat the lookup as a failed match.
        If displayMessages Then RaiseEvent PrivateError(String.Format("No {0} LDevice node found for IED {1}", ldInst, ied.name))
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes the node id for a DO-level FCDA. Under the SP functional constraint, only
    ''' SGCB.CnfEdit is accepted, with the fixed id 3. Under any other FC, the id is the position of
    ''' the requested attribute among the DOType attributes that share the FCDA's FC.
    ''' </summary>
    Private Function GetNodeIDDOBroadcastRequestingDA(ByVal fcda As tFCDA, ByVal scd As SCL, ByVal ied As tIED, ByVal extRef As tExtRef, Optional ByVal displayMessages As Boolean = True) As Integer
        Dim nodeID As Integer = 0
        Dim foundItem As Boolean = False
        If fcda.fc = tFCEnum.SP Then
            If extRef.doName = "SGCB" AndAlso extRef.daName = "CnfEdit" Then
                nodeID = 3
                foundItem = True
            End If
        Else
            ' SGCB.CnfEdit is valid only under SP, so under any other FC it is rejected outright.
            If extRef.doName = "SGCB" AndAlso extRef.daName = "CnfEdit" Then Return -1

            Dim currentDO As tDOType = GetDOTypeByFCDA(fcda, scd, ied, displayMessages)
            If currentDO Is Nothing Then Return -1
            Dim dataAttributesCount As Integer = 0
            For Each currentDA As tBaseElement In currentDO.Items
                If TypeOf currentDA Is tDA Then
                    Dim currentDataAttribute As tDA = CType(currentDA, tDA)
                    ' Only attributes with the FCDA's FC are counted. Example: a DOType listing
                    ' stVal(ST), q(ST), t(ST) with an ST FCDA and daName "q" gives node id 1.
                    If currentDataAttribute.fc = fcda.fc Then
                        If currentDataAttribute IsNot Nothing AndAlso currentDataAttribute.name = extRef.daName Then
                            If ValidateExtRefSubscriptionType(currentDataAttribute.bType, currentDataAttribute.name, extRef.intAddr, displayMessages) Then
                                nodeID = dataAttributesCount
                                foundItem = True
                                Exit For
                            Else
                                Return -1
                            End If
                        End If
                        dataAttributesCount += 1
                    End If
                End If
            Next
        End If

        If foundItem = False Then Return -1
        Return nodeID
    End Function

    ''' <summary>
    ''' Computes the node id for an LN-level FCDA when the ExtRef names an attribute. The id is a
    ''' running count of attributes carrying the FCDA's FC, taken across the LN type's DOs in order,
    ''' up to the requested DO and attribute.
    ''' </summary>
    Private Function GetNodeIDLNodeBroadcastRequestingDA(ByVal fcda As tFCDA, ByVal scd As SCL, ByVal ied As tIED, ByVal extRef As tExtRef, Optional ByVal displayMessages As Boolean = True) As Integer
        Dim nodeID As Integer = -1
        Dim foundItem As Boolean = False

        If fcda.fc = tFCEnum.SP Then
            If extRef.doName = "SGCB" AndAlso extRef.daName = "CnfEdit" Then
                nodeID = 3
                foundItem = True
            End If
        Else
            If extRef.doName = "SGCB" AndAlso extRef.daName = "CnfEdit" Then Return -1

            Dim dataObjectArray As tDO() = GetDOArrayByFCDA(fcda, scd, ied, displayMessages)

            If dataObjectArray Is Nothing Then Return -1
            ' doPosition counts attributes, not DOs. Example: DOs Ind1 and Ind2, each with stVal,
            ' q, t under ST, and an ExtRef to Ind2.stVal give 3.
            Dim doPosition As Integer = 0
            For Each currentDO As tDO In dataObjectArray
                For Each currentDOT As tDOType In scd.DataTypeTemplates.DOType
                    If currentDOT.id = currentDO.type Then
                        For Each currentDA As tBaseElement In currentDOT.Items
                            Dim currentDataAttribute As tDA = TryCast(currentDA, tDA)
                            If currentDataAttribute IsNot Nothing AndAlso currentDataAttribute.fc = fcda.fc Then
                                If currentDO.name = extRef.doName AndAlso currentDataAttribute IsNot Nothing AndAlso currentDataAttribute.name = extRef.daName Then
                                    If ValidateExtRefSubscriptionType(currentDataAttribute.bType, currentDataAttribute.name, extRef.intAddr, displayMessages) Then
                                        nodeID = doPosition
                                        foundItem = True
                                        Exit For
                                    Else
                                        Return -1
                                    End If
                                End If
                                doPosition += 1
                            End If
                        Next
                        If foundItem = True Then Exit For
                    End If

                Next
                If foundItem = True Then Exit For
            Next
        End If
        If foundItem = False Then Return -1
        Return nodeID
    End Function

    ''' <summary>
    ''' Computes the node id for an LN-level FCDA when the ExtRef names only a DO. The id is that
    ''' DO's index among all DOs of the LN type, counting every DO whatever its FC.
    ''' </summary>
    Private Function GetNodeIDLNodeBroadcastRequestingDO(ByVal fcda As tFCDA, ByVal scd As SCL, ByVal ied As tIED, ByVal extRef As tExtRef, Optional ByVal displayMessages As Boolean = True) As Integer
        Dim nodeID As Integer = -1
        Dim foundItem As Boolean = False

        If fcda.fc = tFCEnum.SP Then
            If extRef.doName = "SGCB" AndAlso extRef.daName = "CnfEdit" Then
                nodeID = 3
                foundItem = True
            End If
        Else
            If extRef.doName = "SGCB" AndAlso extRef.daName = "CnfEdit" Then Return -1

            Dim dataObjectArray As tDO() = GetDOArrayByFCDA(fcda, scd, ied, displayMessages)

            If dataObjectArray Is Nothing Then Return -1
            Dim doPosition As Integer = 0
            For Each currentDO As tDO In dataObjectArray
                If currentDO IsNot Nothing AndAlso currentDO.name = extRef.doName Then
                    ' The boolean check here is applied to the DO's type attribute, so the DO is
                    ' accepted only if that value reads "boolean", ignoring case.
                    If ValidateExtRefSubscriptionType(currentDO.type, currentDO.name, extRef.intAddr, displayMessages) Then
                        nodeID = doPosition
                        foundItem = True
                        Exit For
                    Else
                        Return -1
                    End If
                End If
                doPosition += 1
            Next
            If foundItem = False Then Return -1
        End If
        Return nodeID
    End Function

    ''' <summary>
    ''' Accepts only a type string equal to "boolean", ignoring case. Otherwise it explains the
    ''' failure by intAddr alone when the node has no name, or by node name and intAddr.
    ''' </summary>
    Private Function ValidateExtRefSubscriptionType(ByVal nodeType As String, ByVal nodeName As String, ByVal intAddr As String, Optional ByVal displayMessages As Boolean = True) As Boolean
        If nodeType.ToLower = "boolean" Then
            Return True
        Else
            If displayMessages Then
                If nodeName Is Nothing OrElse nodeName.Length = 0 Then
                    RaiseEvent PrivateError(String.Format("ExtRef {0} must specify a boolean value for which to subscribe.", intAddr))
                Else
                    RaiseEvent PrivateError(String.Format("{0} within ExtRef {1} must be a boolean.", nodeName, intAddr))
                End If
            End If

            Return False
        End If
    End Function

    ''' <summary>
    ''' Resolves the DO list of the LN an FCDA points at. It first finds the LDevice by the FCDA's
    ''' ldInst, then the LN, then the LNodeType in DataTypeTemplates.
    ''' </summary>
    Private Function GetDOArrayByFCDA(ByVal fcda As tFCDA, ByVal scl As SCL, ByVal ied As tIED, Optional ByVal displayMessages As Boolean = True) As tDO()
        Dim ldeviceNode As tLDevice = GetLDeviceNodeByIEDNode(fcda.ldInst, ied, displayMessages)
        If ldeviceNode IsNot Nothing Then
            ' When LN0's class matches, its type is used without comparing prefix or inst. If that
            ' type is missing, the search falls through to the ordinary LNs.
            If ldeviceNode.LN0.lnClass = fcda.lnClass Then
                For Each currentLNodeType As tLNodeType In scl.DataTypeTemplates.LNodeType
                    If ldeviceNode.LN0.lnType = currentLNodeType.id Then
                        Return currentLNodeType.DO
                    End If
                Next
            End If

            For Each currentLN As tLN In ldeviceNode.LN
                If currentLN.lnClass = fcda.lnClass Then
                    ' inst is compared through ToString against the FCDA's lnInst text, together
                    ' with prefix, so both must agree.
                    If currentLN.inst.ToString = fcda.lnInst AndAlso currentLN.prefix = fcda.prefix Then
                        For Each currentLNodeType As tLNodeType In scl.DataTypeTemplates.LNodeType
                            If currentLNodeType.id = currentLN.lnType Then
                                Return currentLNodeType.DO
                            End If
                        Next
                    End If
                End If
            Next
        End If
        ' This can follow the LDevice message from GetLDeviceNodeByIEDNode, giving two messages
        ' for one failed lookup.
        If displayMessages Then RaiseEvent PrivateError(String.Format("Could not find LNodeType based on the following information from FCDA: prefix-{0}, lnClass-{1}, lnInst-{2}", fcda.prefix, fcda.lnClass, fcda.lnInst))
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the DO named by the FCDA in the LN type, then returns the DOType whose id equals that
    ''' DO's type. Returns Nothing with a message when either step fails.
    ''' </summary>
    Private Function GetDOTypeByFCDA(ByVal fcda As tFCDA, ByVal scl As SCL, ByVal ied As tIED, Optional ByVal displayMessages As Boolean = True) As tDOType
        Dim dataObjectArray As tDO() = GetDOArrayByFCDA(fcda, scl, ied, displayMessages)

        If dataObjectArray Is Nothing Then Return Nothing
        For Each tempDataObject As tDO In dataObjectArray
            If tempDataObject.name = fcda.doName Then
                For Each tempDOType As tDOType In scl.DataTypeTemplates.DOType
                    If tempDOType.id = tempDataObject.type Then
                        Return tempDOType
                    End If
                Next
            End If
        Next
        If displayMessages Then RaiseEvent PrivateError(String.Format("Could not find DOType {0} from FCDA.", fcda.doName))
        Return Nothing
    End Function

    ''' <summary>
    ''' Goes one level further than GetDOTypeByFCDA: the DA named by the FCDA in that DOType gives a
    ''' type id, which selects the DAType.
    ''' </summary>
    Private Function GetDATypeByFCDA(ByVal fcda As tFCDA, ByVal scl As SCL, ByVal ied As tIED) As tDAType
        Dim doType As tDOType = GetDOTypeByFCDA(fcda, scl, ied)

        If doType Is Nothing Then Return Nothing
        For Each currentItem As tBaseElement In doType.Items
            Dim dataAttribute As tDA = TryCast(currentItem, tDA)
            If dataAttribute IsNot Nothing AndAlso dataAttribute.name = fcda.daName Then
                For Each tempDaType As tDAType In scl.DataTypeTemplates.DAType
                    If tempDaType.id = dataAttribute.type Then
                        Return tempDaType
                    End If
                Next
            End If
        Next
        ' This message is raised regardless of any displayMessages setting, and the nested DOType
        ' lookup also uses its default of True.
        RaiseEvent PrivateError(String.Format("Could not find DAType {0} from FCDA.", fcda.daName))
        Return Nothing
    End Function
#End Region

End Class
