' Lists GOOSE subscription choices from an IED configuration and removes a published GOOSE control
' block from it. Each public method loads the configuration through GetCID and walks the first
' IED's access points, their tServer items and logical devices down to LN0 or a regular LN. It
' then reads the DataTypeTemplates to turn the DO and DA types it finds into name lists or
' DataTags. Names from one query fit the next: GSEControl names feed GetDatasetsForGSEControl and
' GetDataTagsForSubscribedDataset, and DO names feed GetLowestLevelDANamesForDO and GetFCForDA.
' All of them treat the string SGCB as a pseudo-DO for setting group control, mapped to fixed DA
' names, the SP constraint and a CnfEdit tag. The private Populate helpers recurse through SDOs
' and struct DAs and keep only boolean leaves whose fc matches the FCDA. RemovePublishedGoose is
' the only method here that changes the loaded configuration.
Imports Basler.BEST61850.Interface

Partial Public Class SCLManager


#Region "GOOSE Subscribing"


    ''' <summary>
    ''' Returns a list of GSEControl names for the specified Logical Device
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="lDeviceInst"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGSEControlDataForLDevice(ByVal cidName As String, ByVal scdName As String, ByVal lDeviceInst As String, ByVal type As IEDType) As List(Of String)

        ' GetCID is called with the User template type, and only IED(0) of the result is searched,
        ' so any other IEDs in an SCD are never consulted by this method.
        Dim cid As tCID = Me.GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)

        ' Stays empty both when no logical device has instance lDeviceInst and when the matching
        ' device has no GSEControl array, so callers cannot tell those two cases apart.
        Dim retList As New List(Of String)

        ' Set on the first logical device whose inst matches, even if it has no GSE controls; the
        ' Exit For checks below use it to unwind the nested loops, so only that first matching
        ' device is reported.
        Dim found As Boolean = False

        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            ' Access points with no Items are skipped.
            If accessPoint.Items IsNot Nothing Then
                For Each item As Object In accessPoint.Items
                    ' Items holds the access point's mixed children; TryCast returns Nothing for
                    ' anything that is not a tServer, so those entries are passed over without
                    ' error.
                    Dim server As tServer = TryCast(item, tServer)

                    If server IsNot Nothing Then
                        For Each logicalDevice As tLDevice In server.LDevice
                            ' Instance names are compared with case-sensitive string equality.
                            If logicalDevice.inst = lDeviceInst Then
                                'return datasets
                                If logicalDevice.LN0.GSEControl IsNot Nothing Then
                                    For Each gseControl As tGSEControl In logicalDevice.LN0.GSEControl
                                        ' Control names are added in document order; a name that
                                        ' appears twice in LN0 is returned twice.
                                        retList.Add(gseControl.name)
                                    Next
                                End If

                                found = True
                                ' Leaves the LDevice loop; the found checks below then leave the
                                ' item loop and the access point loop in turn.
                                Exit For
                            End If
                        Next
                    End If

                    If found Then Exit For
                Next
            End If

            If found Then Exit For
        Next

        Return retList

    End Function


    ''' <summary>
    ''' Returns a list of lowest level DO names for the specified Logical Node (dot-delimited if the DO is a struct).
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="lDeviceInst"></param>
    ''' <param name="logicalNode"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLowestLevelDONamesForLogicalNode(ByVal cidName As String, ByVal scdName As String, ByVal lDeviceInst As String, ByVal logicalNode As LogicalNodeData, ByVal type As IEDType) As List(Of String)

        ' Results are DO names, or DO.SDO names when a DO type has SDO children; only one level of
        ' SDO is expanded here, unlike PopulateDataTagsForDOType, which recurses.
        Dim cid As tCID = Me.GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)

        Dim retList As New List(Of String)

        ' Set once LN0 or a regular LN matches, and used below to unwind every enclosing loop so
        ' only the first match is listed.
        Dim foundLnResult As Boolean = False

        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If accessPoint.Items IsNot Nothing Then
                For Each item As Object In accessPoint.Items
                    Dim server As tServer = TryCast(item, tServer)

                    If server IsNot Nothing Then
                        For Each logicalDevice As tLDevice In server.LDevice
                            If logicalDevice.inst = lDeviceInst Then
                                ' LN0 is matched by lnClass alone, with no prefix or instance
                                ' compared; when it matches, the device's regular LNs are not
                                ' searched at all.
                                If logicalDevice.LN0 IsNot Nothing AndAlso logicalNode IsNot Nothing AndAlso
                                    logicalDevice.LN0.lnClass = logicalNode.LogicalNodeClass Then

                                    ' GetLNodeType resolves LN0's lnType in the DataTypeTemplates,
                                    ' and each DO entry of that type is then resolved to its
                                    ' DOType by DO name.
                                    For Each [dO] As tDO In Me.GetLNodeType(logicalDevice.LN0.lnType, cid.SCL.DataTypeTemplates).DO
                                        Dim doType As tDOType = Me.GetDOType(logicalDevice.LN0.lnType, [dO].name, cid.SCL.DataTypeTemplates)

                                        Dim foundSdo As Boolean = False
                                        ' Items mixes SDO and DA children and only SDOs count
                                        ' here. Example: a DO "A" whose type holds SDOs "x" and
                                        ' "y" yields "A.x" and "A.y", while a DO "B" holding only
                                        ' DAs yields "B".
                                        For Each sdo As Object In doType.Items
                                            If TypeOf sdo Is tSDO Then
                                                foundSdo = True
                                                retList.Add(String.Format("{0}.{1}", [dO].name, DirectCast(sdo, tSDO).name))
                                            End If
                                        Next

                                        'in the case where there were no SDOs found for this DO
                                        'add only the DO name
                                        If Not foundSdo Then
                                            retList.Add([dO].name)
                                        End If
                                    Next

                                    'add SGCB to the list if the LN has a setting controls
                                    If logicalDevice.LN0.SettingControl IsNot Nothing Then
                                        ' SGCB is added whenever LN0 has a SettingControl;
                                        ' GetLowestLevelDANamesForDO and GetFCForDA recognize it
                                        ' by this exact string, so the three methods must stay in
                                        ' step.
                                        retList.Add("SGCB")
                                    End If

                                    foundLnResult = True
                                    ' Leaves the LDevice loop; foundLnResult then unwinds the item
                                    ' and access point loops.
                                    Exit For
                                Else

                                    ' Reached only when LN0 is missing or did not match; a regular
                                    ' LN must match prefix and lnClass here and instance below.
                                    For Each lnItem As tLN In logicalDevice.LN
                                        'looks at Prefix/LNClass/Instance to be unique 
                                        If logicalNode IsNot Nothing AndAlso lnItem.prefix = logicalNode.Prefix AndAlso
                                            lnItem.lnClass = logicalNode.LogicalNodeClass Then

                                            ' inst is compared through ToString against the
                                            ' caller's Instance text, so formatting must agree
                                            ' exactly; an Instance of "01" never matches an inst
                                            ' that renders as "1".
                                            If lnItem.inst.ToString = logicalNode.Instance Then
                                                ' Same one-level DO/SDO listing as the LN0 branch,
                                                ' but using this LN's lnType; SGCB is never added
                                                ' for a regular LN.
                                                For Each [dO] As tDO In Me.GetLNodeType(lnItem.lnType, cid.SCL.DataTypeTemplates).DO
                                                    Dim doType As tDOType = Me.GetDOType(lnItem.lnType, [dO].name, cid.SCL.DataTypeTemplates)

                                                    Dim foundSdo As Boolean = False
                                                    For Each sdo As Object In doType.Items
                                                        If TypeOf sdo Is tSDO Then
                                                            foundSdo = True
                                                            retList.Add(String.Format("{0}.{1}", [dO].name, DirectCast(sdo, tSDO).name))
                                                        End If
                                                    Next

                                                    'in the case where there were no SDOs found for this DO
                                                    'add only the DO name
                                                    If Not foundSdo Then
                                                        retList.Add([dO].name)
                                                    End If
                                                Next

                                                foundLnResult = True
                                                ' Leaves the LN loop; the foundLnResult check below
                                                ' then leaves the LDevice loop.
                                                Exit For
                                            End If

                                        End If
                                    Next

                                End If

                            End If

                            If foundLnResult Then Exit For
                        Next
                    End If

                    If foundLnResult Then Exit For
                Next
            End If

            If foundLnResult Then Exit For
        Next


        ' Empty when no matching device or node is found, or when the node's type has no DOs.
        Return retList

    End Function


    ''' <summary>
    ''' Returns a complete list of DataSets that exist for a specific GSEControls
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="lDeviceInst"></param>
    ''' <param name="gseControlName"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDatasetsForGSEControl(ByVal cidName As String, ByVal scdName As String, ByVal lDeviceInst As String, ByVal gseControlName As String, ByVal type As IEDType) As List(Of String)

        Dim cid As tCID = Me.GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)

        ' At most one name is added: the DataSet named by the matching control's datSet attribute,
        ' if a DataSet of that name exists in the same LN0.
        Dim retList As New List(Of String)

        Dim found As Boolean = False
        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If accessPoint.Items IsNot Nothing Then
                For Each item As Object In accessPoint.Items
                    Dim server As tServer = TryCast(item, tServer)

                    If server IsNot Nothing Then
                        For Each logicalDevice As tLDevice In server.LDevice
                            ' Devices with this inst but no GSE controls are skipped without
                            ' stopping the search, so a later device with the same inst can still
                            ' supply the control.
                            If logicalDevice.inst = lDeviceInst AndAlso logicalDevice.LN0.GSEControl IsNot Nothing Then
                                For Each gseControl As tGSEControl In logicalDevice.LN0.GSEControl
                                    If gseControl.name = gseControlName Then
                                        ' Set on the control name match even when its datSet names
                                        ' no existing DataSet, which ends the search with an empty
                                        ' list.
                                        found = True
                                        If logicalDevice.LN0.DataSet IsNot Nothing Then
                                            For Each dataset As tDataSet In logicalDevice.LN0.DataSet
                                                ' Only exact name equality with datSet counts; other
                                                ' DataSets in LN0 are ignored.
                                                If dataset.name = gseControl.datSet Then
                                                    retList.Add(dataset.name)
                                                End If
                                            Next
                                        End If
                                    End If

                                    ' Leaves the control loop; the checks below carry the exit up
                                    ' through the device, item and access point loops.
                                    If found Then Exit For
                                Next
                            End If

                            If found Then Exit For
                        Next
                    End If

                    If found Then Exit For
                Next
            End If

            If found Then Exit For
        Next

        Return retList

    End Function

    ''' <summary>
    ''' Returns a list of lowest level DA names for the specified DO (dot-delimited if the DA is a struct)
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="lDeviceInst"></param>
    ''' <param name="logicalNode">The logical node where the DO is present</param>
    ''' <param name="doName">The name of the DO in which to retrieve DAs</param>
    ''' <param name="type"></param>
    ''' <param name="onlyReturnBooleanTypes">True means boolean lowest level DA strings should be returned; false means boolean lowest level DA strings should NOT be returned</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLowestLevelDANamesForDO(ByVal cidName As String, ByVal scdName As String, ByVal lDeviceInst As String, ByVal logicalNode As LogicalNodeData,
                                               ByVal doName As String, ByVal type As IEDType, ByVal onlyReturnBooleanTypes As Boolean) As List(Of String)

        Dim cid As tCID = Me.GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)

        Dim retList As New List(Of String)

        ' Set as soon as LN0 or an LN matches the requested node, before the DO type is read, so a
        ' doName with no DAs still ends the search with an empty list.
        Dim foundDoResult As Boolean = False

        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If accessPoint.Items IsNot Nothing Then
                For Each item As Object In accessPoint.Items
                    Dim server As tServer = TryCast(item, tServer)

                    If server IsNot Nothing Then
                        For Each logicalDevice As tLDevice In server.LDevice
                            If logicalDevice.inst = lDeviceInst Then
                                ' A device without LN0 goes straight to the regular LN search
                                ' below.
                                If logicalDevice.LN0 IsNot Nothing Then

                                    ' LN0 is chosen by lnClass alone, as in
                                    ' GetLowestLevelDONamesForLogicalNode, so DO names listed
                                    ' there resolve against the same node here.
                                    If logicalDevice.LN0.lnClass = logicalNode.LogicalNodeClass Then
                                        foundDoResult = True

                                        ' SGCB has no DOType, so its DA names are a fixed list:
                                        ' with onlyReturnBooleanTypes True only CnfEdit is
                                        ' returned, otherwise all five names including CnfEdit.
                                        If doName = "SGCB" Then
                                            If onlyReturnBooleanTypes Then
                                                retList.Add("CnfEdit")
                                            Else
                                                retList.Add("NumOfSG")
                                                retList.Add("ActSG")
                                                retList.Add("EditSG")
                                                retList.Add("CnfEdit")
                                                retList.Add("LActTm")
                                            End If
                                        Else
                                            ' doName is passed to GetDOType exactly as given, so a
                                            ' dotted DO.SDO name from the DO list reaches it
                                            ' unchanged.
                                            Dim doLNode As tDOType = Me.GetDOType(logicalDevice.LN0.lnType, doName, cid.SCL.DataTypeTemplates)

                                            For Each sdo As Object In doLNode.Items
                                                ' Only DA children are listed; SDO children of the
                                                ' DOType are ignored here.
                                                If TypeOf sdo Is tDA Then
                                                    Dim da As tDA = DirectCast(sdo, tDA)

                                                    If da.bType IsNot Nothing Then
                                                        ' bType is lowercased, so "Struct" and "struct" both
                                                        ' take the struct path.
                                                        If da.bType.ToLower = "struct" Then
                                                            ' A struct DA is expanded one level into DA.BDA
                                                            ' names from its DAType; a BDA that is itself a
                                                            ' struct is listed by its own name and not expanded
                                                            ' further.
                                                            Dim daType As tDAType = Me.GetDAType(doLNode, da.name, cid.SCL.DataTypeTemplates, Nothing).daType

                                                            For Each bda As tBDA In daType.BDA
                                                                ' The test reduces to: boolean, or any type when
                                                                ' onlyReturnBooleanTypes is False. Example: with the
                                                                ' flag True, BDAs "a" (BOOLEAN) and "b" (INT32) of
                                                                ' struct "X" give only "X.a"; with it False they
                                                                ' give "X.a" and "X.b".
                                                                If bda.bType.ToLower = "boolean" Or
                                                                    (Not bda.bType.ToLower = "boolean" And Not onlyReturnBooleanTypes) Then

                                                                    retList.Add(String.Format("{0}.{1}", da.name, bda.name))
                                                                End If
                                                            Next
                                                        Else
                                                            If da.bType.ToLower = "boolean" Or
                                                                (Not da.bType.ToLower = "boolean" And Not onlyReturnBooleanTypes) Then

                                                                ' The same filter as for BDAs, applied to a DA of a
                                                                ' basic type, which is listed by its bare name.
                                                                retList.Add(da.name)
                                                            End If
                                                        End If
                                                    Else
                                                        ' A DA with no bType cannot be shown to be boolean,
                                                        ' so it is listed only when all types are requested.
                                                        If Not onlyReturnBooleanTypes Then
                                                            retList.Add(da.name)
                                                        End If
                                                    End If
                                                End If
                                            Next

                                        End If
                                        ' Leaves the LDevice loop directly, which skips the
                                        ' regular LN search for this device; foundDoResult then
                                        ' unwinds the item and access point loops.
                                        Exit For
                                    End If
                                End If

                                ' Reached when LN0 is missing or its class differs; a regular LN
                                ' must match prefix and lnClass here and instance below.
                                For Each lnItem As tLN In logicalDevice.LN
                                    'looks at Prefix/LNClass/Instance to be unique 
                                    If lnItem.prefix = logicalNode.Prefix AndAlso lnItem.lnClass = logicalNode.LogicalNodeClass Then

                                        ' Instance is compared as text through ToString, as in
                                        ' GetLowestLevelDONamesForLogicalNode.
                                        If lnItem.inst.ToString = logicalNode.Instance Then
                                            foundDoResult = True

                                            ' Same DA listing and boolean filter as the LN0
                                            ' branch, but resolved through this LN's lnType; SGCB
                                            ' gets no special handling on this path.
                                            Dim doLNode As tDOType = Me.GetDOType(lnItem.lnType, doName, cid.SCL.DataTypeTemplates)

                                            For Each sdo As Object In doLNode.Items
                                                If TypeOf sdo Is tDA Then
                                                    Dim da As tDA = DirectCast(sdo, tDA)

                                                    If da.bType IsNot Nothing Then
                                                        If da.bType.ToLower = "struct" Then
                                                            Dim daType As tDAType = Me.GetDAType(doLNode, da.name, cid.SCL.DataTypeTemplates, Nothing).daType

                                                            For Each bda As tBDA In daType.BDA
                                                                If bda.bType.ToLower = "boolean" Or
                                                                    (Not bda.bType.ToLower = "boolean" And Not onlyReturnBooleanTypes) Then

                                                                    retList.Add(String.Format("{0}.{1}", da.name, bda.name))
                                                                End If
                                                            Next
                                                        Else
                                                            If da.bType.ToLower = "boolean" Or
                                                                (Not da.bType.ToLower = "boolean" And Not onlyReturnBooleanTypes) Then

                                                                retList.Add(da.name)
                                                            End If
                                                        End If
                                                    Else
                                                        If Not onlyReturnBooleanTypes Then
                                                            retList.Add(da.name)
                                                        End If
                                                    End If
                                                End If
                                            Next

                                            ' Leaves the LN loop; foundDoResult then unwinds the
                                            ' device, item and access point loops.
                                            Exit For
                                        End If

                                    End If
                                Next

                            End If

                            ' Only the first matching node across all access points and servers is
                            ' reported.
                            If foundDoResult Then Exit For
                        Next
                    End If

                    If foundDoResult Then Exit For
                Next
            End If

            If foundDoResult Then Exit For
        Next


        ' Empty when no node matches or when the DO has no DAs that pass the boolean filter.
        Return retList

    End Function

    ''' <summary>
    ''' Returns a list of DataTags for a DataSet
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="lDeviceInst"></param>
    ''' <param name="gseControlName"></param>
    ''' <param name="datasetName"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDataTagsForSubscribedDataset(ByVal cidName As String, ByVal scdName As String, ByVal lDeviceInst As String, ByVal gseControlName As String, ByVal datasetName As String, ByVal type As IEDType) As List(Of DataTags)

        Dim cid As tCID = Me.GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)

        ' Each DataTags entry pairs an LN identity with a DO path and a DA path, and only boolean
        ' leaves, plus the CnfEdit of SGCB, are ever added.
        Dim retList As New List(Of DataTags)

        ' The LDevice must match lDeviceInst, the control must match gseControlName, and the
        ' DataSet must be both the one that control's datSet names and the one datasetName names.
        Dim foundDataSet As Boolean = False

        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            If accessPoint.Items IsNot Nothing Then
                For Each item As Object In accessPoint.Items
                    Dim server As tServer = TryCast(item, tServer)

                    If server IsNot Nothing Then
                        For Each logicalDevice As tLDevice In server.LDevice
                            If logicalDevice.inst = lDeviceInst AndAlso logicalDevice.LN0.GSEControl IsNot Nothing Then
                                For Each gseControl As tGSEControl In logicalDevice.LN0.GSEControl
                                    If gseControl.name = gseControlName AndAlso logicalDevice.LN0.DataSet IsNot Nothing Then
                                        For Each dataset As tDataSet In logicalDevice.LN0.DataSet
                                            ' Example: if the control's datSet is "DS1" but
                                            ' datasetName is "DS2", nothing matches and an empty
                                            ' list is returned.
                                            If dataset.name = gseControl.datSet AndAlso dataset.name = datasetName Then
                                                foundDataSet = True
                                                ' Every tag carries the FCDA's own lnClass, prefix
                                                ' and lnInst with an empty first field, not the
                                                ' identity of the node where the types were
                                                ' resolved.
                                                For Each fcda As tFCDA In dataset.FCDA
                                                    'deal with the fcda here
                                                    If fcda.daName IsNot Nothing AndAlso fcda.daName.Length > 0 Then
                                                        'if doName equals SGCB
                                                        If fcda.doName = "SGCB" Then
                                                            ' For SGCB only CnfEdit becomes a tag, matching the
                                                            ' boolean-only list from GetLowestLevelDANamesForDO;
                                                            ' any other SGCB attribute is dropped.
                                                            If fcda.daName = "CnfEdit" Then
                                                                retList.Add(New DataTags(New LogicalNodeData(String.Empty, _
                                                                                                             fcda.lnClass, _
                                                                                                             fcda.prefix, _
                                                                                                             fcda.lnInst), _
                                                                                         fcda.doName, _
                                                                                         fcda.daName))
                                                            End If

                                                        Else
                                                            'look for the DO in LN0, return a DataTag
                                                            For Each logicalDevice2 As tLDevice In server.LDevice
                                                                ' The referenced LD is looked up by the FCDA's
                                                                ' ldInst in the same server as the publishing
                                                                ' control, not by lDeviceInst.
                                                                If logicalDevice2.inst = fcda.ldInst Then
                                                                    ' LN0 is matched by lnClass alone; the LN loop below
                                                                    ' still runs afterwards, so one FCDA can add a tag
                                                                    ' from LN0 and from each matching LN.
                                                                    If logicalDevice2.LN0.lnClass = fcda.lnClass AndAlso
                                                                        fcda.doName IsNot Nothing AndAlso fcda.doName.Length > 0 Then

                                                                        'the doName is given here and daName MAY be given
                                                                        If Me.GetDAType(Me.GetDOType(logicalDevice2.LN0.lnType,
                                                                                                     fcda.doName,
                                                                                                     cid.SCL.DataTypeTemplates),
                                                                                                     fcda.daName,
                                                                                                     cid.SCL.DataTypeTemplates,
                                                                                                     fcda.fc.ToString()).bType?.ToLower = "boolean" Then

                                                                            ' Added only when the DA type resolved with the
                                                                            ' FCDA's fc has bType boolean; a null bType passes
                                                                            ' through ?. as Nothing, compares unequal and adds
                                                                            ' nothing.
                                                                            retList.Add(New DataTags(New LogicalNodeData(String.Empty,
                                                                                                             fcda.lnClass,
                                                                                                             fcda.prefix,
                                                                                                             fcda.lnInst),
                                                                                                     fcda.doName,
                                                                                                     fcda.daName))
                                                                        End If
                                                                    End If

                                                                    ' Regular LNs need lnClass, prefix and instance to
                                                                    ' match, and this search is not stopped by an LN0
                                                                    ' match or by an earlier LN match.
                                                                    For Each item2 As tLN In logicalDevice2.LN
                                                                        If item2.lnClass = fcda.lnClass AndAlso item2.prefix = fcda.prefix Then
                                                                            If item2.inst.ToString = fcda.lnInst AndAlso
                                                                                fcda.doName IsNot Nothing AndAlso fcda.doName.Length > 0 Then

                                                                                If Me.GetDAType(Me.GetDOType(item2.lnType,
                                                                                                             fcda.doName,
                                                                                                             cid.SCL.DataTypeTemplates),
                                                                                                             fcda.daName,
                                                                                                             cid.SCL.DataTypeTemplates,
                                                                                                             fcda.fc.ToString()).bType?.ToLower = "boolean" Then

                                                                                    ' Same boolean test as the LN0 case, with the DO
                                                                                    ' resolved through this LN's lnType.
                                                                                    retList.Add(New DataTags(New LogicalNodeData(String.Empty,
                                                                                                                    fcda.lnClass,
                                                                                                                    fcda.prefix,
                                                                                                                    fcda.lnInst),
                                                                                                            fcda.doName,
                                                                                                            fcda.daName))
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Next

                                                                End If
                                                            Next
                                                        End If
                                                    Else
                                                        ' Tracks whether any node produced tags for this
                                                        ' FCDA; it ends the LN and LDevice loops for this
                                                        ' FCDA only, and the next FCDA starts with it False
                                                        ' again.
                                                        Dim foundDo As Boolean = False
                                                        'if there is only a DO name and no DA name in the FCDA
                                                        For Each logicalDevice2 As tLDevice In server.LDevice
                                                            If logicalDevice2.inst = fcda.ldInst Then
                                                                ' LN0 is again matched by lnClass alone, ignoring
                                                                ' the FCDA's prefix and lnInst.
                                                                If logicalDevice2.LN0.lnClass = fcda.lnClass Then

                                                                    If fcda.doName IsNot Nothing AndAlso fcda.doName.Length > 0 Then
                                                                        'deal with FCDAs that have a doName in LN00
                                                                        If fcda.doName = "SGCB" Then
                                                                            ' An SGCB DO is reduced to its single CnfEdit tag.
                                                                            foundDo = True
                                                                            retList.Add(New DataTags(New LogicalNodeData(String.Empty,
                                                                                                            fcda.lnClass,
                                                                                                            fcda.prefix,
                                                                                                            fcda.lnInst),
                                                                                                    fcda.doName,
                                                                                                    "CnfEdit"))
                                                                        Else
                                                                            ' A whole DO is expanded to every boolean leaf whose
                                                                            ' DA fc equals the FCDA's fc, following nested SDOs
                                                                            ' and struct DAs.
                                                                            Dim doTypeLN0 As tDOType = Me.GetDOType(logicalDevice2.LN0.lnType, _
                                                                                                                    fcda.doName,
                                                                                                                    cid.SCL.DataTypeTemplates)

                                                                            ' A DO name absent from the LN0 type leaves foundDo
                                                                            ' False, so the regular LN search below still runs
                                                                            ' in full.
                                                                            If doTypeLN0 IsNot Nothing Then
                                                                                foundDo = True
                                                                                PopulateDataTagsForDOType(retList, doTypeLN0, fcda.doName, fcda, logicalDevice2.LN0.lnType, cid.SCL.DataTypeTemplates)
                                                                            End If
                                                                        End If

                                                                    ElseIf fcda.fc = tFCEnum.SP Then
                                                                        'add to SGCB if the DA was a SP (meaning only a LD was given, and we have to assume its SGCB)
                                                                        foundDo = True
                                                                        ' With no DO name, an SP fc on LN0 is taken to mean
                                                                        ' the setting group control and gives a single
                                                                        ' SGCB/CnfEdit tag.
                                                                        retList.Add(New DataTags(New LogicalNodeData(String.Empty,
                                                                                                            fcda.lnClass,
                                                                                                            fcda.prefix,
                                                                                                            fcda.lnInst),
                                                                                                "SGCB",
                                                                                                "CnfEdit"))
                                                                    Else
                                                                        'populate the list of DataTags if no DO/DA was given (LD/LN given only)
                                                                        foundDo = True
                                                                        ' Otherwise only the LD and LN are named, so every
                                                                        ' DO of the LN0 type is expanded, still filtered by
                                                                        ' the FCDA's fc.
                                                                        PopulateDataTagsForLNType(retList,
                                                                                                  logicalDevice2.LN0.lnType,
                                                                                                  fcda, cid.SCL.DataTypeTemplates)
                                                                    End If
                                                                End If

                                                                'look for the DO in LN
                                                                For Each item2 As tLN In logicalDevice2.LN
                                                                    ' Regular LNs need lnClass, prefix and instance to
                                                                    ' match before any tags are produced.
                                                                    If item2.lnClass = fcda.lnClass AndAlso item2.prefix = fcda.prefix Then
                                                                        If item2.inst.ToString = fcda.lnInst Then
                                                                            If fcda.doName IsNot Nothing AndAlso fcda.doName.Length > 0 Then

                                                                                Dim doType As tDOType = _
                                                                                Me.GetDOType(item2.lnType, fcda.doName, cid.SCL.DataTypeTemplates)

                                                                                If doType IsNot Nothing Then
                                                                                    foundDo = True
                                                                                    ' Tags from this LN use the full DO name and the DA
                                                                                    ' paths found below it; the walk stays within DAs of
                                                                                    ' the FCDA's fc.
                                                                                    PopulateDataTagsForDOType(retList, doType, fcda.doName, fcda, item2.lnType, cid.SCL.DataTypeTemplates)
                                                                                End If
                                                                            Else
                                                                                'populate the list of DataTags if no DO/DA was given (LD/LN given only)
                                                                                foundDo = True
                                                                                ' With no DO name the whole LN type is expanded, one
                                                                                ' PopulateDataTagsForDOType pass per DO.
                                                                                PopulateDataTagsForLNType(retList, item2.lnType, fcda, cid.SCL.DataTypeTemplates)
                                                                            End If
                                                                        End If
                                                                    End If

                                                                    ' If LN0 already set foundDo, the loop ends after
                                                                    ' its first LN, and that first LN is still checked
                                                                    ' before the exit.
                                                                    If foundDo Then Exit For
                                                                Next
                                                            End If

                                                            ' Stops the LD search for this FCDA once any node
                                                            ' has produced tags.
                                                            If foundDo Then Exit For
                                                        Next

                                                    End If

                                                Next
                                            End If

                                            ' Stops once the requested DataSet has been processed;
                                            ' the checks below carry the exit up through the
                                            ' control, device, item and access point loops.
                                            If foundDataSet Then Exit For
                                        Next
                                    End If

                                    If foundDataSet Then Exit For
                                Next
                            End If

                            If foundDataSet Then Exit For
                        Next
                    End If

                    If foundDataSet Then Exit For
                Next
            End If

            If foundDataSet Then Exit For
        Next

        ' Empty when the device, control or DataSet is not found, or when no FCDA resolves to a
        ' boolean leaf.
        Return retList

    End Function

    ''' <summary>
    ''' Populates the DataTags list with entries that describe the specified LNType.
    ''' </summary>
    ''' <param name="dataTags"></param>
    ''' <param name="lnType"></param>
    ''' <param name="dataTypeTemplates"></param>
    ''' <remarks></remarks>
    Private Shared Sub PopulateDataTagsForLNType(ByRef dataTags As List(Of DataTags), ByVal lnType As String, ByVal fcda As tFCDA, ByVal dataTypeTemplates As tDataTypeTemplates)

        ' Expands every DO of the LNodeType; PopulateDataTagsForDOType applies the FCDA fc filter,
        ' so an LN referenced with fc ST yields only boolean leaves of DAs marked ST.
        For Each [dO] As tDO In GetLNodeType(lnType, dataTypeTemplates).DO
            ' Each DO's type is resolved by the LN type and the DO name before being walked.
            Dim doType As tDOType = GetDOType(lnType, [dO].name, dataTypeTemplates)

            PopulateDataTagsForDOType(dataTags, doType, [dO].name, fcda, lnType, dataTypeTemplates)
        Next

    End Sub

    ''' <summary>
    ''' Populates the DataTags list with entries that describe the specified DOType.
    ''' </summary>
    ''' <param name="dataTags"></param>
    ''' <param name="doType"></param>
    ''' <param name="dataTypeTemplates"></param>
    ''' <remarks></remarks>
    Private Shared Sub PopulateDataTagsForDOType(ByRef dataTags As List(Of DataTags), ByVal doType As tDOType, ByVal doName As String, ByVal fcda As tFCDA,
                                                 ByVal lnType As String, ByVal dataTypeTemplates As tDataTypeTemplates)

        ' SDOs are followed recursively to any depth. Each SDO name is appended to doName, so tags
        ' from nested SDOs carry the dot-delimited DO/SDO path.
        For Each item As Object In doType.Items
            Dim sdo As tSDO = TryCast(item, tSDO)

            If sdo IsNot Nothing Then
                ' The SDO's type is resolved through the GetDOType overload that takes the parent
                ' DOType, not through lnType.
                Dim sdoType As tDOType = GetDOType(doType, sdo.name, dataTypeTemplates)

                PopulateDataTagsForDOType(dataTags, sdoType, String.Format("{0}.{1}", doName, sdo.name), fcda, lnType, dataTypeTemplates)
            Else
                Dim da As tDA = TryCast(item, tDA)

                ' DAs with a different fc are skipped before their bType is checked, so one FCDA
                ' contributes only leaves of its own functional constraint.
                If da IsNot Nothing AndAlso da.fc = fcda.fc Then
                    ' Example: DO "A" with SDO "s" whose type holds a boolean DA "v" of the FCDA's
                    ' fc gives a tag with DO path "A.s" and DA path "v".
                    PopulateDataTagsForDAName(dataTags, doName, da.bType, da.name, fcda, lnType, dataTypeTemplates)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Populates the DataTags list with entries that describe the specified DAName (and DAType if it is a struct).
    ''' </summary>
    ''' <param name="dataTags">Reference to the List of DataTag's to add to</param>
    ''' <param name="doName">The name of the DO</param>
    ''' <param name="daBType">The BType of the DA</param>
    ''' <param name="daName">The name of the DA</param>
    ''' <param name="fcda"></param>
    ''' <param name="lnType">The lnType from the describes the type of LN the DO is present in</param>
    ''' <param name="dataTypeTemplates"></param>
    ''' <remarks></remarks>
    Private Shared Sub PopulateDataTagsForDAName(ByRef dataTags As List(Of DataTags), ByVal doName As String, ByVal daBType As String, ByVal daName As String,
                                                 ByVal fcda As tFCDA, ByVal lnType As String, ByVal dataTypeTemplates As tDataTypeTemplates)

        ' Only boolean leaves become tags; every other basic type adds nothing.
        If daBType.ToLower = "boolean" Then
            dataTags.Add(New DataTags(New LogicalNodeData(String.Empty,
                                                          fcda.lnClass,
                                                          fcda.prefix,
                                                          fcda.lnInst),
                                        doName,
                                        daName))
        ElseIf daBType.ToLower = "struct" Then
            ' The struct's DAType is looked up from lnType, the possibly dotted doName and the
            ' possibly dotted daName.
            Dim daType As tDAType = GetDAType(lnType, doName, daName, dataTypeTemplates, Nothing).daType

            ' A DAType that cannot be resolved ends this branch without adding anything.
            If daType IsNot Nothing Then
                For Each bda As tBDA In daType.BDA
                    ' Each BDA goes back through this method with its name appended, so nested
                    ' structs expand to any depth. Example: struct DA "a" whose BDA "b" is a
                    ' struct holding boolean "c" yields DA path "a.b.c".
                    PopulateDataTagsForDAName(dataTags, doName, bda.bType, String.Format("{0}.{1}", daName, bda.name), fcda, lnType, dataTypeTemplates)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the functional constraint of the specified DA.
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="logicalNode"></param>
    ''' <param name="doName"></param>
    ''' <param name="daName"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFCForDA(ByVal cidName As String, ByVal scdName As String, ByVal logicalNode As LogicalNodeData, ByVal doName As String, ByVal daName As String, ByVal type As IEDType) As tFCEnum

        ' The configuration is used only for its DataTypeTemplates; the DO type is resolved from
        ' logicalNode.LogicalNodeType, so the caller must fill that field.
        Dim cid As tCID = Me.GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)

        ' Checked before any type lookup, since SGCB has no DOType in the templates.
        If doName = "SGCB" Then
            'This isn't a normal return value, but is one of the settings control fc values
            Return tFCEnum.SP
        End If

        ' Only DA children of the DOType are examined; a dotted DO.SDO name is passed through to
        ' GetDOType unchanged.
        Dim doType As tDOType = Me.GetDOType(logicalNode.LogicalNodeType, doName, cid.SCL.DataTypeTemplates)

        For Each item As Object In doType.Items
            Dim da As tDA = TryCast(item, tDA)

            If da IsNot Nothing Then
                'look to see if daName is found as part of a struct 
                If daName.Contains(".") Then
                    If da.name = daName.Split("."c)(0) Then
                        Return da.fc
                    End If
                Else
                    If da.name = daName Then
                        Return da.fc
                    End If
                End If

            End If
        Next

        ' ST is returned when no DA matches, so an unknown name gives the same result as a genuine
        ' ST attribute.
        Return tFCEnum.ST

    End Function

    ''' <summary>
    ''' Returns true if the GOOSE was found; false if not
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="goosePublishName"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemovePublishedGoose(ByVal cidName As String, ByVal scdName As String, ByVal goosePublishName As String, ByVal type As IEDType) As Boolean

        ' Changes are made on the objects reached through GetCID; nothing in this method writes
        ' them out.
        Dim cid As tCID = Me.GetCID(cidName, scdName, type, SCLManager.TemplateType.User, True)
        ' Ends True only when the control block is removed from both the communication section and
        ' the target device's LN0.
        Dim removeStatus As Boolean = False

        'remove the previously published goose in the Connected Access Point
        For Each sn As tSubNetwork In cid.SCL.Communication.SubNetwork
            ' Subnetworks with no connected access points are skipped.
            If sn.ConnectedAP Is Nothing Then Continue For
            For Each connectedAp As tConnectedAP In sn.ConnectedAP
                ' Matching entries are dropped by rebuilding the array from the entries kept here.
                Dim gseList As New List(Of tGSE)
                ' A null GSE array is walked as an empty one.
                For Each gse As tGSE In If(connectedAp.GSE, New tGSE() {})
                    'make sure gse exists exists, otherwise there's no need to check for other elements
                    If gse.cbName = goosePublishName Then
                        removeStatus = True
                    Else
                        gseList.Add(gse)
                    End If
                Next

                'if the tGSE was found for the objects, make sure update the cid object by changing the array values
                If removeStatus Then
                    ' An emptied list sets GSE to Nothing rather than to a zero-length array.
                    ' Because removeStatus is not reset per access point, later access points also
                    ' have their array rebuilt after a match, with the same entries.
                    If gseList.Count = 0 Then
                        connectedAp.GSE = Nothing
                    Else
                        connectedAp.GSE = gseList.ToArray()
                    End If
                End If
            Next
        Next

        'remove the previously published goose in the logical device of the relay
        If removeStatus Then
            ' The second pass runs only after a GSE entry was found, and the flag is reset so the
            ' result reports the GSEControl removal.
            removeStatus = False 'reset for the next check

            For Each ap As tAccessPoint In cid.SCL.IED(0).AccessPoint
                If ap.Items IsNot Nothing Then
                    ' Only the access point and logical device named by the class constants are
                    ' searched, both compared case-insensitively.
                    If ap.name.ToLower = SCLManager.BASLER_ACCESS_POINT_NAME.ToLower Then

                        For Each item As Object In ap.Items
                            Dim server As tServer = TryCast(item, tServer)

                            If server IsNot Nothing Then
                                For Each ld As tLDevice In server.LDevice
                                    If ld.inst.ToLower = SCLManager.BASLER_LDEVICE_INST.ToLower Then
                                        'grab the goose for the ld
                                        Dim gseControlList As New List(Of tGSEControl)
                                        If ld.LN0.GSEControl IsNot Nothing Then
                                            For Each goose As tGSEControl In ld.LN0.GSEControl
                                                ' The control is matched by name against the same
                                                ' string used for cbName above.
                                                If goose.name = goosePublishName Then
                                                    removeStatus = True
                                                Else
                                                    gseControlList.Add(goose)
                                                End If
                                            Next
                                        End If

                                        ' As in the first pass, an emptied list becomes Nothing
                                        ' and any other result becomes a new array.
                                        If removeStatus Then
                                            If gseControlList.Count = 0 Then
                                                ld.LN0.GSEControl = Nothing
                                            Else
                                                ld.LN0.GSEControl = gseControlList.ToArray()
                                            End If
                                        End If

                                    End If

                                    ' Stops after the device that held the control; the checks
                                    ' below carry the exit up through the item and access point
                                    ' loops.
                                    If removeStatus Then
                                        Exit For
                                    End If
                                Next
                            End If

                            If removeStatus Then
                                Exit For
                            End If
                        Next
                    End If
                End If

                If removeStatus Then
                    Exit For
                End If
            Next
        End If

        ' False when no GSE entry matched, or when one matched but no GSEControl of that name
        ' exists in the target device.
        Return removeStatus

    End Function
#End Region

End Class
