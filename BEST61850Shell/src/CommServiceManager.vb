' Wraps one communications object for a connected device and exposes connect and disconnect, log
' on and log off, access-level queries, key reads and writes, file transfer and save as calls that
' return a Boolean or the data read. Almost every call builds a RequestParameters, wraps it in a
' RequestEventArgs, and hands it to the protocol object. Success generally needs both the protocol
' call returning True and the response carrying no error flag. The login, port-access, save and
' logout keys come from the key set stored by Connect, so Connect must run before those calls.
' Events from the communications object are re-raised unchanged through this class's own events,
' and the last access level read from the device is cached for CheckAccessLevel and
' GetAccessLevel.
Imports Basler.BESTCOMS.Communications
Imports Basler.BEST61850.Interfaces
Imports Basler.DeviceLibrary
Imports Basler.TracerX
Imports Basler.Utilities

Friend Class CommServiceManager

#Region "DECLARATIONS"
#Region "Events"
    ''' <summary>
    ''' Connection has been established event 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Event DeviceConnected()

    ''' <summary>
    ''' Disconnection event
    ''' </summary>
    ''' <remarks></remarks>
    Friend Event DeviceDisconnected()

    ''' <summary>
    ''' Error event
    ''' </summary>
    ''' <param name="errorDescription"></param>
    ''' <remarks></remarks>
    Friend Event DeviceError(ByVal errorDescription As String)

    ''' <summary>
    ''' Connection Error event
    ''' </summary>
    ''' <param name="message"></param>
    ''' <remarks></remarks>
    Public Event ConnectionError(ByVal message As String, ByVal ex As Exception)

    ''' <summary>
    ''' Add event to Log
    ''' </summary>
    ''' <param name="message"></param>
    ''' <remarks></remarks>
    Public Event AddEventToLog(ByVal message As String)
#End Region

    ''' <summary>
    ''' WithEvents binds the Handles clauses below to whichever instance is assigned, so replacing
    ''' it in Disconnect moves every handler, including RequestLogOn, onto the new object.
    ''' </summary>
    Private WithEvents _comm As AppCommunications
    ''' <summary>
    ''' Copied into every RequestEventArgs built by GetNewRequestArgs and into the bulk read and
    ''' write requests.
    ''' </summary>
    Private _showTxEvents As Boolean = False
    ''' <summary>
    ''' Passed unchanged as the transfer limit to both SendFile and ReadFile.
    ''' </summary>
    Private _maxTxLimit As Integer
    ''' <summary>
    ''' Holds the access level last stored by RequestPortAccess, despite the name; it keeps its
    ''' default value until that method first runs.
    ''' </summary>
    Private _port As ISecurity.AccessLevels
    ''' <summary>
    ''' Stays Nothing until Connect runs; the log on, log off, save and port-access paths read their
    ''' keys from it.
    ''' </summary>
    Private _commonKeys As CommunicationCommonKeys
#End Region

    ''' <summary>
    ''' Logger for this class.
    ''' </summary>
    ''' <remarks></remarks>
    Private log As Basler.TracerX.Logger = Basler.TracerX.Logger.GetLogger("BEST61850Shell.CommServiceManager")

#Region "Properties"

    ''' <summary>
    ''' Are we open?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property IsOpen() As Boolean
        Get
            ' Only Destroy leaves _comm as Nothing, because Disconnect replaces it with a fresh
            ' instance.
            If _comm Is Nothing Then
                Return False
            End If

            Return _comm.IsCommsOpen
        End Get
    End Property

#End Region

#Region "CONSTRUCTOR"
    ''' <summary>
    ''' New
    ''' </summary>
    ''' <remarks></remarks>
    Sub New(ByVal maxTxLimit As Integer, Optional ByVal showTxEvents As Boolean = False)
        _maxTxLimit = maxTxLimit
        _showTxEvents = showTxEvents
        ' The communications object exists from construction, so IsOpen and the event handlers
        ' have a target before any connection is made.
        _comm = New AppCommunications()
    End Sub
#End Region


#Region "Public Functions"

#Region "File Transfer"
    ''' <summary>
    ''' Upload the contents of a buffer to the device on the specified key.
    ''' </summary>
    Public Overloads Function UploadFile(ByVal key As String, ByVal buffer As Byte(), Optional ByVal owner As Form = Nothing) As Boolean
        ' Returns False without touching the device when comms are closed; any exception is logged
        ' and also turned into False.
        Dim returnValue As Boolean = False

        Try
            If IsCommsOpen() = True Then
                Dim waitView As WaitView = New WaitView(owner)
                Dim args As RequestEventArgs = GetNewRequestArgs()
                ' A new WaitView tied to owner is created for each call and handed to the protocol
                ' together with owner.
                If _comm.Protocol.SendFile(args, key, buffer, False, _maxTxLimit, "*EMPTY*", "*EMPTY*", waitView, owner, False, False) = True AndAlso args.Request.ResponseHadError = False Then
                    returnValue = True
                End If
            End If
        Catch ex As Exception
            log.Error(ex)
            returnValue = False
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Download the specified key's contents and put them in the specified buffer.
    ''' </summary>
    Public Overloads Function DownloadFile(ByVal key As String, ByRef buffer As Byte(), Optional ByVal owner As Form = Nothing) As Boolean
        ' The buffer is passed ByRef so the protocol's ReadFile can fill it; the result follows
        ' the same closed-comms and exception rules as UploadFile.
        Dim returnValue As Boolean = False

        Try
            If IsCommsOpen() = True Then
                Dim waitView As WaitView = New WaitView(owner)
                Dim args As RequestEventArgs = GetNewRequestArgs()
                If _comm.Protocol.ReadFile(args, key, buffer, False, _maxTxLimit, "*EMPTY*", "*EMPTY*", waitView, owner, True) = True AndAlso args.Request.ResponseHadError = False Then
                    returnValue = True
                End If
            End If
        Catch ex As Exception
            log.Error(ex)
            returnValue = False
        End Try
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' Get a new request argument object
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewRequestArgs(Optional ByVal request As RequestParameters = Nothing) As RequestEventArgs
        ' The device description is read from the communications object at call time. The
        ' file-transfer and Save paths call this without a request, so their args carry Nothing
        ' for it.
        Return New RequestEventArgs(request, _showTxEvents, _comm.DeviceDescription)
    End Function

    ''' <summary>
    ''' Logon to the connected device.
    ''' </summary>
    ''' <param name="password"></param>
    ''' <param name="userName"></param>
    ''' <param name="result"></param>
    ''' <param name="owner"></param>
    ''' <param name="logOnState"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RequestLogOn(ByVal password As String, Optional ByVal userName As String = "", Optional ByRef result As DialogResult = Nothing, Optional ByVal owner As ContainerControl = Nothing, Optional ByRef logOnState As Boolean = False) As Boolean Handles _comm.RequestLogOn
        ' Also runs when the communications object raises RequestLogOn. Overall success needs the
        ' login edit to be accepted with no response error and a fresh port-access read to
        ' succeed. Port access is requested even after a failed login, so _port is refreshed in
        ' both cases, and logOnState mirrors the returned value.
        Dim success As Boolean = True

        Try
            ' The login text comes from CreateLoginString and is sent to the Login key with a
            ' 10000 ms wait.
            Dim deviceData As New SendDataEventArgs.DeviceData(CreateLoginString(password, userName), _commonKeys.Login, _commonKeys.Login_Logout_DataType)
            Dim request As New RequestParameters("Requesting Log In", deviceData, 10000, True)
            Dim args As RequestEventArgs = GetNewRequestArgs(request)
            Dim writeSaveArgs As New BaseBEProtocol.RequestSaveArgs(False, False, False, False)
            success = _comm.Protocol.RequestEditKey(args, writeSaveArgs, False, True, Nothing) AndAlso args.Request.ResponseHadError = False
            ' Error codes are checked whatever the outcome; result changes only when the device
            ' reported a code that HandleLoginErrorCodes recognises.
            HandleLoginErrorCodes(args, result, owner)
            Dim portAccessSuccess As Boolean = RequestPortAccess("*EMPTY*", True)
            success = success And portAccessSuccess

        Catch ex As Exception
            log.Error(ex)
            success = False
        End Try

        logOnState = success
        Return success
    End Function

    ''' <summary>
    ''' Handles various error codes
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="result">Indicates whether the user should retry or cancel</param>
    ''' <param name="owner"></param>
    ''' <remarks></remarks>
    Public Sub HandleLoginErrorCodes(ByVal e As RequestEventArgs, ByRef result As DialogResult, ByVal owner As ContainerControl)
        ' Codes are compared trimmed and upper-cased. The first LOGIN FAILED shows a retry prompt
        ' and exits, skipping any remaining codes.
        If e.Diagnostics.DeviceErrorCount > 0 Then
            For Each Code As ErrorCodeCollection.ErrorCode In e.Diagnostics.DeviceErrorCodes
                Select Case Code.Name.Trim.ToUpper()
                    Case Is = "LOGIN FAILED"
                        Dim headerMessage As String = "Invalid Username or Password."
                        Dim bodyMessage As String = "The provided credentials were insufficient for the requested access level."
                        Dim questionMessage As String = "Would you like to retry?"
                        Dim combinedMessage As String = String.Format("{0}  {1}", bodyMessage, questionMessage)
                        Dim retryQuestionBoxResult As DialogResult = CustomMessageBoxController.ShowMessage(owner, combinedMessage, "", headerMessage, _
                                                                                            MessageBoxButtons.RetryCancel, MessageBoxIcon.Asterisk, False, True)
                        If retryQuestionBoxResult = System.Windows.Forms.DialogResult.Retry Then
                            result = DialogResult.Retry
                            Exit Sub
                        Else 'cancel
                            result = DialogResult.Cancel
                            Exit Sub
                        End If

                    ' Sets Cancel but keeps looping, so a later LOGIN FAILED in the same
                    ' collection can replace the result with the user's retry choice.
                    Case Is = "OTHER RESTRICTED USER ONLINE"
                        Dim headerMessage As String = "Write Access Not Allowed"
                        Dim bodyMessage As String = "Another user on another port already has write access permission."
                        Dim questionMessage As String = "Please try again in a few minutes."
                        Dim combinedMessage As String = String.Format("{0}  {1}", bodyMessage, questionMessage)
                        Dim writeAccessNotAllowed As DialogResult = CustomMessageBoxController.ShowMessage(owner, combinedMessage, "", headerMessage, _
                                                                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation, False, True)
                        result = DialogResult.Cancel
                End Select
            Next Code
        End If

    End Sub

    ''' <summary>
    ''' should the caps lock be enforced
    ''' </summary>
    ''' <param name="level"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckAccessLevel(ByVal level As ISecurity.AccessLevels, ByVal enforceCaps As Boolean) As Boolean
        ' First refreshes the level from the device, and no prompt appears when that level is
        ' already high enough. The test relies on the enum's numeric order, with higher values
        ' meaning more access.
        If Me.GetAccessLevel(True) >= level Then
            Return True
        End If

        ' The prompt's return value is not used; the decision after it rests only on _port as it
        ' stands once the prompt finishes.
        _comm.Protocol.PromptAndRequestLogOn("Login", enforceCaps, Nothing, Nothing)

        If _port >= level Then
            Return True
        End If

        Return False
    End Function

    Public Function Logon(ByVal enforceCaps As Boolean) As Boolean
        ' Returns the prompt's result directly, without checking or refreshing the access level.
        Return _comm.Protocol.PromptAndRequestLogOn("Login", enforceCaps, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' get the access level
    ''' </summary>
    ''' <param name="useRequestPortAccess"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAccessLevel(Optional ByVal useRequestPortAccess As Boolean = True) As ISecurity.AccessLevels
        ' With False, no device traffic happens and the cached value from the last
        ' RequestPortAccess is returned.
        If useRequestPortAccess Then
            RequestPortAccess("*EMPTY*", True)
        End If
        Return _port
    End Function


    ''' <summary>
    ''' Request port access
    ''' </summary>
    ''' <param name="deviceDesc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RequestPortAccess(Optional ByVal deviceDesc As String = "*EMPTY*", Optional ByVal bypassIsAppConnected As Boolean = False) As Boolean
        ' The string "*EMPTY*" acts as the default marker and becomes the description "Device".
        If deviceDesc = "*EMPTY*" Then
            deviceDesc = "Device"
        End If

        ' The bypass flag lets the read go out even when comms report closed; RequestLogOn and
        ' GetAccessLevel always set it. When comms are closed and there is no bypass, the method
        ' returns True and leaves _port unchanged.
        If IsCommsOpen() OrElse bypassIsAppConnected Then
            Return RequestPortAccess(_commonKeys.PortAccess, _commonKeys.PortAccess_DataType, deviceDesc)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Read the PortAccess key from the device.
    ''' </summary>
    ''' <returns>
    ''' True for success; False otherwise.
    ''' </returns>
    Public Overridable Function RequestPortAccess(ByVal portAccessKey As String, ByVal portAccessType As DeviceDataType, ByVal deviceDesc As String) As Boolean
        Dim port As ISecurity.AccessLevels
        ' A single-key read with an empty placeholder value and a 10000 ms wait, with transmit
        ' events always shown.
        Dim data As New RequestParameters("RequestPortAccess", New SendDataEventArgs.DeviceData(String.Empty, portAccessKey, portAccessType), 10000, True)
        Dim args As New RequestEventArgs(data, True, deviceDesc)
        Dim result As Boolean = _comm.Protocol.RequestReadKey(args, False, True)
        If result = True Then
            'get the data
            port = CType(CInt(data.GetKVP(0).Value), ISecurity.AccessLevels)
            _port = port
            Return result
        Else
            RaiseEvent AddEventToLog("Device Access Not Granted; Unable to Retrieve Access Level Status!")
            ' On a failed read, the cached level becomes the enum member whose numeric value is 1,
            ' and the log event is raised.
            _port = CType(1, ISecurity.AccessLevels)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Save
    ''' </summary>
    ''' <param name="waitTime"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(Optional ByVal waitTime As Integer = 5000, Optional ByVal owner As System.Windows.Forms.Form = Nothing) As Boolean
        Dim args As RequestEventArgs = GetNewRequestArgs()
        ' Writes to the Save key taken from the connected key set; the default wait is 5000 ms.
        Return _comm.RequestSave(_commonKeys.Save, args, False, False, True, waitTime, owner)
    End Function

    ''' <summary>
    ''' After this call _comm is Nothing. IsOpen reports False, and calls that dereference _comm
    ''' directly, such as GetNewRequestArgs, Save or Logout, need a new manager.
    ''' </summary>
    Friend Sub Destroy()
        _comm.Disconnect()
        _comm = Nothing
    End Sub

    Friend Function Connect(ByVal commonKeys As CommunicationCommonKeys) As Boolean
        ' The keys are stored before the attempt, so they stay set even when the connection fails.
        _commonKeys = commonKeys
        Return _comm.ConnectToDevice("")
    End Function

    Friend Function Connect(ByVal getcommKeys As GetCommunicationCommonKeys) As Boolean
        Dim deviceConfig As String = ""
        ' Keys are derived from deviceConfig only after a successful connection; on failure any
        ' earlier key set is kept.
        If _comm.ConnectToDevice(deviceConfig) Then
            _commonKeys = getcommKeys(deviceConfig)
            Return True
        End If
        Return False
    End Function

    Friend Sub Logout()
        ' Sends "1" to the Logout key with a 2500 ms wait. The result is ignored and comms state
        ' is not checked first.
        Dim request As New RequestParameters("RequestLogOff", New SendDataEventArgs.DeviceData("1", _commonKeys.Logout, _commonKeys.Login_Logout_DataType), 2500, True)
        Dim args As New RequestEventArgs(request, True, "*EMPTY*")
        Dim writeSaveArgs As New BaseBEProtocol.RequestSaveArgs(False, False, False, False)
        _comm.Protocol.RequestEditKey(args, writeSaveArgs, False, True, Nothing)
    End Sub
    
    Friend Sub Disconnect()
        _comm.Disconnect()
        _comm = Nothing
        ' Unlike Destroy, this installs a fresh communications object, so the same manager can
        ' connect again.
        _comm = New AppCommunications()
    End Sub

    ''' <summary>
    ''' Builds three parallel lists with one entry per key; a supplied keyTypes must have at least
    ''' as many entries as keys. Returns Nothing when comms are closed, the read fails, the response
    ''' has an error, or an exception is logged.
    ''' </summary>
    Friend Function ReadDataFromDevice(ByVal keys As List(Of String), ByVal requestDesc As String, Optional ByVal keyTypes As List(Of DeviceDataType) = Nothing, Optional ByVal waitTimeMs As Integer = ProgramData.READ_TIMEOUT_MS) As SendDataEventArgs.DeviceData()
        Try
            Dim types As New ArrayList
            Dim values As New ArrayList
            Dim validKeys As New ArrayList

            For i As Integer = 0 To keys.Count - 1
                validKeys.Add(keys(i))
                If keyTypes Is Nothing Then
                    ' Without keyTypes, every key gets one fixed default type.
                    types.Add(CType(8, DeviceDataType))
                Else
                    types.Add(keyTypes(i))
                End If
                ' Empty placeholders are overwritten by the read, and the filled pairs are
                ' returned from the same request object wrapped in args.
                values.Add("")
            Next i

            If IsCommsOpen() = True Then
                Dim request As New RequestParameters(requestDesc, validKeys, values, types, waitTimeMs, _showTxEvents)
                Dim args As RequestEventArgs = GetNewRequestArgs(request)
                If _comm.Protocol.RequestReadKey(args, False, True) = True Then
                    If args.Request.ResponseHadError = True Then
                        Return Nothing
                    Else
                        Return request.KVPairs
                    End If
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            log.Error(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' values is indexed alongside keys, so it needs at least keys.Count entries. True is returned
    ''' only when comms are open, the edit is accepted, and the response carries no error.
    ''' </summary>
    Friend Function SendDataToDevice(ByVal keys As List(Of String), ByVal values As List(Of String), ByVal requestDesc As String, Optional ByVal keyTypes As List(Of DeviceDataType) = Nothing, Optional ByVal waitTimeMs As Integer = 5000) As Boolean
        Dim returnValue As Boolean = False

        Try
            Dim types As New ArrayList
            Dim listOfValues As New ArrayList
            Dim validKeys As New ArrayList

            For i As Integer = 0 To keys.Count - 1
                validKeys.Add(keys(i))
                If keyTypes Is Nothing Then
                    types.Add(CType(8, DeviceDataType))
                Else
                    types.Add(keyTypes(i))
                End If
                listOfValues.Add(values(i))
            Next i

            If IsCommsOpen() Then
                Dim request As RequestParameters = New RequestParameters(requestDesc, validKeys, listOfValues, types, waitTimeMs, _showTxEvents)
                Dim args As RequestEventArgs = GetNewRequestArgs(request)
                Dim writeSaveArgs As New BaseBEProtocol.RequestSaveArgs(False, False, False, False)
                ' The transmit-events setting goes into the flag position where RequestLogOn
                ' passes True.
                If _comm.Protocol.RequestEditKey(args, writeSaveArgs, False, _showTxEvents, Nothing) = True Then
                    If args.Request.ResponseHadError = False Then
                        returnValue = True
                    End If
                End If
            End If
        Catch ex As Exception
            log.Error(ex)
            returnValue = False
        End Try

        Return returnValue
    End Function

#End Region


#Region "Private Functions"

    ''' <summary>
    ''' Same check as IsOpen; it guards every request path against the Nothing left by Destroy.
    ''' </summary>
    Private Function IsCommsOpen() As Boolean
        If _comm Is Nothing Then
            Return False
        End If
        Return _comm.IsCommsOpen
    End Function

#End Region

#Region "Handle Events"
    ''' <summary>
    ''' Forwards log text from the communications object to this class's listeners unchanged.
    ''' </summary>
    Private Sub CommMessage_Handler(ByVal message As String) Handles _comm.AddEventToLog
        RaiseEvent AddEventToLog(message)
    End Sub

    Private Sub DeviceConnected_Handler() Handles _comm.DeviceConnected
        RaiseEvent DeviceConnected()
    End Sub

    Private Sub DeviceDisconnected_Handler() Handles _comm.DeviceDisconnected
        RaiseEvent DeviceDisconnected()
    End Sub

    Private Sub DeviceError_Handler(ByVal e As ErrorEventArgs) Handles _comm.OnError
        ' Only the description is passed on; the rest of the error arguments are dropped.
        RaiseEvent DeviceError(e.Description)
    End Sub

    Private Sub ConnectionError_Handler(ByVal message As String, ByVal ex As Exception) Handles _comm.ConnectionError
        RaiseEvent ConnectionError(message, ex)

    End Sub

#End Region

#Region "Helpers"
    ''' <summary>
    ''' An empty or Nothing user name sends the password alone. Otherwise the user name and password
    ''' are joined with a bar, so "admin" and "abc" give "admin|abc".
    ''' </summary>
    Private Function CreateLoginString(ByVal password As String, Optional ByVal userName As String = "") As String
        If userName = String.Empty Then
            Return password
        Else
            Return String.Format("{0}|{1}", userName, password)
        End If
    End Function

#End Region

End Class
