Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text.RegularExpressions
Imports Basler.BEST61850.Interface

''' <summary>
''' Class for handling SCL (.XML) files.
''' </summary>
Partial Public Class SCLManager

    ''' <summary>
    ''' Collects the EnumType of every BDA whose bType is "enum" (compared case-insensitively).
    ''' Returns Nothing, not an empty array, as soon as one enum id has no EnumType, after
    ''' raising SCLError. A DAType with no enum BDAs gives an empty array.
    ''' </summary>
    Private Function GetEnumTypes(daType As tDAType, ByVal dataTypeTemplates As tDataTypeTemplates) As tEnumType()
        Dim enums As New List(Of tEnumType)
        For Each bda In daType.BDA
            If bda.type IsNot Nothing Then
                If bda.bType.ToLower() = "enum" Then
                    Dim enumTypeIdFound As Boolean = False
                    For Each enumType In dataTypeTemplates.EnumType
                        If enumType.id = bda.type Then
                            enums.Add(enumType)
                            enumTypeIdFound = True
                            Exit For
                        End If
                    Next
                    If Not enumTypeIdFound Then
                        RaiseEvent SCLError(String.Format("No EnumType node exists for DAType {0}.{1}", daType.id, bda.name))
                        Return Nothing
                    End If
                End If
            End If
        Next
        Return enums.ToArray()
    End Function

    ''' <summary>
    ''' Only tDA items are examined, and SDOs are skipped. On the first enum DA whose type has
    ''' no EnumType, SCLError is raised and Nothing is returned.
    ''' </summary>
    Private Function GetEnumTypes(doType As tDOType, ByVal dataTypeTemplates As tDataTypeTemplates) As tEnumType()
        Dim enums As New List(Of tEnumType)
        For Each datype In doType.Items
            Dim da = TryCast(datype, tDA)
            If (da IsNot Nothing) AndAlso (da.bType.ToLower() = "enum") Then
                Dim enumTypeIdFound As Boolean = False
                For Each enumType In dataTypeTemplates.EnumType
                    If enumType.id = da.type Then
                        enums.Add(enumType)
                        enumTypeIdFound = True
                        Exit For
                    End If
                Next
                If Not enumTypeIdFound Then
                    RaiseEvent SCLError(String.Format("No EnumType node exists for DOType {0}.{1}", doType.id, da.name))
                    Return Nothing
                End If
            End If
        Next
        Return enums.ToArray()
    End Function

    ''' <summary>
    ''' Get the BEST61850PrivateData structure from an IED's private section.
    ''' </summary>
    Private Function GetPrivateDataForIED(scdOrCIDNeedingPrivateData As SCL, iedName As String) As BEST61850PrivateData
        ' Returns Nothing without raising SCLError when no IED in the SCL has this name. Only
        ' the first IED with a matching name is processed.
        Dim iedPrivate As BEST61850PrivateData = Nothing
        For Each ied As tIED In scdOrCIDNeedingPrivateData.IED
            If ied.name = iedName Then
                If ied.Private Is Nothing Then
                    RaiseEvent SCLError(String.Format("Error Getting Private Data For IED {0}: No ModelNumber found in private section.", iedName))
                    Return Nothing
                Else
                    iedPrivate = _privateBuilder.GetBEST61850PrivateData(ied, True)
                    If iedPrivate Is Nothing Then
                        Return Nothing
                    End If
                End If
                ' The GOOSE subscription list is cleared here and then rebuilt from the
                ' ExtRefs below, so any subscription data already in the private section is
                ' discarded.
                iedPrivate.GooseSubscription = Nothing

                If Not _cidValidation.ValidateIntAddr(ied, scdOrCIDNeedingPrivateData.DataTypeTemplates, True) Then
                    Return Nothing
                End If

                'Populate empty PrivateGooseSubscribe elements with the data we get from SCD tLN and tLN0.
                If Not _cidValidation.ValidateGSEControlCount(ied, iedName, False) Then
                    Return Nothing
                End If

                For Each ap In ied.AccessPoint
                    If ap.Items IsNot Nothing Then
                        For Each s_ In ap.Items
                            Dim server = TryCast(s_, tServer)
                            If server IsNot Nothing Then
                                For Each LDevice In server.LDevice
                                    If LDevice.LN Is Nothing Then Continue For
                                    For Each LN In LDevice.LN
                                        If LN.Inputs IsNot Nothing AndAlso LN.Inputs.ExtRef IsNot Nothing Then
                                            Dim baslerExtRefPrivateDataList As BaslerExtRefDataPrivate = ExtRefPrivateBuilder.GetBaslerExtRefPrivateData(LN.Inputs)
                                            If baslerExtRefPrivateDataList IsNot Nothing Then 'Do we have any Basler private data in the extrefs?
                                                For Each extref In LN.Inputs.ExtRef
                                                    Dim baslerExtRefData As BaslerExtRefData = ExtRefPrivateBuilder.GetBaslerExtRefDataItem(baslerExtRefPrivateDataList, extref)
                                                    Dim currentScl = _cidList(baslerExtRefData.iedName).SCL 'Always get this from the workspace because we might have modified the ExtRef data.
                                                    ' A single ExtRef that fails to update aborts the
                                                    ' whole private data build.
                                                    If _privateBuilder.UpdatePrivateGooseSubscribes(iedPrivate, baslerExtRefData, iedName, LDevice.inst, LN, extref, currentScl, True) = False Then
                                                        Return Nothing
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next
                                Next
                            End If
                        Next
                    End If
                Next 'end for...next loop on ied.AccessPoint
                'Validate the count and write error if counts don't match.
                If Not _cidValidation.ValidateGooseSubscribeCount(iedPrivate, iedName) Then
                    Return Nothing
                End If
                Exit For
            End If
        Next 'end for...next loop on scl.IED
        Return iedPrivate
    End Function

    ''' <summary>
    ''' Get an easyIED interface from an SCL file.
    ''' </summary>
    Public Function GetEasyIEDFromSCL(scl As SCL, Optional index As Integer = 0) As EasyIED
        ' The CID is built without a private section, and index selects which IED of the SCL
        ' is used.
        Return GetEasyIED(GetCIDFromSCD(scl, scl.IED(index), False))
    End Function

#Region "Public Interface Functions"
    ''' <summary>
    ''' Create a CID file object from the SCD FIle
    ''' </summary>
    Private Function GetCIDFromSCD(scd As SCL, ied As tIED, Optional BuildPrivateSection As Boolean = True) As tCID
        Dim newCidSCL As New SCL
        Dim isBaslerIED As Boolean
        Dim privateData As BEST61850PrivateData
        newCidSCL.Header = scd.Header 'Same Header
        For s As Int32 = 0 To scd.Communication.SubNetwork.Length - 1
            Dim sn As tSubNetwork = scd.Communication.SubNetwork(s)
            ' Communication stays Nothing if this IED has no ConnectedAP in any subnetwork.
            If sn.ConnectedAP IsNot Nothing Then
                For ap As Int32 = 0 To sn.ConnectedAP.Length - 1
                    If sn.ConnectedAP(ap).iedName = ied.name Then
                        Dim newSubNetwork As tSubNetwork
                        If newCidSCL.Communication Is Nothing Then
                            newCidSCL.Communication = New tCommunication
                        End If
                        Dim insertUBound As Int32 = 0 'When we're creating the copy from the workspace SCL, we take the first connectedAP. If multiple exist, it's an error situation.
                        If newCidSCL.Communication.SubNetwork IsNot Nothing Then
                            ' Using the current Count as the new upper bound grows the array
                            ' by exactly one; for example, a length of 1 becomes ReDim(1),
                            ' giving length 2 with the new entry at index 1. Each matching
                            ' ConnectedAP therefore adds its own SubNetwork entry holding only
                            ' that one access point.
                            insertUBound = newCidSCL.Communication.SubNetwork.Count
                        End If
                        ReDim Preserve newCidSCL.Communication.SubNetwork(insertUBound)
                        newCidSCL.Communication.SubNetwork(insertUBound) = New tSubNetwork
                        newSubNetwork = newCidSCL.Communication.SubNetwork(insertUBound)
                        With newSubNetwork
                            .name = sn.name
                            .type = sn.type
                            .Text = sn.Text
                            .BitRate = sn.BitRate
                            ReDim Preserve .ConnectedAP(0)
                            .ConnectedAP(0) = sn.ConnectedAP(ap)
                        End With
                    End If
                Next
            End If
        Next
        ' The CID holds exactly one IED, which is why callers always read SCL.IED(0).
        ReDim newCidSCL.IED(0)
        newCidSCL.IED(0) = ied
        isBaslerIED = IsBasler(ied)
        ' When the IED is not Basler, or BuildPrivateSection is False, the private section on
        ' the IED is left as it is, and the private section is not validated.
        If isBaslerIED Then
            'Get the Private data for the ied we found and put it in the CID's private section.
            If BuildPrivateSection Then
                ' Private data is read from the whole SCD rather than the CID, because ExtRef
                ' resolution needs the other IEDs.
                privateData = GetPrivateDataForIED(scd, newCidSCL.IED(0).name)
                If privateData Is Nothing Then
                    Return Nothing
                Else
                    If _cidValidation.ValidateBEST61850PrivateSection(privateData, True) Then
                        ReDim newCidSCL.IED(0).Private(0)
                        newCidSCL.IED(0).Private(0) = _privateBuilder.ConvertBEST61850PrivateDataToTPrivate(privateData)
                    Else
                        Return Nothing
                    End If
                End If
                ExtRefPrivateBuilder.VerifyExtRefPrivateData(ied)
            End If
        End If
        ' Copy all the data type templates in the scd which are needed by the cid logical nodes 
        newCidSCL.DataTypeTemplates = New tDataTypeTemplates()
        For Each ap In ied.AccessPoint
            If ap.Items IsNot Nothing Then
                For Each s_ In ap.Items
                    Dim server = TryCast(s_, tServer) 'Because Items is an array of tUnNaming objects.
                    If server IsNot Nothing Then
                        For Each LDevice In server.LDevice
                            If Not PopulateDataTypeTemplatesFromLNodeType(LDevice.LN0.lnType, scd.DataTypeTemplates, newCidSCL.DataTypeTemplates) Then
                                Return Nothing
                            End If
                            If LDevice.LN IsNot Nothing Then
                                For Each LN In LDevice.LN
                                    If Not PopulateDataTypeTemplatesFromLNodeType(LN.lnType, scd.DataTypeTemplates, newCidSCL.DataTypeTemplates) Then
                                        Return Nothing
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
        Return New tCID(ied.name, isBaslerIED, GetWorkspaceNewCIDIcon(isBaslerIED), newCidSCL)
    End Function
#End Region

#Region "Deadband Settings"

    ''' <summary>
    ''' Create a list of DeadbandDetails using a DOI element in a CID.
    ''' </summary>
    Private Function FindDeadBands(ByVal DOI As tDOI, LNInst As UInteger) As List(Of DeadbandDetails)
        ' A "db" DAI directly under the DOI produces an entry with an empty SDI path. Only the
        ' first Val is used, and it is passed through CInt.
        Dim list As New List(Of DeadbandDetails)()

        If DOI.Items IsNot Nothing Then
            For Each child In DOI.Items
                If TypeOf child Is tDAI Then
                    Dim sDAI As tDAI = TryCast(child, tDAI)
                    If Not sDAI Is Nothing Then
                        If sDAI.name = "db" Then
                            If sDAI.Val IsNot Nothing AndAlso sDAI.Val.Length > 0 Then 'There should be only one value in the array.
                                list.Add(New DeadbandDetails(DOI.name, "", CInt(sDAI.Val(0).Value), LNInst))
                            End If
                        End If
                    End If
                End If
                If TypeOf child Is tSDI Then
                    Dim sSDI As tSDI = TryCast(child, tSDI)
                    If sSDI IsNot Nothing Then
                        ' An SDI directly under the DOI starts the path with its own name.
                        list.AddRange(FindDeadBands(sSDI, DOI.name, sSDI.name, LNInst))
                    End If
                End If
            Next
        End If

        Return list
    End Function

    ''' <summary>
    ''' Create a list of DeadbandDetails using a SDI element in a CID.
    ''' </summary>
    Private Function FindDeadBands(ByVal SDI As tSDI, ByVal DOIName As String, ByVal SDIName As String, LNInst As UInteger) As List(Of DeadbandDetails)
        Dim list As New List(Of DeadbandDetails)()

        If SDI.Items IsNot Nothing Then
            For Each child In SDI.Items
                If TypeOf child Is tDAI Then
                    Dim sDAI As tDAI = TryCast(child, tDAI)
                    If Not sDAI Is Nothing Then
                        If sDAI.name = "db" Then
                            If sDAI.Val IsNot Nothing AndAlso sDAI.Val.Length > 0 Then 'There should be only one value in the array.
                                list.Add(New DeadbandDetails(DOIName, SDIName, CInt(sDAI.Val(0).Value), LNInst))
                            End If
                        End If
                    End If
                End If
                If TypeOf child Is tSDI Then
                    Dim sSDI As tSDI = TryCast(child, tSDI)
                    If sSDI IsNot Nothing Then
                        ' Nested SDI names are joined with "$" to build the path stored in
                        ' DeadbandDetails. For example, SDI "phsA" containing SDI "cVal" with
                        ' a "db" DAI yields the path "phsA$cVal" under the DOI name.
                        Dim childPath As String
                        If Not String.IsNullOrWhiteSpace(SDIName) Then
                            childPath = String.Format("{0}${1}", SDIName, sSDI.name)
                        Else
                            childPath = sSDI.name
                        End If
                        list.AddRange(FindDeadBands(sSDI, DOIName, childPath, LNInst))
                    End If
                End If
            Next
        End If
        Return list
    End Function


#End Region


#Region "Generic Helper Functions"
    ''' <summary>
    ''' Deep copy by binary round trip. T and everything reachable from it must be serializable,
    ''' or Serialize throws. The 1000-byte capacity is only the initial size, because
    ''' MemoryStream grows as needed.
    ''' </summary>
    Friend Shared Function CloneObject(Of T)(obj As T) As T
        Using stream = New MemoryStream(1000)
            Dim formatter = New BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Clone))
            formatter.Serialize(stream, obj)
            ' The stream must be rewound before deserializing, or Deserialize would start
            ' reading at the end of the written data.
            stream.Seek(0, SeekOrigin.Begin)
            Return CType(formatter.Deserialize(stream), T)
        End Using
    End Function

    Friend Shared Function GetNewNameBasedOnOriginal(originalName As String, listOfNames As List(Of String)) As String
        Dim newNameToReturn As String = originalName
        ' A trailing "_<digits>" is treated as a counter and incremented, so "Feeder_9"
        ' becomes "Feeder_10" and "Feeder_007" becomes "Feeder_8". Any other name gets "_1"
        ' appended. Convert.ToInt32 throws OverflowException if the digit run exceeds Int32.
        If Regex.IsMatch(originalName, "_[0-9]+$") Then   'This is a name we have created by adding _#.
            Dim endNumber As Integer = Convert.ToInt32(originalName.Substring(originalName.LastIndexOf("_") + 1))
            newNameToReturn = originalName.Substring(0, originalName.LastIndexOf("_") + 1) + (endNumber + 1).ToString() 'Increment the number and keep the "_" separator.
            ' The recursion keeps stepping the counter until the name is free, so its depth
            ' equals the number of consecutive taken names. The original name itself is never
            ' checked, so the result always differs from it. List.Contains compares
            ' case-sensitively.
            If listOfNames.Contains(newNameToReturn) Then   'If the name is already in the list, get a newer name until the new name is not found in the list.
                Return GetNewNameBasedOnOriginal(newNameToReturn, listOfNames)
            Else
                Return newNameToReturn
            End If
        Else
            newNameToReturn = originalName + "_1"
            If listOfNames.Contains(newNameToReturn) Then
                Return GetNewNameBasedOnOriginal(newNameToReturn, listOfNames)
            Else
                Return newNameToReturn
            End If
        End If
    End Function

    ''' <summary>
    ''' Used by SCD and CID functions to assign values to subnet address. May have SCD or CID type.
    ''' </summary>
    Friend Shared Sub SetSubNetworkAddress(ByRef subNetworkAddress As SubNetworkAddress, ByVal origAddress() As tP)
        ' P entries with types not listed are ignored. If a type appears twice, the last value
        ' wins. The type match is case-sensitive.
        For i = 0 To origAddress.Count - 1
            Select Case origAddress(i).type
                Case "MAC-Address"
                    subNetworkAddress.macAddress = origAddress(i).Value
                Case "APPID"
                    subNetworkAddress.appId = origAddress(i).Value
                Case "VLAN-ID"
                    subNetworkAddress.vLanID = origAddress(i).Value
                Case "VLAN-PRIORITY"
                    subNetworkAddress.vLanPriority = origAddress(i).Value
            End Select
        Next
    End Sub


#End Region


#Region "SCL Helper"

    ''' <summary>
    ''' Is this IED a Basler relay?
    ''' </summary>
    Friend Function IsBasler(cid As tIED) As Boolean
        ' False when the IED has no private section, when the private data cannot be read, or
        ' when the device template check fails.
        Dim bIsBasler As Boolean = False
        If cid.Private IsNot Nothing Then
            Dim best61850ied = _privateBuilder.GetBEST61850PrivateData(cid, False)
            If best61850ied IsNot Nothing Then
                Dim deviceTemplates = _db.GetDeviceTemplateNames(best61850ied.BEST61850Data.deviceName)
                If CIDValidation.isBasler(best61850ied, deviceTemplates) Then
                    bIsBasler = True
                End If
            End If
        End If
        Return bIsBasler
    End Function

    ''' <summary>
    ''' Returns the first LNodeType whose id matches, or Nothing.
    ''' </summary>
    Friend Shared Function GetLNodeType(lnType As String, dataTypeTemplates As tDataTypeTemplates) As tLNodeType
        For Each lnodeType In dataTypeTemplates.LNodeType
            If lnType = lnodeType.id Then
                Return lnodeType
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Return the DOType for the object referenced.
    ''' </summary>
    ''' <param name="lnType">The LNType name.</param>
    ''' <param name="doName">The DO or SDO of the DOType to find.</param>
    Friend Overloads Shared Function GetDOType(lnType As String, doName As String, datatypetemplates As tDataTypeTemplates) As tDOType
        Dim lnodeType As tLNodeType = GetLNodeType(lnType, datatypetemplates)
        Return GetDOType(lnodeType, doName, datatypetemplates)
    End Function

    ''' <summary>
    ''' Return the DOType for the object referenced.
    ''' </summary>
    ''' <param name="lNodeType">The LNType containing the DO name.</param>
    ''' <param name="doname">The DO or SDO of the DOType to find.</param>
    Friend Overloads Shared Function GetDOType(lNodeType As tLNodeType, doname As String, ByVal dataTypeTemplates As tDataTypeTemplates) As tDOType
        ' A dotted path such as "A.B.C" matches "A" against the DO names, and the remainder is
        ' resolved through SDOs by the tDOType overload. A DO whose DOType id is missing is
        ' skipped, and the search continues.
        If doname Is Nothing Then
            Return Nothing
        End If
        If doname.Contains(".") Then
            For Each doNode In lNodeType.DO
                If doNode.name = doname.Split("."c).First() Then
                    For Each doType In dataTypeTemplates.DOType
                        If doType.id = doNode.type Then
                            Return GetDOType(doType, doname.Substring(doname.IndexOf("."c) + 1), dataTypeTemplates)
                        End If
                    Next
                End If
            Next
        Else
            For Each doNode In lNodeType.DO
                If doNode.name = doname Then
                    For Each doType In dataTypeTemplates.DOType
                        If doType.id = doNode.type Then
                            Return doType 'This is the one.
                        End If
                    Next
                End If
            Next
        End If
        Return Nothing 'We didn't find a DOType.
    End Function

    ''' <summary>
    ''' Same resolution as the tLNodeType overload, but over a bare DO array.
    ''' </summary>
    Friend Overloads Shared Function GetDOType(doArray As tDO(), doname As String, ByVal dataTypeTemplates As tDataTypeTemplates) As tDOType
        If doname Is Nothing Then
            Return Nothing
        End If
        If doname.Contains(".") Then
            For Each doNode In doArray
                If doNode.name = doname.Split("."c).First() Then
                    For Each doType In dataTypeTemplates.DOType
                        If doType.id = doNode.type Then
                            Return GetDOType(doType, doname.Substring(doname.IndexOf("."c) + 1), dataTypeTemplates)
                        End If
                    Next
                End If
            Next
        Else
            For Each doNode In doArray
                If doNode.name = doname Then
                    For Each doType In dataTypeTemplates.DOType
                        If doType.id = doNode.type Then
                            Return doType 'This is the one.
                        End If
                    Next
                End If
            Next
        End If
        Return Nothing 'We didn't find a DOType.
    End Function



    ''' <summary>
    ''' Return the DOType for the object referenced in doType
    ''' </summary>
    ''' <param name="doType">    The doType containing the SDO name.    </param>
    ''' <param name="sdoName">   The SDO name.  Can contain an object path.</param>
    ''' <param name="datatypetemplates"></param>
    ''' <returns></returns>
    Friend Overloads Shared Function GetDOType(doType As tDOType, sdoName As String, ByVal datatypetemplates As tDataTypeTemplates) As tDOType
        ' Only tSDO items are matched, and DAs in Items are ignored. Returns Nothing if any
        ' path segment is not found.
        If sdoName.Contains(".") Then
            For Each datype In doType.Items
                Dim sdo = TryCast(datype, tSDO)
                If sdo IsNot Nothing AndAlso sdo.name = sdoName.Split("."c).First() Then
                    For Each doT In datatypetemplates.DOType
                        If doT.id = sdo.type Then
                            Return GetDOType(doT, sdoName.Substring(sdoName.IndexOf("."c) + 1), datatypetemplates)
                        End If
                    Next doT
                End If
            Next
        Else
            For Each datype In doType.Items
                Dim sdo = TryCast(datype, tSDO)
                If sdo IsNot Nothing AndAlso sdo.name = sdoName Then
                    For Each doT In datatypetemplates.DOType
                        If doT.id = sdo.type Then
                            Return doT 'This is what we are looking for.
                        End If
                    Next doT
                End If
            Next
        End If
        Return Nothing 'We didn't find anything.
    End Function


    ''' <summary>
    ''' Last return value will contain the DAType needed to find bType.
    ''' </summary>
    Friend Shared Function GetDAType(lnType As String, doName As String, daName As String, datatypetemplates As tDataTypeTemplates, Optional fc As String = Nothing) As DATypeReturn


        Dim doType As tDOType = GetDOType(lnType, doName, datatypetemplates)
        Return GetDAType(doType, daName, datatypetemplates, fc)
    End Function

    ''' <summary>
    ''' Get either the DAType of the DA or the bType of the DA. If daName has '.' in it, return only the daType.
    ''' If fc is not Nothing, will only get the DA of the specific FC.
    ''' </summary>
    Friend Shared Function GetDAType(doType As tDOType, daName As String, ByVal dataTypeTemplates As tDataTypeTemplates, Optional fc As String = Nothing) As DATypeReturn
        ' For a dotted name, fc filters only the top-level DA. The remaining segments are
        ' resolved through BDAs, and that result never carries .da.
        If daName.Contains(".") Then
            For Each datype In doType.Items
                Dim da = TryCast(datype, tDA)
                If da IsNot Nothing AndAlso da.name = daName.Split("."c).First() Then

                    ' The condition amounts to "fc is Nothing or equals the DA's fc text".
                    If ((fc IsNot Nothing) AndAlso (fc = da.fc.ToString())) Or fc Is Nothing Then
                        For Each daT In dataTypeTemplates.DAType
                            If daT.id = da.type Then
                                Return GetDAType(daT, daName.Substring(daName.IndexOf("."c) + 1), dataTypeTemplates)
                            End If
                        Next
                    End If
                End If
            Next
        Else
            For Each datype In doType.Items
                Dim da = TryCast(datype, tDA)
                If da IsNot Nothing AndAlso da.name = daName Then
                    'We either want this item, and it's the right fc (if fc is not nothing, in other words we care) or we want this item only.

                    If ((fc IsNot Nothing) AndAlso (fc = da.fc.ToString())) Or fc Is Nothing Then
                        ' For a struct, only daType is set. Otherwise bType and the DA itself
                        ' are returned. A struct whose DAType id is missing falls through, and
                        ' the loop moves on to the next DA.
                        If da.bType.ToLower() = "struct" Then
                            For Each daTypeTemplate In dataTypeTemplates.DAType
                                If daTypeTemplate.id = da.type Then
                                    Return New DATypeReturn() With {.daType = daTypeTemplate} 'This is what we are looking for.
                                End If
                            Next
                        Else
                            Return New DATypeReturn() With {.bType = da.bType, .da = da}
                        End If
                    End If
                End If
            Next
        End If
        Return Nothing 'Not found.
    End Function

    ''' <summary>
    ''' Get either the DAType of the BDA or the bType of the BDA. If daName has '.' in it, return only the daType.
    ''' </summary>
    Friend Shared Function GetDAType(daType As tDAType, bdaName As String, ByVal dataTypeTemplates As tDataTypeTemplates) As DATypeReturn
        If bdaName.Contains(".") Then
            For Each bda In daType.BDA
                If bda.name = bdaName.Split("."c).First() Then
                    For Each daT In dataTypeTemplates.DAType
                        If daT.id = bda.type Then
                            Return GetDAType(daT, bdaName.Substring(bdaName.IndexOf("."c) + 1), dataTypeTemplates)
                        End If
                    Next
                End If
            Next
        Else
            For Each bda In daType.BDA
                If bda.name = bdaName Then
                    If bda.bType.ToLower() = "struct" Then
                        For Each daT In dataTypeTemplates.DAType
                            If daT.id = bda.type Then
                                Return New DATypeReturn() With {.daType = daT} 'This is what we are looking for.
                            End If
                        Next
                    Else
                        ' Unlike the DO-level overload, .da is not set for a basic BDA.
                        Return New DATypeReturn() With {.bType = bda.bType}
                    End If
                End If
            Next
        End If

        Return Nothing
    End Function

#End Region


    ''' <summary>
    ''' Looks in the data provided to see if it finds a CID that has the same name as cidName.
    ''' </summary>
    Public Function CheckWorkspaceForCID(cidName As String) As Boolean
        Return _cidList.Contains(cidName)
    End Function

    ''' <summary>
    ''' True means the GSEControl count check failed for the IED, and that check is the one
    ''' GetPrivateDataForIED runs with False.
    ''' </summary>
    Public Function GoosePublishCountAtMax(cidName As String, scdName As String, type As SCLManager.IEDType) As Boolean
        Dim cid = GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)
        'Validate the count and write error if counts don't match.
        Return Not _cidValidation.ValidateGSEControlCount(cid.SCL.IED(0), cid.SCL.IED(0).name, True)
    End Function

    Public Function DatasetCountAtMax(cidName As String, scdName As String, type As SCLManager.IEDType) As Boolean
        Dim cid = GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)
        'Validate the count and write error if counts don't match.
        Return Not _cidValidation.ValidateDatasetCount(cid.SCL.IED(0), cid.SCL.IED(0).name, True)
    End Function


    Public Function ReportControlCountAtMax(cidName As String, scdName As String, type As SCLManager.IEDType) As Boolean
        Dim cid = GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)
        'Validate the count and write error if counts don't match.
        Return Not _cidValidation.ValidateReportControlCount(cid.SCL.IED(0), cid.SCL.IED(0).name, True)
    End Function


    Public Function GetBaslerApplicationVersionString(deviceName As String, icdTemplateVersion As String) As String
        Dim devVersion = New DeviceVersionData(_db, deviceName)
        Return devVersion.GetAppVersionString(icdTemplateVersion)
    End Function

    ''' <summary>
    ''' templateType is used only for template IEDs; all other types read the workspace CID.
    ''' </summary>
    Public Function GetGoosePublishSize(gsecName As String, iedName As String, iedType As IEDType, templateType As TemplateType) As Integer
        Dim cid As tCID
        Select Case iedType
            Case IEDType.Template
                cid = GetTemplateCID(templateType, iedName, Nothing)
            Case Else
                cid = GetWorkspaceCID(iedName, True)
        End Select
        Return _cidValidation.GetGoosePublishSize(gsecName, cid.SCL.IED(0), cid.SCL.DataTypeTemplates)
    End Function


    ''' <summary>
    ''' LDevice inst values are returned in document order across all servers, and duplicates
    ''' are kept.
    ''' </summary>
    Public Function GetAllLDevicesForCID(cidName As String, scdName As String, type As SCLManager.IEDType) As List(Of String)
        Dim cid = GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)
        Dim devices As New List(Of String)
        For Each ap In cid.SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing Then
                For Each s_ In ap.Items
                    Dim server = TryCast(s_, tServer) 'Because Items is an array of tUnNaming objects.
                    If server IsNot Nothing Then
                        For Each LDevice In server.LDevice
                            devices.Add(LDevice.inst)
                        Next
                    End If
                Next
            End If
        Next
        Return devices
    End Function

    ''' <summary>
    ''' Only the first LDevice with a matching inst is read. LN0 comes first in the list with an
    ''' empty prefix. Returns an empty list when the inst is not found.
    ''' </summary>
    Public Function GetLogicalNodeDataForLDevice(cidName As String, scdName As String, lDeviceInst As String, type As SCLManager.IEDType) As List(Of LogicalNodeData)
        Dim cid = GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)
        Dim lNodes As New List(Of LogicalNodeData)
        Dim foundLDevice As Boolean = False
        For Each ap In cid.SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing Then
                For Each s_ In ap.Items
                    Dim server = TryCast(s_, tServer) 'Because Items is an array of tUnNaming objects.
                    If server IsNot Nothing Then
                        For Each LDevice In server.LDevice
                            If LDevice.inst = lDeviceInst Then
                                If LDevice.LN0 IsNot Nothing Then
                                    lNodes.Add(New LogicalNodeData(LDevice.LN0.lnType, LDevice.LN0.lnClass, String.Empty, LDevice.LN0.inst.ToString()))
                                End If
                                If LDevice.LN IsNot Nothing Then
                                    For Each LN In LDevice.LN
                                        lNodes.Add(New LogicalNodeData(LN.lnType, LN.lnClass, LN.prefix, LN.inst.ToString()))
                                    Next
                                End If
                                foundLDevice = True
                                Exit For
                            End If
                        Next
                    End If
                    ' These checks carry the Exit For out of the nested loops once the LDevice
                    ' has been read.
                    If foundLDevice Then
                        Exit For
                    End If
                Next
            End If
            If foundLDevice Then
                Exit For
            End If
        Next
        Return lNodes

    End Function
End Class
