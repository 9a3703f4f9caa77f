Imports System.IO
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports Basler.BEST61850.Interface
Imports Basler.BEST61850.Logic.SCLExtensions
Imports Basler.BEST61850.Logic.ExcelTemplateManager


Partial Public Class SCLManager


#Region "Public Events"

    Public Event AddMessageToLog As AddMessageToLogEventHandler
    Public Event AddErrorMessageToLog As AddErrorMessageToLogEventHandler
    Public Event SCLError As SCLErrorEventHandler
    Public Event SCLErrorWithException As SCLErrorWithExceptionEventHandler
    Public Event ValidationError As ValidationErrorEventHandler
    Public Event ValidationWarning As ValidationWarningEventHandler
    Public Event MessageBox As MessageBoxEventHandler
    Public Event DevMessage As DevMessageEventHandler

#End Region


#Region "Fields and Constants"

    Private _cidList As CIDs
    Private _scdList As SCDs
    Private WithEvents _sclSerializer As XmlSerializer
    Private WithEvents _cidValidation As CIDValidation 'Validates CID's.
    Private WithEvents _db As Best61850DB
    Private WithEvents _privateBuilder As BEST61850PrivateDataBuilder
    ''' <summary>
    ''' Interface to BESTCOMS for events.
    ''' </summary>
    Private ReadOnly _app As IApplication

    Friend Const BASLER_ACCESS_POINT_NAME As String = "S1"
    Public Const BASLER_LDEVICE_INST As String = "PRO"
    Friend Const BASLER_SUBNETWORK_TYPE As String = "8-MMS"
    Friend Const BASLER_SUBNETWORK_NAME As String = "SubNetworkName"

#End Region 'Fields and Constants

#Region "Constructors/Destructors"

    Public Sub New(app As IApplication)
        Me._cidList = New CIDs
        Me._scdList = New SCDs
        ' One serializer for the SCL type is built here and shared by all database lookups and
        ' template generation, so it is not rebuilt on every call.
        Me._sclSerializer = New XmlSerializer(GetType(SCL))
        Me._cidValidation = New CIDValidation
        Me._db = New Best61850DB()
        Me._privateBuilder = New BEST61850PrivateDataBuilder()
        _app = app
    End Sub

    ''' <summary>
    ''' The database is disposed here, so template lookups, template generation and version
    ''' queries must not be called after Destroy.
    ''' </summary>
    Public Sub Destroy()
        _scdList.Clear()
        _cidList.Clear()
        _db.Dispose()
    End Sub

#End Region 'Constructors/Destructors

#Region "Public Properties"

    ''' <summary>
    ''' 1400 is the maximum number of bytes allowable in a GOOSE packet destined for all ICDs when sending to the device.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property MAX_GOOSE_PACKET_SIZE_BYTES As Integer
        Get
            Return CIDValidation.MAX_GOOSE_PACKET_SIZE_BYTES
        End Get
    End Property

    ''' <summary>
    ''' Gets a specific workspace easy CID object by its name and SCD name.
    ''' </summary>
    ''' <param name="name">The name of the CID.</param>
    ''' <param name="scdName">The name of the SCD.</param>
    Default Public ReadOnly Property WorkspaceCID(name As String, Optional scdName As String = Nothing, Optional displayMessages As Boolean = True) As EasyIED
        Get
            WorkspaceCID = Nothing

            ' A null name returns Nothing without raising any event.
            If name IsNot Nothing Then
                ' With no scdName, only the standalone list is searched. A missing name raises
                ' SCLError unless displayMessages is False.
                If scdName Is Nothing Then
                    WorkspaceCID = GetEasyIED(GetWorkspaceCID(name, displayMessages))
                ElseIf _scdList.Contains(scdName) Then
                    ' Inside an SCD, the first EasyIED whose Name equals name is returned. No
                    ' match returns Nothing and raises no message.
                    For Each cid As EasyIED In WorkspaceSCD(scdName).EasyIED
                        If cid.Name = name Then
                            WorkspaceCID = cid
                            Exit For
                        End If
                    Next 'cid
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets a template CID.
    ''' </summary>
    ''' <param name="name">The name of the CID.</param>
    ''' <param name="type">The type of template CID (Basler or User).</param>
    ''' <remarks></remarks>
    Public ReadOnly Property TemplateCID(type As TemplateType, name As String) As EasyIED
        Get
            TemplateCID = Nothing

            If name IsNot Nothing Then
                TemplateCID = GetEasyIED(GetTemplateCID(type, name))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets a specific workspace easy SCD object by its name.
    ''' </summary>
    Public ReadOnly Property WorkspaceSCD(name As String) As EasySCD
        Get
            ' Checking Contains first lets an unknown name return Nothing instead of going to
            ' the indexer.
            If _scdList.Contains(name) Then
                Return GetEasySCD(_scdList(name))
            Else
                Return Nothing
            End If
        End Get
    End Property


#End Region

#Region "Single SCL Processing"


    ''' <summary>
    ''' Determines whether a device is Basler 850 non-GOOSE, 850 GOOSE, or non-850 protocol.
    ''' </summary>
    ''' <param name="ied">The IED to check.</param>
    Private Shared Function IsStandardIED(ied As tIED) As Boolean

        Dim ret As Boolean = False
        ' Access points with no Items are skipped. The result is True only if at least one
        ' access point has Items and every access point with Items holds a tServer. It returns
        ' False as soon as one such access point lacks a server.
        For Each ap As tAccessPoint In ied.AccessPoint

            If ap.Items IsNot Nothing Then

                'If the <AccessPoint> section has at least one <Server> section,
                'then it is an 850 based device -- otherwise it's SEL or some other protocol.
                ret = True

                Dim hasServer As Boolean = False
                For Each item In ap.Items
                    If TypeOf item Is tServer Then
                        hasServer = True
                        Exit For
                    End If
                Next 'item

                If Not hasServer Then
                    Return False
                End If

            End If
        Next 'ap

        Return ret
    End Function

    ''' <summary>
    ''' Gets the icon that will be assigned to a CID when adding from or deriving from a template CID.
    ''' </summary>
    ''' <param name="cidIsBasler">If the CID is a Basler template CID and a Basler LED icon should be used.</param>
    ''' <remarks></remarks>
    Private Shared Function GetWorkspaceNewCIDIcon(cidIsBasler As Boolean) As LEDIcons

        If Not cidIsBasler Then

            'CID is a User Template CID -- display the user logo icon.
            Return LEDIcons.NonBaslerLogo

        Else

            'CID is a Basler template CID -- display a Basler logo icon.
            Return LEDIcons.Yellow
        End If
    End Function

    ''' <summary>
    ''' Adds CID files to Workspace from Substaion configuration files.
    ''' </summary>
    ''' <param name="scl">The scl to add.</param>
    ''' <param name="scdName">The scd that the scl is from - the scd to add to the list.</param>
    ''' <param name="iedNameToLoad">A specific IED to load from the SCL. Pass nothing to load all IEDs in the SCL.</param>
    Public Function SetWorkspaceCID(scl As SCL,
                             Optional scdName As String = Nothing,
                             Optional iedNameToLoad As String = Nothing) As List(Of EasyIED)

        ' This stays Nothing when the single IED does not match iedNameToLoad. In the
        ' multi-IED branch no match gives an empty list, and an entry is Nothing when
        ' SetWorkspaceCIDIndividual fails.
        SetWorkspaceCID = Nothing

        ' A null SCL returns Nothing with no event. An SCL with no IEDs fails at IED(0) and
        ' lands in the Catch, which raises SCLErrorWithException and returns Nothing.
        Try

            If scl Is Nothing Then

                'There is no scl content.
                SetWorkspaceCID = Nothing

            ElseIf scl.IED.Count > 1 Then

                'Add all CID's from an SCD.
                SetWorkspaceCID = New List(Of EasyIED)
                For Each ied In scl.IED

                    If iedNameToLoad Is Nothing OrElse iedNameToLoad = ied.name Then

                        Dim cid As tCID = GetCIDFromSCD(scl, ied, True)
                        SetWorkspaceCID.Add(SetWorkspaceCIDIndividual(cid, scdName))

                    End If

                Next 'ied

            ElseIf iedNameToLoad Is Nothing OrElse iedNameToLoad = scl.IED(0).name Then

                'Add a single CID file.
                SetWorkspaceCID = New List(Of EasyIED)

                ' This check runs only for single-IED files; IEDs taken from an SCD go through
                ' GetCIDFromSCD instead.
                ExtRefPrivateBuilder.VerifyExtRefPrivateData(scl.IED(0))

                Dim cidIsBasler As Boolean = IsBasler(scl.IED(0))
                Dim cid As New tCID(scl.IED(0).name,
                                    cidIsBasler,
                                    GetWorkspaceNewCIDIcon(cidIsBasler),
                                    scl)
                SetWorkspaceCID.Add(SetWorkspaceCIDIndividual(cid, scdName))

            End If

        Catch ex As Exception
            RaiseEvent SCLErrorWithException("Error adding CID's from SCL.", ex)
            Return Nothing
        End Try

    End Function

    Private Function SetWorkspaceCIDIndividual(cid As tCID, scdName As String) As EasyIED

        Dim newName As String = cid.Name

        If scdName Is Nothing Then

            If _cidList.Contains(newName) Then

                newName = GetNewNameBasedOnOriginal(newName, _cidList.Names.ToList)
                'Rename the IED, it's AccessPoint, and it's LDevices to match the selected name.

                cid.SCL.IED(0).name = newName
                ' The Try covers SCL files without a Communication, SubNetwork or ConnectedAP
                ' section, so the CID is still added.
                Try
                    cid.SCL.Communication.SubNetwork(0).ConnectedAP(0).iedName = newName
                Catch ex As Exception
                    'Do nothing here, not having a custom private section will rename the <ConnectedAP> section to The file's IED's name.
                End Try

            End If

            _cidList.Add(newName,
                         cid.IsBasler,
                         cid.Icon,
                         cid.SCL)

        Else
            If _scdList.Contains(scdName) Then

                ' Names only need to be unique within this SCD, not across the standalone list
                ' or other SCDs.
                If _scdList.Item(scdName).CIDs.Contains(newName) Then
                    'Rename the IED. Do not rename the AccessPoint or
                    'the LNodes because templates do not use these attributes.
                    newName = GetNewNameBasedOnOriginal(newName, _scdList.Item(scdName).CIDs.Names.ToList)

                End If

                _scdList.Item(scdName).CIDs.Add(newName,
                                                cid.IsBasler,
                                                cid.Icon,
                                                cid.SCL)
            Else
                ' When the SCD is unknown, nothing is added and no log message is written.
                RaiseEvent SCLError(String.Format("Error adding CID: SCD {0} does not exist.", scdName))
                Return Nothing
            End If
        End If

        ' A rename is logged with both names, so the new entry can be matched to the device it
        ' came from.
        If newName <> cid.Name Then
            RaiseEvent AddMessageToLog(String.Format("New CID {0} added and renamed to {1}!", cid.Name, newName))
        Else
            RaiseEvent AddMessageToLog(String.Format("New CID {0} Added!", newName))
        End If

        Return WorkspaceCID(newName, scdName)

    End Function

#End Region

#Region "Generate based on Template"

    ''' <summary>
    ''' Generates and returns a Template (Basler or User) SCL  file of 
    ''' the passed in templateName, deviceName and version.
    ''' </summary>
    ''' <param name="deviceName">Model of device to use.</param>
    ''' <param name="templateName">Name of the template.</param>
    ''' <param name="templateVersion">The ICD template version.</param>
    Public Function GenerateTemplateSCL(
        deviceName As String,
        templateName As String,
        templateVersion As Integer) As SCL

        Dim templateScl As SCL = Nothing
        Dim rules As IDeviceRules = DeviceRulesFactory.GetDeviceRules(deviceName)

        ' A device name with no rules returns Nothing and raises no event, so callers must
        ' check the result.
        If rules IsNot Nothing Then
            templateScl = DeviceTemplateGenerator.Generate(_db, _sclSerializer, deviceName, templateName, templateVersion, rules)
        End If

        Return templateScl

    End Function

    ''' <summary>
    ''' Gets the Device Version data for a cid in the workspace.
    ''' </summary>
    ''' <param name="cidName">The cid to get the device version data for.</param>
    Public Function GetDeviceVersionData(cidName As String, scdname As String) As DeviceVersionData

        Dim cid As tCID = GetCID(cidName, scdname, SCLManager.IEDType.Workspace, SCLManager.TemplateType.User)
        Dim bESTPrivateCommonData = New BEST61850PrivateDataBuilder()
        Dim privateData As BEST61850PrivateData = bESTPrivateCommonData.GetBEST61850PrivateData(cid.SCL.IED(0), True)

        Return New DeviceVersionData(_db, privateData.BEST61850Data.deviceName)

    End Function

    ''' <summary>
    ''' Gets the ICD template version of a cid in the workspace.
    ''' </summary>
    ''' <param name="cidName">The name of the CID.</param>
    ''' <param name="scdName">The name of the SCD.</param>
    Public Function GetICDTemplateVersion(cidName As String, scdName As String) As Integer

        Dim cid As tCID = GetCID(cidName, scdName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.User, True)
        Dim builder As New BEST61850PrivateDataBuilder()

        ' The version comes from icdFileVersion in the IED's BEST61850 private section.
        Return BaseDeviceRules.GetTemplateVersion(builder.GetBEST61850PrivateData(cid.SCL.IED(0), True).BEST61850Data.icdFileVersion)

    End Function

    ''' <summary>
    ''' Changes the ICD template version of a cid in the workspace.
    ''' </summary>
    ''' <param name="cidName">The name of the CID.</param>
    ''' <param name="scdName">The name of the SCD.</param>
    ''' <param name="currentVersion">The current ICD template version.</param>
    ''' <param name="newVersion">The new ICD template version.</param>
    Public Function ModifyICDTemplateVersion(cidName As String, scdName As String, currentVersion As Integer, newVersion As Integer) As Boolean

        Dim modified As Boolean = False
        Dim cid As tCID = GetCID(cidName, scdName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.User, True)
        Dim builder As New BEST61850PrivateDataBuilder()
        Dim privateData As BEST61850PrivateData = builder.GetBEST61850PrivateData(cid.SCL.IED(0), True)
        Dim rules As IDeviceRules = DeviceRulesFactory.GetDeviceRules(privateData.BEST61850Data.deviceName)

        If rules IsNot Nothing Then

            ' The reference template is always built at the rules' own ICD template version
            ' string, not at currentVersion or newVersion.
            Dim templateScl As SCL = DeviceTemplateGenerator.Generate(_db,
                                                                      _sclSerializer,
                                                                      privateData.BEST61850Data.deviceName,
                                                                      privateData.BEST61850Data.templateName,
                                                                      BaseDeviceRules.GetTemplateVersion(rules.ICDTemplateVersionString),
                                                                      rules)
            ' The changes are made on a clone, so cid.SCL is replaced only when the rules
            ' report success; on failure the workspace CID keeps its original content.
            Dim modifiedScl As SCL = SCLExtensions.Clone(cid.SCL)

            If rules.ModifyICDTemplateVersion(modifiedScl, templateScl, currentVersion, newVersion, privateData.BEST61850Data.templateName) Then
                ' The version is written as at least two uppercase hex digits, so newVersion
                ' 10 gives "VER=0A", 255 gives "VER=FF" and 256 gives "VER=100".
                rules.UpdateIEDPrivateSection(modifiedScl, String.Format("VER={0:X2}", newVersion))
                cid.SCL = modifiedScl
                modified = True
            End If

        End If

        Return modified

    End Function

    ''' <summary>
    ''' Generates a template CID of the passed in templateName, deviceName and version.
    ''' </summary>
    ''' <param name="deviceName">Model of device to use.</param>
    ''' <param name="templateName">Name of the template.</param>
    ''' <param name="templateVersion">The ICD template version.</param>
    Private Function GenerateTemplateCID(deviceName As String, templateName As String, templateVersion As Integer) As tCID

        Dim templateScl As SCL = Nothing
        Dim rules As IDeviceRules = DeviceRulesFactory.GetDeviceRules(deviceName)

        ' This returns Nothing when the device has no rules or the generator yields no SCL. A
        ' generated template is always marked Basler and uses the Basler template icon.
        If rules IsNot Nothing Then
            templateScl = DeviceTemplateGenerator.Generate(_db, _sclSerializer, deviceName, templateName, templateVersion, rules)
        End If

        If templateScl IsNot Nothing Then
            Return New tCID(templateName, True, GetTemplateCIDLEDIcon(True), templateScl)
        End If

        Return Nothing

    End Function

#End Region

#Region "Get CID"

    ''' <summary>
    ''' Retrieves a template CID from the database.
    ''' </summary>
    ''' <param name="type">The type of template CID (Basler or User).</param>
    ''' <param name="name">The name of the CID.</param>
    ''' <param name="scdName">The name of the SCD.</param>
    Private Function GetTemplateCID(type As TemplateType, name As String, Optional scdName As String = Nothing) As tCID

        ' Any type other than Basler is looked up among the user templates.
        If type = SCLManager.TemplateType.Basler Then
            Return _db.GetBaslerTemplateCID(name, _sclSerializer, scdName)
        Else
            Return _db.GetUserTemplateCID(name, _sclSerializer, scdName)
        End If

    End Function

    ''' <summary>
    ''' Retrieves a standalone workspace CID by its name.
    ''' </summary>
    ''' <param name="name">The name of the CID.</param>
    ''' <param name="displayMessages">Pass true to display error messages, false to not display messages.</param>
    Private Function GetWorkspaceCID(name As String, Optional displayMessages As Boolean = True) As tCID

        If _cidList.Contains(name) Then
            Return _cidList(name)
        Else
            If displayMessages Then
                RaiseEvent SCLError(String.Format("Error: CID {0} does not exist.", name))
            End If
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Retrieves a CID object based on the given parameters. 
    ''' </summary>
    ''' <param name="cidName">The name of the CID.</param>
    ''' <param name="scdName">The name of the SCD if the CID is part of an SCD. Pass nothing if the CID is a standalone CID.</param>
    ''' <param name="iedType">If the IED is a template or workspace IED.</param>
    ''' <param name="templateType">If the template IED is a Basler or User IED.</param>
    ''' <param name="displayMessages">Pass true to display error messages, false to not display messages.</param>
    ''' <remarks></remarks>
    Private Function GetCID(cidName As String,
                    scdName As String,
                    Optional iedType As IEDType = SCLManager.IEDType.Workspace,
                    Optional templateType As TemplateType = SCLManager.TemplateType.User,
                    Optional displayMessages As Boolean = True) As tCID

        ' Any iedType other than Template is treated as a workspace lookup.
        Select Case iedType
            Case SCLManager.IEDType.Template

                Return GetTemplateCID(templateType, cidName, scdName)

            Case Else

                If scdName Is Nothing Then

                    Return GetWorkspaceCID(cidName)

                ElseIf _scdList.Contains(scdName) Then

                    If _scdList(scdName).CIDs.Contains(cidName) Then
                        Return _scdList(scdName).CIDs.Item(cidName)
                    Else
                        If displayMessages = True Then
                            RaiseEvent SCLError(String.Format("Error: CID {0} does not exist for SCD {1}.", cidName, scdName))
                        End If
                        Return Nothing
                    End If

                Else
                    If displayMessages = True Then
                        RaiseEvent SCLError(String.Format("Error: CID {0} does not exist for SCD {1}.", cidName, scdName))
                    End If
                    Return Nothing
                End If

        End Select

    End Function


    Private Function GetEasySCD(scd As tSCD) As EasySCD

        ' Each call builds a new EasySCD and a new list, with the CIDs in the SCD's stored
        ' order.
        Dim cidList As New List(Of EasyIED)
        Dim count As Integer = 0
        For Each cid In scd.CIDs.CID
            cidList.Add(GetEasyIED(cid))
            count = count + 1
        Next
        Return New EasySCD(scd.Name, cidList)

    End Function

#End Region


End Class
