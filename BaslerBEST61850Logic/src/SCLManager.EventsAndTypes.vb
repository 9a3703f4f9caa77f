' Manages the workspace and template collections of CID and SCD configurations. Lookups and
' template deletions go to the database object _db, workspace edits change the in-memory _cidList
' and _scdList, and other methods walk a CID's SCL tree (first IED, access points, servers,
' logical devices) to list or change values. In these methods a Nothing scdName means a standalone
' CID, and any other value addresses a CID inside that SCD. Failures are reported by raising
' SCLError or SCLErrorWithException and returning False or Nothing. Events from the serializer,
' validator, database and private builder are re-raised as this class's own events, and
' XMLValidator checks a stream against one schema while counting errors.
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Basler.BEST61850.Interface
Imports Basler.BEST61850.Logic.CustomMapView.ViewModels
Imports Basler.BEST61850.Logic.SclObjectModel

Partial Public Class SCLManager

    ''' <summary>
    ''' Delegate types for log, message box and error notifications; each carries one message
    ''' string, and SCLErrorWithExceptionEventHandler also carries the exception.
    ''' </summary>
    Public Delegate Sub AddErrorMessageToLogEventHandler(message As String)
    Public Delegate Sub AddMessageToLogEventHandler(message As String)
    Public Delegate Sub DevMessageEventHandler(message As String)
    Public Delegate Sub MessageBoxEventHandler(message As String)
    Public Delegate Sub SCLErrorEventHandler(message As String)
    Public Delegate Sub SCLErrorWithExceptionEventHandler(message As String, ex As Exception)
    Public Delegate Sub ValidationErrorEventHandler(message As String)
    Public Delegate Sub ValidationWarningEventHandler(message As String)


#Region "General Things"


#Region "Property Accessors"

    ''' <summary>
    ''' Resolves the device name from the CID and SCD names with GetDeviceName, then reads keyName
    ''' for that device from _db.
    ''' </summary>
    Public Function GetDeviceKey(keyName As String, cidName As String, scdName As String) As String
        Return _db.GetDeviceValueFromProductKey(GetDeviceName(cidName, scdName), keyName)
    End Function

    ''' <summary>
    ''' Same database read when the product name is already known, skipping the CID/SCD resolution.
    ''' </summary>
    Public Function GetDeviceKey(keyName As String, productName As String) As String
        Return _db.GetDeviceValueFromProductKey(productName, keyName)
    End Function

#End Region

#Region "CID and SCD Manipulation"

    ' just used for XML exporting/printing
    Public Function ExportCID(name As String, scdName As String, iedType As IEDType, templateType As TemplateType) As XmlDocument
        ' The SCL is serialized to a temporary file and reloaded, so the caller gets an
        ' XmlDocument of exactly what _sclSerializer writes; the file is deleted after loading.
        Dim xml = New XmlDocument()

        Dim tempFileName = Path.GetTempFileName()

        Using writer = New StreamWriter(tempFileName)
            ' The Using block closes the writer before Load runs; otherwise the file could be
            ' incomplete or still locked when read.
            _sclSerializer.Serialize(writer, GetCID(name, scdName, iedType, templateType, True).SCL)
        End Using

        xml.Load(tempFileName)

        File.Delete(tempFileName)

        Return xml
    End Function

    Public Function RemoveCID(name As String, scdName As String, iedType As IEDType) As Boolean
        Try
            ' Template, and its aliases TemplateIED and UserCIDTemplates that share its value, is
            ' removed through the database; every other IEDType value removes from the workspace
            ' lists.
            Select Case iedType
                Case IEDType.Template
                    'Delete template CID from Database
                    Return _db.DeleteTemplateCID(name, scdName)
                Case Else 'Workspace IED/SCD
                    'scdName will be null if deleting a standalone CID. If deleting a CID within an SCD, will have a proper SCD name.
                    If scdName Is Nothing Then      'This is a standalone CID, need to remove from the m_CIDList
                        ' A missing name raises SCLError and returns False instead of throwing.
                        If _cidList.Contains(name) Then
                            _cidList.Remove(name)
                            Return True
                        Else
                            RaiseEvent SCLError(String.Format("Error Removing {0}:  CID not found.", name))
                            Return False
                        End If
                    Else        'This a CID within an SCD, need to remove from the SCD within the m_SCDList
                        'Make sure the SCD exists
                        If _scdList.Contains(scdName) Then
                            'Make sure the CID exists within the SCD
                            If _scdList(scdName).CIDs.Contains(name) Then
                                _scdList(scdName).CIDs.Remove(name)
                                Return True
                            Else
                                RaiseEvent SCLError(String.Format("Error removing {0}: CID not found under SCD {1}.", name, scdName))
                                Return False
                            End If
                        Else
                            RaiseEvent SCLError(String.Format("Error removing {0}: SCD {1} not found.", name, scdName))
                            Return False
                        End If
                    End If

            End Select
        Catch ex As Exception
            ' Any exception during removal is reported with the exception attached and turned into
            ' False, so callers only need to check the result.
            RaiseEvent SCLErrorWithException(String.Format("Error removing {0}.", name), ex)
            Return False
        End Try
    End Function

    Public Function RemoveSCD(name As String, iedType As IEDType) As Boolean
        ' Here exceptions from _db or _scdList reach the caller; only a missing workspace SCD is
        ' reported through SCLError.
        Select Case iedType
            Case IEDType.Template
                'Delete template SCD from Database
                Return _db.DeleteTemplateSCD(name)
            Case Else 'Workspace IED/SCD
                'Make sure the SCD exists
                If _scdList.Contains(name) Then
                    ' The CIDs held in this SCD's CIDs collection leave the workspace along with
                    ' it.
                    _scdList.Remove(name)
                    Return True
                Else
                    RaiseEvent SCLError(String.Format("Error removing {0}: SCD not found.", name))
                    Return False
                End If
        End Select
    End Function

    Public Function GetCIDNameFromSCD(scdName As String, iedNameWithinCurrentSCD As String) As String
        'scdName will be null if the current project is a CID (removing an SCL from the standalone CID)
        'scdName will have an actual SCD name if project is an SCD (removing an IED from an SCD)
        Dim cid As tCID
        ' Each CID is matched by the name of the first IED in its SCL; the first match wins, so
        ' with duplicate IED names the earliest CID is returned.
        If scdName Is Nothing Then
            For Each cid In _cidList.CID
                If cid.SCL.IED(0).name = iedNameWithinCurrentSCD Then Return cid.Name
            Next
            ' With no match the error is raised and Nothing returned, which callers passing the
            ' result on must allow for.
            RaiseEvent SCLError(String.Format("Error Getting CID Name: IED {0} does not exist.", iedNameWithinCurrentSCD))
            Return Nothing
        Else
            If _scdList.Contains(scdName) Then
                For Each cid In _scdList(scdName).CIDs.CID
                    If cid.SCL.IED(0).name = iedNameWithinCurrentSCD Then Return cid.Name
                Next
                RaiseEvent SCLError(String.Format("Error Getting CID Name: IED {0} does not exist within SCD {1}.", iedNameWithinCurrentSCD, scdName))
                Return Nothing
            Else
                RaiseEvent SCLError(String.Format("Error Getting CID Name: SCD {0} does not exist.", scdName))
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the names of the first IED of each CID that the CID named excludedCIDName could
    ''' subscribe to, leaving that CID out.
    ''' </summary>
    Public Function GetIEDNamesForAllCIDsWithinSCD(excludedCIDName As String, scdName As String, includeNonStandardIEDs As Boolean) As List(Of String)
        'scdName will be null if the current project is a CID (just used when subscribing an IED in a standalone CID)
        'scdName will have an actual SCD name if project is an SCD (subscribing in an SCD)

        If scdName Is Nothing Then
            Dim iedNames = New List(Of String)()
            ' Example: standalone CIDs A (IED R1) and B (IED R2), excluding A, give ["R2"] if B is
            ' standard or includeNonStandardIEDs is True; if B is non-standard and the flag is
            ' False the list is empty and the error below follows.
            For Each cid In _cidList.CID
                'don't add the iedName of the CID that we are checking subscriptions for. 
                'We don't include IEDs that don't meet the minimum requirement (not Basler Logo and no templatename in private).
                '  This is indicated by includeNonStandardIEDs being false. It could be true for a Basler WS though.
                If cid.Name <> excludedCIDName AndAlso (includeNonStandardIEDs Or IsStandardIED(cid.SCL.IED(0))) Then iedNames.Add(cid.SCL.IED(0).name)
            Next
            ' An empty standalone result is reported as an error with Nothing, while the SCD
            ' branch returns an empty list instead.
            If iedNames.Count = 0 Then
                RaiseEvent SCLError("Error Getting CID Names: No additional CIDs exist.  Add some CIDs before trying to subscribe.")
                Return Nothing
            End If
            Return iedNames
        Else
            If _scdList.Contains(scdName) Then
                Dim iedNamesList = New List(Of String)
                For Each cid In _scdList(scdName).CIDs.CID
                    ' In an SCD every other CID is listed; includeNonStandardIEDs is not consulted
                    ' on this path.
                    If cid.Name <> excludedCIDName Then iedNamesList.Add(cid.SCL.IED(0).name)
                Next
                Return iedNamesList
            Else
                RaiseEvent SCLError(String.Format("Error Getting CID Names: SCD {0} does not exist.", scdName))
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Resolves the CID by IED name, then collects the inst of every logical device under each
    ''' tServer item of that IED's access points; other item types in ap.Items are skipped.
    ''' </summary>
    Public Function GetLDeviceInstsForIEDWithinSCD(iedName As String, scdName As String, type As IEDType,
                                                   onlyGetAvailableForGSEBlock As Boolean) As List(Of String)

        Dim cidName = GetCIDNameFromSCD(scdName, iedName)
        Dim lDeviceInsts = New List(Of String)

        ' The CID is fetched as a User template, and only the first IED of its SCL is searched.
        For Each ap In GetCID(cidName, scdName, type, TemplateType.User, True).SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing Then
                For Each child In ap.Items
                    Dim server = TryCast(child, tServer)
                    If server IsNot Nothing Then
                        For Each lDevice In server.LDevice
                            ' Example: with LDevices LD0 (LN0 has a GSEControl) and LD1 (none),
                            ' the GOOSE block case returns only LD0, and the other case returns
                            ' both.
                            If onlyGetAvailableForGSEBlock Then
                                'For the GOOSE Block, only show LDevice that has a GSEControl in it's LN0
                                If lDevice.LN0.GSEControl IsNot Nothing Then
                                    lDeviceInsts.Add(lDevice.inst)
                                End If
                            Else 'for reports and GOOSE Inputs, show all LDevices
                                lDeviceInsts.Add(lDevice.inst)
                            End If
                        Next
                    End If
                Next
            End If
        Next

        Return lDeviceInsts
    End Function

    ''' <summary>
    ''' Walks the CID's first IED, its access points and servers, the LDevice with inst lDeviceInst,
    ''' the LN with matching lnType and inst, and the DOI named DOIName, then writes Value into the
    ''' first Val of the attribute named "db". Returns True on the first write and False if any step
    ''' finds no match.
    ''' </summary>
    Public Function UpdateDeadband(CIDName As String, scdName As String, type As IEDType, lDeviceInst As String, Value As String,
                                   LNType As String, DOIName As String, inst As UInteger, Optional SDIName As String = "") As Boolean

        For Each ap In GetCID(CIDName, scdName, type, TemplateType.User, True).SCL.IED(0).AccessPoint
            If ap.Items IsNot Nothing Then
                For Each child In ap.Items
                    Dim server = TryCast(child, tServer)
                    If server IsNot Nothing Then
                        For Each lDevice In server.LDevice
                            If lDevice.inst = lDeviceInst Then
                                For Each ln In lDevice.LN
                                    If ln.lnType = LNType AndAlso ln.inst = inst Then
                                        For Each doi In ln.DOI
                                            If doi.name = DOIName Then
                                                ' An empty or whitespace SDIName, the default, means
                                                ' the db attribute sits directly under the DOI;
                                                ' otherwise it is looked up one level down, inside
                                                ' the SDI of that name.
                                                If String.IsNullOrWhiteSpace(SDIName) Then
                                                    ' Only tDAI items in doi.Items are checked; any
                                                    ' other item type is skipped.
                                                    For Each item In doi.Items
                                                        Dim dai = TryCast(item, tDAI)
                                                        If dai IsNot Nothing AndAlso dai.name = "db" Then
                                                            ' Only Val(0) is written and the search stops here,
                                                            ' so a later LN or LDevice that also matches is left
                                                            ' unchanged.
                                                            dai.Val(0).Value = Value
                                                            Return True
                                                        End If
                                                    Next
                                                Else
                                                    ' Here only tSDI items are checked, in the same
                                                    ' way.
                                                    For Each item In doi.Items
                                                        Dim sdi = TryCast(item, tSDI)
                                                        If sdi IsNot Nothing AndAlso sdi.name = SDIName Then
                                                            For Each subItem In sdi.Items
                                                                Dim dai = TryCast(subItem, tDAI)
                                                                If dai IsNot Nothing AndAlso dai.name = "db" Then
                                                                    dai.Val(0).Value = Value
                                                                    Return True
                                                                End If
                                                            Next
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Reached when no LDevice, LN, DOI, SDI or db attribute matched; nothing was changed.
        Return False
    End Function


    ''' <summary>
    ''' Reports XML the serializer cannot map to the SCL model, giving the node kind, name, and line
    ''' and position in the input.
    ''' </summary>
    Private Sub xmlSerializer_UnknownNode(sender As Object, e As XmlNodeEventArgs) Handles _sclSerializer.UnknownNode
        RaiseEvent SCLError(String.Format("Unexpected {0} {1} at Line {2},{3}", e.NodeType, e.Name, e.LineNumber, e.LinePosition))
    End Sub

    ''' <summary>
    ''' Raised by the serializer for objects left unreferenced after deserialization; forwarded as
    ''' an SCL error.
    ''' </summary>
    Private Sub xmlSerializer_UnreferencedObject(sender As Object, e As UnreferencedObjectEventArgs) Handles _sclSerializer.UnreferencedObject
        RaiseEvent SCLError(String.Format("Unreferenced Object: {0}", e.UnreferencedObject))
    End Sub
    ''' <summary>
    ''' Schema errors from the validator are relayed unchanged to the error log event.
    ''' </summary>
    Private Sub cidValidation_SchemaValidationError(message As String) Handles _cidValidation.SchemaValidationError
        RaiseEvent AddErrorMessageToLog(message)
    End Sub

    Private Sub CidValidation_DevMessage(message As String) Handles _cidValidation.DevMessage
        RaiseEvent DevMessage(message)
    End Sub

    ''' <summary>
    ''' Validation errors and warnings get a prefix naming their severity before being re-raised.
    ''' </summary>
    Private Sub cidValidation_ValidationError(message As String) Handles _cidValidation.ValidationError
        RaiseEvent ValidationError(String.Format("Validation Error: {0}", message))
    End Sub

    Private Sub cidValidation_ValidationWarning(message As String) Handles _cidValidation.ValidationWarning
        RaiseEvent ValidationWarning(String.Format("Validation Warning: {0}", message))
    End Sub

    Private Sub cidValidation_AddMessageToLog(message As String) Handles _cidValidation.AddMessageToLog
        RaiseEvent AddMessageToLog(message)
    End Sub

    ''' <summary>
    ''' One handler receives the error events of _cidValidation, _db and _privateBuilder and
    ''' re-raises each as SCLErrorWithException, passing the message and exception through.
    ''' </summary>
    Private Sub database_Error(message As String, Optional ex As Exception = Nothing) Handles _cidValidation.PrivateError, _db.DatabaseError, _db.DatabaseErrorWithException, _privateBuilder.PrivateError, _privateBuilder.PrivateErrorWithException
        RaiseEvent SCLErrorWithException(message, ex)
    End Sub

    Private Sub cidValidation_MessageBox(message As String) Handles _cidValidation.MessageBox
        RaiseEvent MessageBox(message)
    End Sub

#End Region

#End Region

#Region "SCL Data"

    ''' <summary>
    ''' Bundles a data attribute with its basic type text and its DAType object, so all three can be
    ''' handed back together.
    ''' </summary>
    Friend Structure DATypeReturn
        Dim da As tDA
        Dim bType As String
        Dim daType As tDAType
    End Structure

    ''' <summary>
    ''' NA is the first value and so the default of an uninitialized FileType.
    ''' </summary>
    Public Enum FileType
        NA
        ICD
        CID
        SCD
    End Enum
    ''' <summary>
    ''' The aliases share the two underlying values, so a comparison or Select Case on Template also
    ''' matches TemplateIED and UserCIDTemplates, and every other alias equals Workspace; a default
    ''' IEDType is Workspace.
    ''' </summary>
    Public Enum IEDType

        Workspace
        Template
        ' Names the shell uses for the same two kinds.
        WorkspaceIED = Workspace
        BaslerICD = Workspace
        Basler = Workspace
        SCLIED = Workspace
        TestIED = Workspace
        TemplateIED = Template
        UserCIDTemplates = Template
    End Enum

    ''' <summary>
    ''' Template and Instance equal Basler and User; None and its four aliases share one value, so
    ''' they cannot be told apart once stored.
    ''' </summary>
    Public Enum TemplateType
        Basler
        User
        ' Names the shell uses: Template is a Basler template, Instance a user template; the rest
        ' mark IEDs that are no template (workspace or device), where the template type is not read.
        Template = Basler
        Instance = User
        None
        NotSet = None
        NoTemplate = None
        Workspace = None
        Device = None
    End Enum

    ''' <summary>
    ''' MAC address, APPID, VLAN ID and VLAN priority are all kept as text, so no range or format is
    ''' enforced by this structure.
    ''' </summary>
    Friend Structure SubNetworkAddress
        Dim macAddress As String
        Dim appId As String
        Dim vLanID As String
        Dim vLanPriority As String
    End Structure

    'Structure for TemplateName, TemplateVersion, CID Name to populate templateselection view
    Public Structure TemplateData
        Dim TemplateName As String
        Dim TemplateVersion As Integer
        Dim cidName As String
    End Structure

#End Region


End Class

''' <summary>
''' Validates an XML stream against one schema, raising ValidationError for each problem reported to
''' it and counting only Error-severity issues.
''' </summary>
Class XMLValidator

    Event ValidationError(ByVal message As String)
    ''' <summary>
    ''' Error tally for the current Validate call; reset at its start and increased by
    ''' ValidationCallBack.
    ''' </summary>
    Private _errorCount As Integer

    Sub New()

        _errorCount = 0

    End Sub

    Public Overloads Function Validate(stream As MemoryStream, schemaLocation As String, targetNamespace As String,
                   Optional displayMessages As Boolean = True) As Boolean
        'returns true if no errors, false if errors

        _errorCount = 0

        Dim validationSettings As New XmlReaderSettings()

        ' Without this handler XmlReader throws an XmlSchemaValidationException on the first
        ' schema error, so with displayMessages False an invalid document ends in an exception
        ' rather than a False result, and warnings are dropped.
        If displayMessages Then AddHandler validationSettings.ValidationEventHandler, AddressOf ValidationCallBack

        Try
            Dim schemaSet As New XmlSchemaSet
            ' The schema is loaded from schemaLocation for targetNamespace; if it cannot be loaded
            ' the exception leaves this method, with the handler still removed in Finally.
            schemaSet.Add(targetNamespace, schemaLocation)

            validationSettings.ValidationType = ValidationType.Schema
            validationSettings.Schemas = schemaSet

            Using reader As XmlReader = XmlReader.Create(stream, validationSettings)
                ' Reading to the end is what drives validation; the loop body is empty because
                ' only the callbacks matter.
                Do While reader.Read()
                Loop
            End Using
            ' Warnings leave the count at 0, so a document with only warnings still returns True.
            If _errorCount = 0 Then
                Return True
            Else
                Return False
            End If


        Finally
            If displayMessages Then RemoveHandler validationSettings.ValidationEventHandler, AddressOf ValidationCallBack
        End Try
    End Function

    Private Sub ValidationCallBack(sender As Object, e As ValidationEventArgs)
        ' Severity is compared by its name, so only the Error severity counts; the message reads
        ' like "Error. <text> at Line n".
        If e.Severity.ToString = "Error" Then _errorCount += 1
        RaiseEvent ValidationError(String.Format("{1}. {0} at Line {2}", e.Message, e.Severity.ToString, e.Exception.LineNumber))
    End Sub

End Class
