' Adds datasets, GOOSE publish control blocks and report control blocks to the SCL model returned
' by GetCID, and looks up names already in use. Each method loads the CID with TemplateType.User
' and then uses only the first IED. It walks the access points whose name matches
' BASLER_ACCESS_POINT_NAME, ignoring case, then the tServer items of those access points, then the
' logical device whose inst matches BASLER_LDEVICE_INST, and works on that device's LN0. New
' entries are appended by growing the target array one slot with ReDim Preserve and filling the
' last index. AddGoosePublish also writes a GSE entry under the matching Communication
' ConnectedAP, and puts that array back if the second half finds a duplicate. Failures and
' successes are reported through the SCLError and AddMessageToLog events, with a Boolean result.
Imports Basler.BEST61850.Logic.SCLManager.IEDType

''' <summary>
''' The SCLManager class enables 61850 functionality in BESTCOMS
''' </summary>
''' <remarks>
''' Every BESTCOMS file has an embedded SCL file (61850-specific XML), and this SCL file is handled
''' via the SCLManager class. This class also maintains XML files with default IED (Basler relay) configuration,
''' a set of XML files which are used as templates for 61850 Goose subscribes/publishes, pre-programmed logic
''' schemes, and other features.
''' </remarks>    
Partial Public Class SCLManager

#Region "Property Declarations "
#End Region

#Region "Public Methods"

    'Function to add dataset
    Public Function AddDataSetToCID(ByVal dataSetData As DatasetData, ByVal cidName As String, ByVal scdName As String, ByVal iedType As IEDType) As Boolean
        ' The dataset is written into the model object that GetCID returns. Only IED(0) is
        ' searched, so any further IED elements in the SCL are never touched.
        Dim cid As tCID = GetCID(cidName, scdName, iedType, TemplateType.User, True)
        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            'access point name is always S1 for Basler relays
            If Not accessPoint.Items Is Nothing AndAlso accessPoint.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each unNaming As tUnNaming In accessPoint.Items
                    Dim tServer As tServer = TryCast(unNaming, tServer)
                    If Not tServer Is Nothing Then
                        For Each ldevice As tLDevice In tServer.LDevice
                            'ldevice inst is always PRO for Basler relays
                            If ldevice.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then
                                'get number of datasets
                                Dim numberOfDatesets As Integer = 0
                                ' When LN0 has no DataSet array, the count stays 0. ReDim Preserve
                                ' of a Nothing array with upper bound 0 then creates a one-element
                                ' array. With 3 existing datasets, the upper bound becomes 3,
                                ' giving 4 slots, and the new entry goes at index 3.
                                If (Not ldevice.LN0.DataSet Is Nothing) Then
                                    numberOfDatesets = ldevice.LN0.DataSet.Count
                                End If
                                ReDim Preserve ldevice.LN0.DataSet(numberOfDatesets)
                                ldevice.LN0.DataSet(numberOfDatesets) = New tDataSet
                                With ldevice.LN0.DataSet(numberOfDatesets)
                                    ' The name is appended as given, with no lookup of existing
                                    ' names here. CheckIfDataSetExistsInCID performs that lookup
                                    ' separately.
                                    .name = dataSetData.Name
                                    .desc = dataSetData.Description
                                    ' The FCDA array is sized to the number of detail entries.
                                    ' With 5 details the upper bound is 4. With none, the upper
                                    ' bound of -1 gives a zero-length array.
                                    ReDim .FCDA(dataSetData.DatasetDataDetails.Count - 1)
                                    Dim n As Integer = 0
                                    For Each FCDA As DatasetDataDetails In dataSetData.DatasetDataDetails
                                        .FCDA(n) = New tFCDA
                                        .FCDA(n).ldInst = FCDA.LDInst
                                        .FCDA(n).prefix = FCDA.LogicalNode.Prefix
                                        .FCDA(n).lnClass = FCDA.LogicalNode.LogicalNodeClass
                                        ' An empty or missing instance is stored as Nothing, so
                                        ' lnInst is left unset instead of holding a blank value.
                                        .FCDA(n).lnInst = If(String.IsNullOrEmpty(FCDA.LogicalNode.Instance), Nothing, FCDA.LogicalNode.Instance)
                                        ' doName and daName are assigned only for non-empty input.
                                        ' Otherwise they keep whatever a new tFCDA holds.
                                        If Not FCDA.DOName Is Nothing AndAlso FCDA.DOName.Length > 0 Then .FCDA(n).doName = FCDA.DOName
                                        If Not FCDA.DAName Is Nothing AndAlso FCDA.DAName.Length > 0 Then .FCDA(n).daName = FCDA.DAName
                                        'fc
                                        For Each enumValue As Logic.tFCEnum In [Enum].GetValues(GetType(Logic.tFCEnum))
                                            If enumValue.ToString = FCDA.FC Then
                                                .FCDA(n).fc = enumValue
                                                Exit For
                                            End If
                                        Next
                                        ' n runs in step with the For Each, so FCDA order follows
                                        ' the order of DatasetDataDetails.
                                        n += 1
                                    Next
                                End With
                                ' Returns after the first matching logical device, so at most one
                                ' dataset is added per call.
                                Return True
                            End If
                        Next
                    End If
                Next
            End If
        Next
        ' Reached when no access point, server or logical device matched. Unlike the other add
        ' methods, no SCLError event is raised here.
        Return False
    End Function

    'Function to check whether dataset with the same name is already present
    Public Function CheckIfDataSetExistsInCID(ByVal cidName As String, ByVal scdName As String, ByVal datasetName As String) As Boolean
        ' The IED type comes from the Workspace member, not from a parameter as it does in
        ' AddDataSetToCID.
        Dim cid As tCID = GetCID(cidName, scdName, Workspace, TemplateType.User, True)
        Dim pass As Boolean = False
        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            'access point name is always S1 for Basler relays
            If Not accessPoint.Items Is Nothing AndAlso accessPoint.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each unNaming As tUnNaming In accessPoint.Items
                    Dim tServer As tServer = TryCast(unNaming, tServer)
                    If Not tServer Is Nothing Then
                        For Each ldevice As tLDevice In tServer.LDevice
                            'ldevice inst is always PRO for Basler relays
                            If ldevice.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then
                                If (Not ldevice.LN0.DataSet Is Nothing) Then
                                    'Loop through the datasets defined in LDevice and check whether an dataset with same name already exists
                                    For Each dataset As tDataSet In ldevice.LN0.DataSet
                                        ' Dataset names are compared with plain = rather than the
                                        ' ToLower form used for the access point and inst checks.
                                        If (dataset.name = datasetName) Then
                                            pass = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            ' Exit For only leaves the innermost loop, so the pass flag is tested
                            ' at each level to stop the enclosing loops once a match is found.
                            If pass Then Exit For
                        Next
                    End If
                    If pass Then Exit For
                Next
            End If
        Next

        ' Returns True when any dataset in the matching logical device has the requested name, and
        ' False when none does or no device matched.
        Return pass
    End Function

    'Function to get all the dataset names present in LDevice
    Public Function GetAllDataSetNamesForCurrentCID(ByVal cidName As String, ByVal scdName As String, ByVal type As IEDType) As List(Of String)
        Dim cid As tCID = GetCID(cidName, scdName, type, TemplateType.User, True)
        ' Names are collected in array order and duplicates are kept. The list is empty when
        ' nothing matched or LN0 has no datasets.
        Dim datasetNames As New List(Of String)

        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            'access point name is always S1 for Basler relays
            If Not accessPoint.Items Is Nothing AndAlso accessPoint.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each unNaming As tUnNaming In accessPoint.Items
                    Dim tServer As tServer = TryCast(unNaming, tServer)
                    If Not tServer Is Nothing Then
                        For Each ldevice As tLDevice In tServer.LDevice
                            'ldevice inst is always PRO for Basler relays
                            If ldevice.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then
                                If (Not ldevice.LN0.DataSet Is Nothing) Then
                                    'Loop through the datasets defined in LDevice
                                    For Each td As tDataSet In ldevice.LN0.DataSet
                                        datasetNames.Add(td.name)
                                    Next
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next

        Return datasetNames
    End Function

    ''' <summary>
    ''' Works in two phases. The first adds a GSE entry, with addresses and MaxTime, under the
    ''' ConnectedAP for IED(0) in the subnetwork of type BASLER_SUBNETWORK_TYPE. The second adds a
    ''' GSEControl with the same name to LN0 of the logical device.
    ''' </summary>
    Public Function AddGoosePublish(ByVal cidName As String, ByVal scdName As String, ByVal goosePublishData As GoosePublishData) As Boolean

        Dim cid As tCID = GetCID(cidName, scdName, Workspace, TemplateType.User, True)

        Dim pass As Boolean = False
        Dim ldInst As String = BASLER_LDEVICE_INST
        ' gseOwner and gseBefore record the ConnectedAP and its original GSE array, so phase two
        ' can undo phase one when it finds a duplicate control block name.
        Dim gseOwner As tConnectedAP = Nothing
        Dim gseBefore As tGSE() = Nothing
        For Each subNetwork As tSubNetwork In cid.SCL.Communication.SubNetwork
            If subNetwork.type.ToLower = BASLER_SUBNETWORK_TYPE.ToLower Then
                ' A subnetwork without ConnectedAP entries is skipped instead of failing on the
                ' For Each.
                If subNetwork.ConnectedAP Is Nothing Then Continue For
                For Each connectedAP As tConnectedAP In subNetwork.ConnectedAP
                    ' The ConnectedAP is tied to the IED by matching iedName against the name of
                    ' IED(0).
                    If connectedAP.iedName = cid.SCL.IED(0).name Then

                        'Loop through the GSE sections and check whether an goose control block with same name exists
                        Dim numGse As Integer = 0
                        If (Not connectedAP.GSE Is Nothing) Then
                            For Each goose As tGSE In connectedAP.GSE
                                ' A GSE with the same cbName rejects the request before anything
                                ' is changed.
                                If (goose.cbName = goosePublishData.CBName) Then
                                    RaiseEvent SCLError(String.Format("Control Block name {0} is already in use.", goosePublishData.CBName))
                                    Return False
                                End If
                            Next
                            numGse = connectedAP.GSE.Count
                        End If

                        ' numGse is the existing count, so the request is refused once the count
                        ' has already reached the limit. If the limit is N and N entries exist,
                        ' the message reports N+1, the count the addition would produce.
                        If numGse >= CIDValidation.MAX_GSECONTROL_ALLOWED Then
                            RaiseEvent SCLError($"{NameOf(LN0.GSEControl)} count ({numGse + 1}) for IED {cidName} is over the maximum allowed ({CIDValidation.MAX_GSECONTROL_ALLOWED}).")
                            Return False
                        End If

                        gseOwner = connectedAP
                        ' ReDim Preserve allocates a new array and assigns it to connectedAP.GSE,
                        ' so gseBefore still refers to the old array. Assigning it back restores
                        ' the previous contents, or Nothing when there were none.
                        gseBefore = connectedAP.GSE
                        ReDim Preserve connectedAP.GSE(numGse)
                        connectedAP.GSE(numGse) = New tGSE
                        With connectedAP.GSE(numGse)

                            ' ldInst is the same value phase two uses to pick the logical device,
                            ' so the GSE entry and the GSEControl refer to the same device.
                            .ldInst = ldInst
                            .cbName = goosePublishData.CBName

                            'Address
                            Dim numOfAddresses As Integer = 0

                            If (goosePublishData.MacAddress IsNot Nothing AndAlso goosePublishData.MacAddress.Length > 0) Then
                                ReDim Preserve .Address(numOfAddresses)
                                .Address(numOfAddresses) = New tP
                                .Address(numOfAddresses).type = "MAC-Address"
                                .Address(numOfAddresses).Value = goosePublishData.MacAddress
                                numOfAddresses += 1
                            End If

                            If (goosePublishData.AppID IsNot Nothing AndAlso goosePublishData.AppID.Length > 0) Then
                                ReDim Preserve .Address(numOfAddresses)
                                .Address(numOfAddresses) = New tP
                                .Address(numOfAddresses).type = "APPID"
                                .Address(numOfAddresses).Value = goosePublishData.AppID
                                numOfAddresses += 1
                            End If

                            If (goosePublishData.VLanID IsNot Nothing AndAlso goosePublishData.VLanID.Length > 0) Then
                                ReDim Preserve .Address(numOfAddresses)
                                .Address(numOfAddresses) = New tP
                                .Address(numOfAddresses).type = "VLAN-ID"
                                .Address(numOfAddresses).Value = goosePublishData.VLanID
                                numOfAddresses += 1
                            End If

                            If (goosePublishData.VLanPriority IsNot Nothing AndAlso goosePublishData.VLanPriority.Length > 0) Then
                                ReDim Preserve .Address(numOfAddresses)
                                .Address(numOfAddresses) = New tP
                                .Address(numOfAddresses).type = "VLAN-PRIORITY"
                                .Address(numOfAddresses).Value = goosePublishData.VLanPriority
                                numOfAddresses += 1
                            End If

                            ' Unit s with multiplier m makes MaxTime a value in milliseconds.
                            ' goosePublishData.MaxTime is stored as given, without conversion.
                            .MaxTime = New tDurationInMilliSec
                            .MaxTime.unit = tSIUnitEnum.s_LowerCase
                            .MaxTime.multiplier = tUnitMultiplierEnum.m_LowerCase
                            .MaxTime.Value = goosePublishData.MaxTime

                        End With

                        pass = True
                        ' Only the first ConnectedAP for the IED receives a GSE entry. The pass
                        ' flag then stops the outer subnetwork loop as well.
                        Exit For
                    End If
                Next
            End If
            If pass Then Exit For
        Next


        ' Phase two runs only when phase one appended a GSE entry. Otherwise control falls through
        ' to the error at the end.
        If pass Then

            'Access Point part
            For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
                'access point name is always S1 for Basler relays
                If Not accessPoint.Items Is Nothing AndAlso accessPoint.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                    For Each unNaming As tUnNaming In accessPoint.Items
                        Dim tServer As tServer = TryCast(unNaming, tServer)
                        If Not tServer Is Nothing Then
                            For Each ldevice As tLDevice In tServer.LDevice
                                'ldevice inst is always PRO for Basler relays
                                If ldevice.inst.ToLower = ldInst.ToLower Then
                                    'get number of GSE control blocks
                                    Dim numGSEControl As Integer = 0
                                    If (Not ldevice.LN0.GSEControl Is Nothing) Then
                                        'Loop through the GSEs defined in LDevice and check whether an goose control block with same name already exists
                                        For Each goose As tGSEControl In ldevice.LN0.GSEControl
                                            If (goose.name = goosePublishData.CBName) Then
                                                ' The duplicate was found in GSEControl after phase
                                                ' one had already grown the GSE array, so the
                                                ' original array is put back before the error is
                                                ' reported.
                                                gseOwner.GSE = gseBefore
                                                RaiseEvent SCLError($"Control Block name {goosePublishData.CBName} is already in use.")
                                                Return False
                                            End If
                                        Next
                                        numGSEControl = ldevice.LN0.GSEControl.Count
                                    End If

                                    ' The new GSEControl is appended at index numGSEControl, which
                                    ' is 0 when LN0 had none.
                                    ReDim Preserve ldevice.LN0.GSEControl(numGSEControl)
                                    ldevice.LN0.GSEControl(numGSEControl) = New tGSEControl
                                    With ldevice.LN0.GSEControl(numGSEControl)
                                        .name = goosePublishData.CBName
                                        .datSet = goosePublishData.DataSetName
                                        If goosePublishData.ConfRev IsNot Nothing AndAlso goosePublishData.ConfRev.Length > 0 Then
                                            ' Convert.ToUInt32 throws for text that is not an
                                            ' unsigned 32-bit number; for example, "12" gives 12.
                                            ' confRevSpecified marks the optional confRev as
                                            ' present. When ConfRev is empty, both fields keep
                                            ' their defaults.
                                            .confRev = Convert.ToUInt32(goosePublishData.ConfRev)
                                            .confRevSpecified = True
                                        End If
                                        ' appID takes GooseID, while AppID was stored earlier as
                                        ' the APPID address of the GSE entry.
                                        .appID = goosePublishData.GooseID
                                    End With

                                    RaiseEvent AddMessageToLog($"Goose publish {goosePublishData.CBName} added for IED {cid.SCL.IED(0).name}.")

                                    Return True
                                End If
                            Next
                        End If
                    Next
                End If
            Next

        End If

        ' Reached when phase one found no ConnectedAP for the IED, or when phase two found no
        ' matching logical device.
        RaiseEvent SCLError($"Error Adding Goose Publish {goosePublishData.CBName}: Could not find GSEControl section for IED {cid.SCL.IED(0).name}.")
        Return False


    End Function

    ''' <summary>
    ''' Looks only in the GSE entries of the ConnectedAP for IED(0). GSEControl names in LN0 are not
    ''' examined here.
    ''' </summary>
    Public Function CheckIfGoosePublishNameExists(ByVal cidName As String, ByVal scdName As String, ByVal goosePublishcbName As String) As Boolean

        Dim cid As tCID = GetCID(cidName, scdName, Workspace, TemplateType.User, True)

        Dim pass As Boolean = False
        For Each subNetwork As tSubNetwork In cid.SCL.Communication.SubNetwork
            If subNetwork.type.ToLower = BASLER_SUBNETWORK_TYPE.ToLower Then
                If subNetwork.ConnectedAP Is Nothing Then Continue For
                For Each connectedAP As tConnectedAP In subNetwork.ConnectedAP
                    If connectedAP.iedName = cid.SCL.IED(0).name Then

                        'Loop through the GSE sections and check whether an goose control block with same name exists
                        If (Not connectedAP.GSE Is Nothing) Then
                            For Each goose As tGSE In connectedAP.GSE
                                If (goose.cbName = goosePublishcbName) Then
                                    pass = True
                                    Exit For
                                End If
                            Next
                        End If

                    End If
                    ' The flag carries the match out of the ConnectedAP and subnetwork loops,
                    ' because Exit For leaves only the innermost loop.
                    If pass Then Exit For
                Next
            End If
            If pass Then Exit For
        Next

        Return pass
    End Function

    ''' <summary>
    ''' Rejects a report control whose name already exists in LN0. Otherwise it appends one entry,
    ''' copying the request's values as given, with no range checks.
    ''' </summary>
    Public Function AddReportControl(ByVal cidName As String, ByVal scdName As String, ByVal reportControlData As ReportControlData) As Boolean

        Dim cid As tCID = GetCID(cidName, scdName, Workspace, TemplateType.User, True)

        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            'access point name is always S1 for Basler relays
            If Not accessPoint.Items Is Nothing AndAlso accessPoint.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each unNaming As tUnNaming In accessPoint.Items
                    Dim tServer As tServer = TryCast(unNaming, tServer)
                    If Not tServer Is Nothing Then
                        For Each ldevice As tLDevice In tServer.LDevice
                            'ldevice inst is always PRO for Basler relays
                            If ldevice.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then
                                'get number of report control sections
                                Dim numCBs As Integer = 0
                                ' numCBs stays 0 when LN0 has no ReportControl array, so the new
                                ' block goes at index 0 of a one-element array.
                                If (Not ldevice.LN0.ReportControl Is Nothing) Then

                                    'loop through the report control section and check whether an report control block with same name is already present
                                    For Each report As tReportControl In ldevice.LN0.ReportControl
                                        If (report.name = reportControlData.Name) Then
                                            RaiseEvent SCLError($"Report Control name {reportControlData.Name} is already in use.")
                                            Return False
                                        End If
                                    Next
                                    numCBs = ldevice.LN0.ReportControl.Count
                                End If

                                ReDim Preserve ldevice.LN0.ReportControl(numCBs)
                                ldevice.LN0.ReportControl(numCBs) = New tReportControl
                                With ldevice.LN0.ReportControl(numCBs)
                                    .name = reportControlData.Name
                                    ' confRev, intgPd, buffered and bufTime are copied directly
                                    ' from the request, with no conversion of the kind
                                    ' AddGoosePublish applies to ConfRev.
                                    .confRev = reportControlData.ConfRev
                                    .datSet = reportControlData.DatasetName
                                    .intgPd = reportControlData.IntegretyPeriod
                                    .rptID = reportControlData.ReportID
                                    .buffered = reportControlData.Buffered
                                    .bufTime = reportControlData.BufferTime

                                    ' TrgOps, OptFields and RptEnabled are created new for each
                                    ' block, so every trigger and optional-field flag reflects the
                                    ' request alone.
                                    .TrgOps = New Logic.tTrgOps
                                    .TrgOps.dchg = reportControlData.DataChange
                                    .TrgOps.qchg = reportControlData.QualityChange
                                    .TrgOps.dupd = reportControlData.DataUpdate
                                    .TrgOps.period = reportControlData.Period

                                    .OptFields = New Logic.tReportControlOptFields
                                    .OptFields.seqNum = reportControlData.SequenceNumber
                                    .OptFields.timeStamp = reportControlData.TimeStamp
                                    .OptFields.dataSet = reportControlData.DataSet
                                    .OptFields.reasonCode = reportControlData.ReasonCode
                                    .OptFields.entryID = reportControlData.EntryID
                                    .OptFields.configRef = reportControlData.ConfigurationReference
                                    .OptFields.dataRef = reportControlData.DataReference

                                    .RptEnabled = New Logic.tRptEnabled
                                    .RptEnabled.max = reportControlData.MaxEnabledReport

                                End With

                                RaiseEvent AddMessageToLog($"Report Control {reportControlData.Name} added for IED {cid.SCL.IED(0).name}.")
                                ' Returns after the first matching logical device, so at most one
                                ' report control is added per call.
                                Return True
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Reached only when no access point, server or logical device matched, because a duplicate
        ' name returns earlier.
        RaiseEvent SCLError($"Error Adding Report Control {reportControlData.Name}: Could not find ReportControl section for IED {cid.SCL.IED(0).name}.")
        Return False


    End Function


    ''' <summary>
    ''' Returns True when a report control with this name exists in LN0 of the matching logical
    ''' device. Otherwise it returns False.
    ''' </summary>
    Public Function CheckIfReportControlNameExists(ByVal cidName As String, ByVal scdName As String, ByVal reportControlName As String) As Boolean

        Dim cid As tCID = GetCID(cidName, scdName, Workspace, TemplateType.User, True)

        Dim pass As Boolean = False
        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            'access point name is always S1 for Basler relays
            If Not accessPoint.Items Is Nothing AndAlso accessPoint.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each unNaming As tUnNaming In accessPoint.Items
                    Dim tServer As tServer = TryCast(unNaming, tServer)
                    If Not tServer Is Nothing Then
                        For Each ldevice As tLDevice In tServer.LDevice
                            'ldevice inst is always PRO for Basler relays
                            If ldevice.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then

                                If (Not ldevice.LN0.ReportControl Is Nothing) Then
                                    For Each report As tReportControl In ldevice.LN0.ReportControl
                                        If (report.name = reportControlName) Then
                                            pass = True
                                            Exit For
                                        End If
                                    Next
                                End If

                            End If
                            If pass Then Exit For
                        Next
                    End If
                    If pass Then Exit For
                Next
            End If
            If pass Then Exit For
        Next

        Return pass
    End Function

    ''' <summary>
    ''' Adds nothing. It returns True when the logical node named by the part of internalAddress
    ''' before the first $ exists and no ExtRef in that node already uses the full address.
    ''' </summary>
    Public Function AddGooseSubscribeTest(ByVal cidName As String, ByVal scdName As String, ByVal internalAddress As String, Optional showErrorMessage As Boolean = True) As Boolean

        Dim cid As tCID = GetCID(cidName, scdName, Workspace, TemplateType.User, True)

        For Each accessPoint As tAccessPoint In cid.SCL.IED(0).AccessPoint
            'access point name is always S1 for Basler relays
            If Not accessPoint.Items Is Nothing AndAlso accessPoint.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each unNaming As tUnNaming In accessPoint.Items
                    Dim tServer As tServer = TryCast(unNaming, tServer)
                    If Not tServer Is Nothing Then
                        For Each ldevice As tLDevice In tServer.LDevice
                            'ldevice inst is always PRO for Basler relays
                            If ldevice.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then
                                For Each ln As tLN In ldevice.LN
                                    ' The logical node's identity text is built through
                                    ' LogicalNodeData from the node's class, prefix and instance,
                                    ' so the comparison depends on that class's ToString format.
                                    Dim ld As New LogicalNodeData(Nothing, ln.lnClass, ln.prefix, ln.inst.ToString())
                                    ' Split("$"c)(0) keeps the text before the first $. For an
                                    ' address with no $, it is the whole address.
                                    If (ld.ToString() = internalAddress.Split("$"c)(0)) Then
                                        If (ln.Inputs IsNot Nothing AndAlso ln.Inputs.ExtRef IsNot Nothing) Then
                                            For Each extRef As tExtRef In ln.Inputs.ExtRef
                                                ' The complete internal address, not just the node
                                                ' part, must match an existing intAddr to count as
                                                ' already in use.
                                                If (extRef.intAddr = internalAddress) Then
                                                    If (showErrorMessage) Then RaiseEvent SCLError($"External Reference {internalAddress} is already in use.")
                                                    Return False
                                                End If
                                            Next
                                        End If
                                        ' Only the first node whose identity matches is checked. A
                                        ' node without Inputs or ExtRef entries counts as free and
                                        ' returns True.
                                        Return True
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' With showErrorMessage False, both error events are suppressed, but the return values
        ' stay the same.
        If (showErrorMessage) Then RaiseEvent SCLError($"Error Testing Add Goose Subscribe {internalAddress}: Could not find Logical Node {internalAddress.Split("$"c)(0)}.")
        Return False


    End Function

#End Region

End Class
