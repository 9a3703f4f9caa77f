' Manages the workspace's SCD and CID configurations: it adds GOOSE subscriptions as external
' references, imports SCD files, opens and saves workspace database files, stores templates in the
' template database and validates CIDs. Most methods look up a CID through GetCID and work on the
' first IED of its SCL. The shared state is _cidList (standalone CIDs), _scdList (SCDs with their
' CIDs) and the template database _db; OpenWorkspace replaces both lists and SaveWorkspace writes
' them out. Validation checks each CID against the other CIDs of its group, meaning all standalone
' CIDs or the CIDs of one SCD. Failures are reported through the SCLError and
' SCLErrorWithException events and returned as False or Nothing rather than thrown.
Imports System
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Linq
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Security.Cryptography
Imports Basler.BEST61850.File
Imports Basler.Utilities

Partial Public Class SCLManager

    ''' <summary>
    ''' Adds the Goose Subscription to the specified cid.
    ''' </summary>
    ''' <param name="cidName"></param>
    ''' <param name="scdName"></param>
    ''' <param name="gooseSubscribeData"></param>
    ''' <returns></returns>
    Public Function AddGooseSubscribe(ByVal cidName As String, ByVal scdName As String, ByVal gooseSubscribeData As GooseSubscribeData) As Boolean
        ' Only the first IED of the CID is searched, down the path of access point, server,
        ' logical device and logical node that the name constants fix.
        Dim cid As tCID = GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, True)

        For Each ap As tAccessPoint In cid.SCL.IED(0).AccessPoint
            ' Names are compared case-insensitively through ToLower, and access points without
            ' Items are skipped.
            If ap.Items IsNot Nothing AndAlso ap.name.ToLower = BASLER_ACCESS_POINT_NAME.ToLower Then
                For Each item As tUnNaming In ap.Items
                    ' Items can hold other tUnNaming kinds, and only tServer entries carry logical
                    ' devices, so the other entries are passed over.
                    Dim srv As tServer = TryCast(item, tServer)
                    If srv Is Nothing = False Then

                        For Each ld As tLDevice In srv.LDevice
                            If ld.inst.ToLower = BASLER_LDEVICE_INST.ToLower Then

                                For Each ln As tLN In ld.LN
                                    ' The destination internal address is cut at its first '$',
                                    ' and the part before it must equal the string that
                                    ' LogicalNodeData builds for this node; for an address "A$B$C"
                                    ' the node must render as "A".
                                    If (New LogicalNodeData(Nothing, ln.lnClass, ln.prefix, ln.inst.ToString)).ToString = gooseSubscribeData.Destination.InternalAddress.Split("$"c)(0) Then

                                        ' A duplicate intAddr rejects the subscription before
                                        ' anything is changed, so the node stays as it was.
                                        If ln.Inputs IsNot Nothing AndAlso ln.Inputs.ExtRef IsNot Nothing Then
                                            For i As Integer = 0 To ln.Inputs.ExtRef.Length - 1
                                                If ln.Inputs.ExtRef(i).intAddr = gooseSubscribeData.Destination.InternalAddress Then
                                                    RaiseEvent SCLError(String.Format("External Reference {0} is already in use.", gooseSubscribeData.Destination.InternalAddress))
                                                    Return False
                                                End If
                                            Next
                                        End If
                                        ' Each branch leaves the array one element longer. ReDim
                                        ' x(0) gives one element and ReDim Preserve x(Count) gives
                                        ' Count+1, so the new slot is always at Count-1; with 2
                                        ' existing refs the array grows to 3 and the new entry
                                        ' goes to index 2.
                                        If ln.Inputs Is Nothing Then
                                            ln.Inputs = New tInputs
                                            ReDim ln.Inputs.ExtRef(0) 'create a new array
                                        ElseIf ln.Inputs.ExtRef Is Nothing Then
                                            ReDim ln.Inputs.ExtRef(0) 'create a new array
                                        Else
                                            ReDim Preserve ln.Inputs.ExtRef(ln.Inputs.ExtRef.Count) 'increment existing array by 1
                                        End If
                                        ln.Inputs.ExtRef(ln.Inputs.ExtRef.Count - 1) = New tExtRef
                                        With ln.Inputs.ExtRef(ln.Inputs.ExtRef.Count - 1)
                                            .intAddr = gooseSubscribeData.Destination.InternalAddress
                                            .iedName = gooseSubscribeData.Source.IEDName
                                            .ldInst = gooseSubscribeData.Source.LDInst
                                            .lnClass = gooseSubscribeData.Source.DataTags.LogicalNode.LogicalNodeClass
                                            ' A missing logical node instance is stored as an
                                            ' empty string.
                                            If gooseSubscribeData.Source.DataTags.LogicalNode.Instance Is Nothing Then
                                                .lnInst = ""
                                            Else
                                                .lnInst = gooseSubscribeData.Source.DataTags.LogicalNode.Instance
                                            End If
                                            .prefix = gooseSubscribeData.Source.DataTags.LogicalNode.Prefix
                                            .doName = gooseSubscribeData.Source.DataTags.DOName
                                            .daName = gooseSubscribeData.Source.DataTags.DAName
                                        End With
                                        ' A parallel record is kept in the Inputs' private
                                        ' section, and it also holds the GOOSE control block name
                                        ' (cbName), which tExtRef has no field for. It is grown
                                        ' the same way as the ExtRef array and written back
                                        ' through ExtRefPrivateBuilder once the entry is filled.
                                        Dim extrefPriv As BaslerExtRefDataPrivate = ExtRefPrivateBuilder.GetBaslerExtRefPrivateData(ln.Inputs)
                                        If extrefPriv Is Nothing Then
                                            extrefPriv = New BaslerExtRefDataPrivate
                                            ReDim extrefPriv.ExtRefData(0)
                                        Else
                                            ReDim Preserve extrefPriv.ExtRefData(extrefPriv.ExtRefData.Count)
                                        End If
                                        extrefPriv.ExtRefData(extrefPriv.ExtRefData.Count - 1) = New BaslerExtRefData()

                                        With extrefPriv.ExtRefData(extrefPriv.ExtRefData.Count - 1)

                                            .intAddr = gooseSubscribeData.Destination.InternalAddress
                                            .iedName = gooseSubscribeData.Source.IEDName
                                            .ldInst = gooseSubscribeData.Source.LDInst
                                            .lnClass = gooseSubscribeData.Source.DataTags.LogicalNode.LogicalNodeClass
                                            If gooseSubscribeData.Source.DataTags.LogicalNode.Instance Is Nothing Then
                                                .lnInst = ""
                                            Else
                                                .lnInst = gooseSubscribeData.Source.DataTags.LogicalNode.Instance
                                            End If
                                            .prefix = gooseSubscribeData.Source.DataTags.LogicalNode.Prefix
                                            .doName = gooseSubscribeData.Source.DataTags.DOName
                                            .daName = gooseSubscribeData.Source.DataTags.DAName
                                            .cbName = gooseSubscribeData.Source.GooseControlBlock
                                        End With

                                        ExtRefPrivateBuilder.SaveBaslerExtRefPrivateData(ln.Inputs, extrefPriv)
                                        RaiseEvent AddMessageToLog(String.Format("External Reference {0} added for IED {1}.", gooseSubscribeData.Destination.InternalAddress, cid.SCL.IED(0).name))

                                        ' The method ends at the first matching logical node,
                                        ' either at the duplicate check or here.
                                        Return True
                                    End If
                                Next

                            End If
                        Next

                    End If
                Next
            End If
        Next
        ' Reached only when no logical node on any searched path matched the destination address.
        RaiseEvent SCLError(String.Format("Error Adding Goose Subscribe {0}: Could not find Logical Node {1}.", gooseSubscribeData.Destination.InternalAddress, gooseSubscribeData.Destination.InternalAddress.Split("$"c)(0)))
        Return False

    End Function

    '''<summary>Opens an SCD file and adds it to the workspace.</summary>	
    '''<param name="fileName">The SCD file.</param>	
    '''<returns>An <see cref="EasySCD"/> object.</returns>	
    Public Function SetWorkspaceSCD(ByVal fileName As String) As EasySCD
        Try
            ' When GetSCL returns Nothing, the method falls through to return Nothing and raises
            ' no event of its own.
            Dim scl As SCL = GetSCL(fileName)
            If Not scl Is Nothing Then
                Dim cids As New CIDs()

                'read each cid out of the scd file
                For Each ied As tIED In scl.IED
                    'get the CID file from the IED Private Section 
                    Dim cid As tCID = GetCIDFromSCD(scl, ied, True)
                    ' If any IED's CID cannot be taken from the SCD, the whole import is dropped;
                    ' _scdList is only changed after the loop, so it stays untouched.
                    If cid Is Nothing Then
                        Return Nothing
                    Else
                        cids.Add(cid.Name, cid.IsBasler, cid.Icon, cid.SCL)
                    End If
                Next

                Dim scdName As String = Path.GetFileNameWithoutExtension(fileName)

                ' On a name clash GetNewNameBasedOnOriginal picks a name that is not among the
                ' existing SCD names, and the log message then reports both the file name and the
                ' new name.
                If _scdList.Contains(scdName) Then
                    scdName = GetNewNameBasedOnOriginal(scdName, _scdList.Names().ToList())
                End If

                'add new items .
                _scdList.Add(scdName, cids)

                If scdName <> Path.GetFileNameWithoutExtension(fileName) Then
                    RaiseEvent AddMessageToLog(String.Format("New SCD {0} added and renamed to {1}!  {2} CIDs exist in this SCD.", Path.GetFileNameWithoutExtension(fileName), scdName, cids.Count()))
                Else
                    RaiseEvent AddMessageToLog(String.Format("New SCD {0} Added!  {1} CIDs exist in this SCD.", scdName, cids.Count()))
                End If

                ' The result is read back through WorkspaceSCD under the name actually used, which
                ' may be the renamed one.
                Return WorkspaceSCD(scdName)
            End If
        Catch ex As Exception
            ' Any exception during parsing or extraction is logged, and the method returns
            ' Nothing.
            RaiseEvent SCLErrorWithException(String.Format("Error adding SCD: {0}", fileName), ex)
        End Try
        Return Nothing
    End Function

    '''<summary>Clears the workspace.</summary>	
    '''<returns>A true/false value indicating if the workspace was cleared.</returns>	
    Public Function ClearWorkspace() As Boolean
        ' Only the workspace lists are cleared; the template database _db is left alone, and True
        ' is returned unconditionally.
        _cidList.Clear()
        _scdList.Clear()
        Return True
    End Function

    Public Function OpenWorkspace(ByVal fileName As String) As List(Of TreeNode)
        Dim trees As List(Of TreeNode)
        ' The workspace is cleared before the file is read, so a failed open leaves an empty
        ' workspace, or a partly loaded one if the failure comes after GetSCDs.
        ClearWorkspace()

        Try
            ' The database is disposed at End Using, before the tree count is checked.
            Using db = New WorkspaceDB(WorkspaceDB.DBMode.Open, fileName, _sclSerializer)

                _scdList = db.GetSCDs()
                _cidList = db.GetCIDs()

                trees = db.GetAllWorkspaceNodes()

            End Using

            ' An empty tree list is still returned, not Nothing, along with an error event;
            ' callers get Nothing only when an exception is caught.
            If trees.Count > 0 Then
                RaiseEvent AddMessageToLog(String.Format("Opened Workspace File {0}.", fileName))

            Else
                RaiseEvent SCLError(String.Format("Error Opening Workspace File {0}: No workspace tree found.", fileName))

            End If

            Return trees

        Catch wex As WorkspaceDBVersionException
            RaiseEvent SCLError(String.Format("The workspace file, '{0}', was made by a newer version of BEST61850 and can not be opened.  Please contact Basler Electric (www.basler.example) for the new version of BEST61850.", fileName))
            Return Nothing

        Catch ex As Exception
            RaiseEvent SCLErrorWithException(String.Format("Error Opening Workspace File {0}.", fileName), ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists workspace items that do not appear among the top-level nodes given. Leaf nodes are
    ''' matched to standalone CIDs by DisplayName, and nodes with children are matched to SCD names.
    ''' An SCD shown without children counts as a leaf here, so it never matches its SCD.
    ''' </summary>
    Public Function GetMissingWorkspaceNodes(ByVal originalNodes As List(Of TreeNode)) As List(Of TreeNode)
        Dim missingNodes As New List(Of TreeNode)
        For Each cid As tCID In _cidList.CID
            Dim match As Boolean = False
            For Each tn As TreeNode In originalNodes
                If tn.SubNodes Is Nothing OrElse tn.SubNodes.Count = 0 Then
                    If cid.Name = tn.DisplayName Then
                        match = True
                        Exit For
                    End If
                End If
            Next
            If match = False Then
                ' A missing standalone CID is returned as a leaf node with no children.
                missingNodes.Add(New TreeNode(cid.Name, cid.Icon, cid.IsBasler, Nothing))
            End If
        Next

        For Each scd As tSCD In _scdList.SCD
            Dim match As Boolean = False
            For Each tn As TreeNode In originalNodes
                If tn.SubNodes IsNot Nothing AndAlso tn.SubNodes.Count > 0 Then
                    If scd.Name = tn.DisplayName Then
                        match = True
                        Exit For
                    End If
                End If
            Next
            If match = False Then
                Dim nodes As New List(Of TreeNode)
                For Each cid As tCID In scd.CIDs.CID
                    nodes.Add(New TreeNode(cid.Name, cid.Icon, cid.IsBasler, Nothing))
                Next
                ' A missing SCD is returned with its CIDs as child nodes, the logo icon and False
                ' for the IsBasler flag.
                missingNodes.Add(New TreeNode(scd.Name, LEDIcons.BaslerLogo, False, nodes))
            End If
        Next
        Return missingNodes
    End Function

    ''' <summary>
    ''' The database is built in a temporary file, and the target is replaced only after all three
    ''' writes succeed, so a failed write leaves any existing workspace file as it was.
    ''' </summary>
    Public Function SaveWorkspace(ByVal fileName As String, ByVal treeNodePosition As List(Of TreeNodePosition)) As Boolean
        ' GetTempFileName creates an empty file at a unique path, and CreateDatabase then builds
        ' the database at that path.
        Dim tempWorkSpaceFileName As String = Path.GetTempFileName
        Try
            WorkspaceDB.CreateDatabase(tempWorkSpaceFileName)

            Using db = New WorkspaceDB(WorkspaceDB.DBMode.Save, tempWorkSpaceFileName, _sclSerializer)
                ' CIDs are written first, then SCDs, then the node order from treeNodePosition;
                ' the first failure ends the save.
                If Not db.WriteCIDsToDatabase(_cidList, Nothing) Then
                    RaiseEvent SCLError(String.Format("Error Saving Workspace File {0}: CIDs could not be saved.", fileName))
                    Return False
                End If
                If Not db.WriteSCDsToDatabase(_scdList) Then
                    RaiseEvent SCLError(String.Format("Error Saving Workspace File {0}: SCDs could not be saved.", fileName))
                    Return False
                End If
                If Not db.ReorderWorkspaceNodes(treeNodePosition) Then
                    RaiseEvent SCLError(String.Format("Error Saving Workspace File {0}: Workspace tree could not be saved.", fileName))
                    Return False
                End If
            End Using

            ' The old file is deleted first, because File.Copy without the overwrite flag throws
            ' when the target exists.
            If System.IO.File.Exists(fileName) Then
                System.IO.File.Delete(fileName)
            End If
            System.IO.File.Copy(tempWorkSpaceFileName, fileName)
            RaiseEvent AddMessageToLog(String.Format("Workspace saved to {0}.", fileName))
            Return True

        Catch ex As System.IO.IOException
            ' Any IOException is reported as the file being in use.
            RaiseEvent SCLErrorWithException(String.Format("Error Saving Workspace File {0}: File is in use.", fileName), ex)
            Return False

        Catch ex As Exception
            RaiseEvent SCLErrorWithException(String.Format("Error Saving Workspace file {0}.", fileName), ex)
            Return False

        Finally
            ' The temporary file is removed on every path, including the early Return False calls
            ' inside the Using block.
            If System.IO.File.Exists(tempWorkSpaceFileName) Then
                System.IO.File.Delete(tempWorkSpaceFileName)
            End If

        End Try

    End Function

    Public Function GetAllTemplates() As List(Of TreeNode)
        ' Returns the template tree exactly as the template database builds it.
        Return _db.GetAllTemplates()
    End Function

    Public Function SaveCIDTemplate(ByVal workspaceCIDName As String, ByVal templateCIDName As String, ByVal isBaslerCID As Boolean, ByVal isValidated As Boolean, ByVal workspaceSCDName As String, Optional ByVal templateSCDName As String = Nothing) As Boolean
        Try
            ' A CID flagged as isBaslerCID that is not yet validated must pass a full validation
            ' first, with no icon update.
            If isBaslerCID AndAlso Not isValidated Then
                If Not Validate(False, workspaceCIDName, False, workspaceSCDName) Then
                    Return False
                End If
            End If

            Dim scl As SCL = Nothing
            ' A given SCD name selects the CID inside that SCD; otherwise it comes from the
            ' standalone CIDs. If neither lookup finds it, scl stays Nothing, the Clone call
            ' throws, and the catch reports it and returns False.
            If Not workspaceSCDName Is Nothing Then
                If Not _scdList(workspaceSCDName).CIDs(workspaceCIDName) Is Nothing Then
                    scl = _scdList(workspaceSCDName).CIDs(workspaceCIDName).SCL
                End If
            Else
                If Not _cidList(workspaceCIDName) Is Nothing Then
                    scl = _cidList(workspaceCIDName).SCL
                End If
            End If
            ' The copy is cloned so that renaming it to the template name leaves the workspace CID
            ' unchanged; the IED name and the first ConnectedAP's iedName are both set.
            Dim cidSCL As SCL = scl.Clone
            cidSCL.IED(0).name = templateCIDName
            cidSCL.Communication.SubNetwork(0).ConnectedAP(0).iedName = templateCIDName
            ' A Nothing templateSCDName stores the CID as a standalone template.
            Return _db.AddOrUpdateTemplateCID(templateCIDName, templateSCDName, GetXMLForDBFromCID(cidSCL), isBaslerCID)

        Catch ex As Exception
            RaiseEvent SCLErrorWithException(String.Format("Error Saving Template {0}.", workspaceCIDName), ex)
            Return False
        End Try

    End Function

    Public Function SaveSCDTemplate(ByVal workspaceSCDName As String, ByVal templateSCDName As String, ByVal isValidated As Boolean) As Boolean
        Try
            Dim success As Boolean = False
            Dim checkSCDExists As Boolean = False
            ' Whether the template SCD already exists is checked before any CID is saved, so the
            ' rollback below deletes only a template SCD that this call created.
            If _db.CheckTemplateSCDExists(templateSCDName) Then
                checkSCDExists = True
            End If
            If _scdList.Contains(workspaceSCDName) Then
                Dim i As Integer = 0
                For Each cid In _scdList(workspaceSCDName).CIDs.CID
                    ' Each CID is saved under its own name into templateSCDName. The result
                    ' returned is that of the last CID saved, and an SCD with no CIDs returns
                    ' False because success starts as False.
                    success = SaveCIDTemplate(cid.Name, cid.Name, cid.IsBasler, isValidated, workspaceSCDName, templateSCDName)
                    i = i + 1
                    ' When the template SCD already existed, a failed CID does not stop the loop,
                    ' and CIDs saved earlier stay in place.
                    If Not success AndAlso Not checkSCDExists Then
                        _db.DeleteTemplateSCD(templateSCDName)
                        Exit For
                    End If
                Next
            Else
                RaiseEvent SCLError(String.Format("Error Saving Template {0}. SCD not found.", workspaceSCDName))
                success = False
            End If
            Return success
        Catch ex As Exception
            RaiseEvent SCLErrorWithException(String.Format("Error Saving Template {0}.", workspaceSCDName), ex)
            Return False
        End Try
    End Function

    Public Function GetNewSCDTemplateName(ByVal originalSCDName As String) As String
        ' A Nothing list counts as no existing names, so the original name is returned unchanged.
        Dim scdList As List(Of String) = _db.GetSCDNames()
        If scdList Is Nothing Then
            Return originalSCDName
        End If
        For Each item In scdList
            If item = originalSCDName Then
                ' GetNewNameBasedOnOriginal is given the full list of names so it can avoid every
                ' one of them.
                Return GetNewNameBasedOnOriginal(originalSCDName, scdList)
            End If
        Next
        Return originalSCDName
    End Function

    Public Function UpdateDBTemplateOrder(ByVal treeNodePosition As List(Of TreeNodePosition)) As Boolean
        ' Forwards the new tree order to the template database and returns its result.
        Return _db.ReorderTemplates(treeNodePosition)
    End Function

    Public Function GetNewCIDTemplateName(ByVal originalCIDName As String) As String
        ' The user edits the proposed name in a modal dialog, and the name chosen there is then
        ' checked against the existing CID template names.
        Dim CIDList As List(Of String) = _db.GetCIDNames(Nothing)
        Dim newName As String
        Using view As New TemplateNameView(originalCIDName, CIDList)
            view.ShowDialog()
            newName = view.TemplateName
            ' Close is called inside the Using block, and the dialog is disposed at End Using.
            view.Close()
        End Using
        If CIDList Is Nothing Then
            Return newName
        End If
        For Each item In CIDList
            If item = newName Then
                Return GetNewNameBasedOnOriginal(newName, CIDList)
            End If
        Next
        Return newName
    End Function

    '''<summary>Validates a specific CID or all CIDs in the workspace.</summary>	
    '''<param name="updateCIDIcon">Specifies whether to update the CID workspace icon.</param>	
    '''<param name="cidName">The CID to validate.</param>	
    '''<returns>A true/false value indicating whether the CID is valid for the ICD file specified in the private section.</returns>	
    Public Function Validate(ByVal updateCIDIcon As Boolean, Optional ByVal cidName As String = Nothing, Optional ByVal validateSchemaOnly As Boolean = False, Optional ByVal scdName As String = Nothing) As Boolean
        ' There are three modes: no CID list returns False through the empty branch, no cidName
        ' validates everything, and a cidName validates one CID. In Visual Basic, a string
        ' compared with = Nothing is also True for an empty string, so "" validates everything
        ' too.
        If _cidList Is Nothing Then
        ElseIf cidName = Nothing Then
            'we are validating all cids in workspace, including cids in scds
            If _cidList.Count() = 0 And _scdList.Count() = 0 Then
                RaiseEvent SCLError("Error: No Basler CIDs exist.  Cannot validate.")
                Return False
            End If
            ' The SCLs of all standalone CIDs are passed as the peer group, so each standalone CID
            ' is checked against the others.
            Dim cidSCLList As New List(Of SCL)
            For Each cid As tCID In _cidList.CID
                cidSCLList.Add(cid.SCL)
            Next
            For Each cid As tCID In _cidList.CID
                ' The first failure stops validation, so later CIDs and all SCDs go unchecked;
                ' icons are never updated in this mode.
                If Not _cidValidation.Validate(GetICD(cid), cid.SCL, cid.Name, validateSchemaOnly, cidSCLList) Then
                    Return False
                End If
            Next
            'Validate all scds
            For Each scdObj As tSCD In _scdList.SCD
                ' Each SCD gets a fresh peer list, so its CIDs are checked only against CIDs of
                ' the same SCD.
                cidSCLList = New List(Of SCL)
                For Each cid As tCID In scdObj.CIDs.CID
                    cidSCLList.Add(cid.SCL)
                Next
                For Each cid As tCID In scdObj.CIDs.CID
                    ' The CID is reported as "SCDName.CIDName"; for an SCD "Sub1" with a CID
                    ' "Relay" the name is "Sub1.Relay".
                    If Not _cidValidation.Validate(GetICD(cid), cid.SCL, $"{scdObj.Name}.{cid.Name}", validateSchemaOnly, cidSCLList) Then
                        Return False
                    End If
                Next
            Next
            Return True
        Else
            ' For a single CID the peer group is all standalone CIDs, or the CIDs of the named
            ' SCD. If no SCD of that name holds the CID, the list stays empty and the name is not
            ' prefixed.
            Dim cid As tCID = GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, True)
            Dim cidNameInWorkspace As String = cidName
            Dim cidSCLList As New List(Of SCL)
            If scdName Is Nothing Then
                'validate single cid
                For Each wsCid As tCID In _cidList.CID
                    cidSCLList.Add(wsCid.SCL)
                Next
            Else
                'get scd.  Validate all cids in scd.
                For Each scdObj As tSCD In _scdList.SCD
                    ' The group is the SCD named scdName, if it contains a CID named cidName.
                    If scdObj.Name = scdName AndAlso scdObj.CIDs.Contains(cidName) Then
                        For Each scdCid As tCID In scdObj.CIDs.CID
                            cidSCLList.Add(scdCid.SCL)
                        Next
                        cidNameInWorkspace = $"{scdObj.Name}.{cidName}"
                        Exit For
                    End If
                Next
            End If
            ' A CID that GetCID cannot find gives False, and no icon is changed.
            If Not cid Is Nothing Then
                Dim validated As Boolean = _cidValidation.Validate(GetICD(cid), cid.SCL, cidNameInWorkspace, validateSchemaOnly, cidSCLList)
                ' The icon is set to Green or Red only when updateCIDIcon is True; the validation
                ' result is returned either way.
                If updateCIDIcon Then
                    If validated Then
                        cid.Icon = LEDIcons.Green
                    Else
                        cid.Icon = LEDIcons.Red
                    End If
                End If
                Return validated
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' For each CID in the group, an entry in cidNameList keyed by that CID's first IED name gets
    ''' the workspace CID name as its DisplayName. An unknown scdName changes nothing.
    ''' </summary>
    Public Sub PopulateCIDDisplayNames(ByVal cidNameList As CIDNames, Optional ByVal scdName As String = Nothing)
        If scdName Is Nothing Then
            For Each CIDobj As tCID In _cidList.CID
                If cidNameList.ContainsIED(CIDobj.SCL.IED(0).name) Then
                    cidNameList(CIDobj.SCL.IED(0).name).DisplayName = CIDobj.Name
                End If
            Next
        Else
            If _scdList.Contains(scdName) Then
                For Each cid In _scdList(scdName).CIDs.CID
                    If cidNameList.ContainsIED(cid.SCL.IED(0).name) Then
                        cidNameList(cid.SCL.IED(0).name).DisplayName = cid.Name
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The CID is checked against the other CIDs of its group: the standalone CIDs, or the
    ''' SCD named scdName.
    ''' </summary>
    Public Function ValidateBEST61850PrivateSection(ByVal cidName As String, ByRef cidNeededList As CIDNames, Optional ByVal scdName As String = Nothing, Optional ByVal displayMessages As Boolean = True) As Boolean
        ' Returns False when the CID is not found, and the displayMessages flag is passed to
        ' GetCID as well.
        Dim cid As tCID = GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, displayMessages)
        If cid Is Nothing Then
            Return False
        End If
        ' The group list includes the CID being checked, and it is passed with the first IED to
        ' _cidValidation; cidNeededList is handed on unchanged for the validator to use.
        Dim cidList As List(Of tCID) = GetCIDList(cid, cidName, scdName, displayMessages)
        Dim cidSCLList As New List(Of SCL)
        For Each e As tCID In cidList
            cidSCLList.Add(e.SCL)
        Next
        Return _cidValidation.ValidateBEST61850PrivateSection(cid.SCL.IED(0), cidSCLList, cidNeededList, displayMessages)
    End Function

    ''' <summary>
    ''' Returns Nothing when the CID is not found; otherwise each CID of its group is wrapped
    ''' through GetEasyIED.
    ''' </summary>
    Public Function GetCIDList(ByVal cidName As String, ByVal scdName As String, ByVal displayMessages As Boolean) As List(Of EasyIED)
        Dim cid As tCID = GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, displayMessages)
        If cid Is Nothing Then
            Return Nothing
        End If
        Dim easyIEDList As New List(Of EasyIED)
        For Each e As tCID In GetCIDList(cid, cidName, scdName, displayMessages)
            easyIEDList.Add(GetEasyIED(e))
        Next
        Return easyIEDList
    End Function

    ''' <summary>
    ''' Returns an empty list when scdName is given but no SCD of that name contains cidName.
    ''' </summary>
    Private Function GetCIDList(ByVal cid As tCID, ByVal cidName As String, ByVal scdName As String, ByVal displayMessages As Boolean) As List(Of tCID)
        ' The CIDs are copied into a new list, so adding to or removing from the result does not
        ' change the workspace lists. With an SCD name, only the first SCD of that name that
        ' contains cidName is used.
        Dim cidList As New List(Of tCID)
        If scdName Is Nothing Then
            _cidList.CID.ForEach(AddressOf cidList.Add)
        Else
            For Each scdObj As tSCD In _scdList.SCD
                If scdObj.Name = scdName AndAlso scdObj.CIDs.Contains(cidName) Then
                    scdObj.CIDs.CID.ForEach(AddressOf cidList.Add)
                    Exit For
                End If
            Next
        End If
        Return cidList
    End Function

    Public Function PrivateSectionExists(ByVal cidName As String, ByVal scdName As String) As Boolean
        ' Returns True only when the CID exists and its first IED has a Private section; what that
        ' section holds is not checked.
        Dim cid As tCID = GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, True)
        If cid Is Nothing Then
            Return False
        End If
        If cid.SCL.IED(0).Private Is Nothing Then
            Return False
        End If
        Return True
    End Function

    Public Function GetDeviceName(ByVal cidName As String, ByVal scdName As String) As String
        ' String.Empty is returned when the SCL has no IED array, when the first IED has no
        ' Private section, or when the private data cannot be built.
        Dim deviceName As String = String.Empty
        Dim cid As tCID = GetCID(cidName, scdName, IEDType.Workspace, TemplateType.User, True)
        If cid.SCL.IED IsNot Nothing AndAlso cid.SCL.IED(0).Private IsNot Nothing Then
            Dim privateData As BEST61850PrivateData = _privateBuilder.GetBEST61850PrivateData(cid.SCL.IED(0), True)
            deviceName = If(privateData IsNot Nothing, privateData.BEST61850Data.deviceName, String.Empty)
        End If
        Return deviceName
    End Function

End Class
