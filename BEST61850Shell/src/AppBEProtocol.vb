' Supplies the device-specific parts of the base protocol: a log-on prompt and a table that turns
' numeric device error codes into names and descriptions. PromptForLogOn hands off to
' PromptAndRequestLogOn. That method moves itself onto the owner's UI thread when needed and shows
' a LogonView dialog. It then raises RequestLogOn so a subscriber performs the actual log-on and
' reports back through ByRef arguments. The prompt repeats for as long as the subscriber answers
' Retry. GetErrorCode builds a new ErrorCode on every call, and the setting-name and
' save-to-memory overrides do no work.
Imports Basler.DeviceLibrary
Imports Basler.TracerX
Imports System.Windows.Forms
Imports Basler.BESTCOMS.Communications.SendDataEventArgs

Friend Class AppBEProtocol
    Inherits BaseBEProtocol

    ''' <summary>
    ''' The logger name is fixed per class, so entries from this protocol can be filtered apart from
    ''' the communications logger.
    ''' </summary>
    Private log As Logger = Logger.GetLogger("BEST61850Shell.AppBEProtocol")

    ''' <summary>
    ''' Shadows hides any base event of the same name. The ByRef result and logOnState let a handler
    ''' report the outcome back to the prompt loop. The password argument comes before userName.
    ''' </summary>
    Public Shadows Event RequestLogOn(ByVal password As String, ByVal userName As String, ByRef result As DialogResult, ByVal owner As ContainerControl, ByRef logOnState As Boolean)

    ''' <summary>
    ''' The "*EMPTY*" default is a marker for "no prompt text given"; PromptAndRequestLogOn turns it
    ''' into "Log in". Caps are never enforced on this path.
    ''' </summary>
    Public Overrides Function PromptForLogOn(ByVal owner As System.Windows.Forms.ContainerControl, ByVal e As Basler.DeviceLibrary.RequestEventArgs, Optional ByVal promptText As String = "*EMPTY*") As Boolean
        Return PromptAndRequestLogOn(promptText, False, e, owner)
    End Function

    ''' <summary>
    ''' Matches PromptAndRequestLogOn's signature exactly so Control.Invoke can call that method
    ''' back on the owner's UI thread.
    ''' </summary>
    Public Delegate Function PromptAndRequestLogOnDelgate(ByVal promptText As String,
                                               ByVal enforceCaps As Boolean,
                                               ByVal e As Basler.DeviceLibrary.RequestEventArgs,
                                               ByVal owner As ContainerControl) As Boolean
    ''' <summary>
    ''' Returns the logOnState the RequestLogOn handler set on the last pass. It returns False when
    ''' the dialog is dismissed before any request is raised, or when no handler changes the state.
    ''' </summary>
    Public Function PromptAndRequestLogOn(ByVal promptText As String,
                               ByVal enforceCaps As Boolean,
                               Optional ByVal e As Basler.DeviceLibrary.RequestEventArgs = Nothing,
                               Optional ByVal owner As ContainerControl = Nothing) As Boolean


        Dim result As Boolean
        ' From a non-UI thread the method re-enters itself through owner.Invoke, which blocks
        ' until the UI thread has run it and returns the Boolean boxed, hence CBool. With no owner
        ' it runs on the calling thread.
        If owner IsNot Nothing AndAlso owner.InvokeRequired Then
            result = CBool(owner.Invoke(New PromptAndRequestLogOnDelgate(AddressOf PromptAndRequestLogOn), promptText, enforceCaps, e, owner))
        Else
            Dim logon As DialogResult = DialogResult.None
            Dim _LoggedOn As Boolean = False

            If promptText = "*EMPTY*" Then
                promptText = "Log in"
            End If
            Do
                Dim userNm As String = ""
                Dim pswd As String = ""

                ' A fresh dialog is built for each attempt and disposed on both branches below, so
                ' a Retry shows empty fields again.
                Dim Dlg As New LogonView(True, enforceCaps)
                Dlg.Text = promptText
                logon = Dlg.ShowDialog(owner)

                'Get the information
                If logon = System.Windows.Forms.DialogResult.OK Then
                    ' Leading and trailing spaces are dropped, e.g. " admin " becomes "admin",
                    ' before the values reach the handler.
                    userNm = Dlg.UserName.Trim
                    pswd = Dlg.Password.Trim
                    Dim user As New ISecurity.UserInformation
                    user.Username = userNm
                    user.Password = pswd
                    Dlg.Dispose()

                    ' Clears any earlier cancel mark, because a later Retry pass may follow a
                    ' handler that set Cancel.
                    If e IsNot Nothing Then e.Cancelled = False
                Else
                    ' Any result other than OK, such as Cancel or closing the box, leaves the loop
                    ' without raising RequestLogOn. The method then returns False, and e is marked
                    ' cancelled when one was passed.
                    Dlg.Dispose()
                    'Cancelled
                    If e Is Nothing Then
                        Exit Do
                    Else
                        e.Cancelled = True
                        Exit Do
                    End If
                End If

                'Try to Log On
                logon = DialogResult.None
                ' logon was reset to None just before this, so the loop repeats only if a handler
                ' explicitly sets Retry. With no subscriber it stays None and the loop ends.
                RaiseEvent RequestLogOn(pswd, userNm, logon, owner, _LoggedOn)
                If e IsNot Nothing Then
                    ' Only a Cancel from the handler marks the request cancelled; Retry or OK
                    ' leave e as the dialog branch set it.
                    If logon = DialogResult.Cancel Then
                        e.Cancelled = True
                    End If
                End If
            Loop While logon = DialogResult.Retry
            result = _LoggedOn
        End If
        Return result
    End Function
    ''' <summary>
    ''' Maps a device error number to a new ErrorCode, e.g. 22 gives Name "Login Failed" and
    ''' Description "Failed to login". Values outside 0 to 44, negatives included, fall to
    ''' "Unknown".
    ''' </summary>
    Public Overrides Function GetErrorCode(ByVal errorCodeValue As Integer) As Basler.DeviceLibrary.ErrorCodeCollection.ErrorCode
        Dim errorCode As New Basler.DeviceLibrary.ErrorCodeCollection.ErrorCode
        Try

            ' Code keeps the value exactly as given even when it is not in the table, so 99 yields
            ' Code 99 with Name "Unknown".
            errorCode.Code = errorCodeValue

            'select the description and name. THESE ARE DIFFERENT it seems
            'from those in the code
            Select Case errorCodeValue
                    'Description, Name

                Case 0
                    errorCode.Name = "Success"
                    errorCode.Description = "Successful operation"
                Case 1
                    errorCode.Name = "No Data"
                    errorCode.Description = "No data available in system"
                Case 2
                    errorCode.Name = "Invalid Key"
                    errorCode.Description = "Invalid key for addressing data"
                Case 3
                    errorCode.Name = "No Memory"
                    errorCode.Description = "Not enough memory to perform operation"
                Case 4
                    errorCode.Name = "Operation Not Permitted"
                    errorCode.Description = "Illegal operation"
                Case 5
                    errorCode.Name = "Out of Range"
                    errorCode.Description = "Operation on data has invalid value"
                Case 6
                    errorCode.Name = "Access Error"
                    errorCode.Description = "Data operation not possible with current access level"
                Case 7
                    errorCode.Name = "Save Error"
                    errorCode.Description = "Error when saving setings to non-volatile storage"
                Case 8
                    errorCode.Name = "Mode Zero Error"
                    errorCode.Description = "Select error response"
                Case 9
                    errorCode.Name = "Wait for Update Error"
                    errorCode.Description = "Select response when previous operate command is to be updated"
                Case 10
                    errorCode.Name = "Not Selected Error"
                    errorCode.Description = "No selection before operate command"
                Case 11
                    errorCode.Name = "Pickup Error"
                    errorCode.Description = "XXX - FIXME"
                Case 12
                    errorCode.Name = "SGC On Error"
                    errorCode.Description = "XXX - FIXME"
                Case 13
                    errorCode.Name = "Tag Blocked Error"
                    errorCode.Description = "Switch is tagged"
                ' Codes 13 and 14 share one description, so only Name tells them apart.
                Case 14
                    errorCode.Name = "Tag On Error"
                    errorCode.Description = "Switch is tagged"
                Case 15
                    errorCode.Name = "Tag Ownership Error"
                    errorCode.Description = "XXX - FIXME"
                Case 16
                    errorCode.Name = "SO Control Blocks do not match"
                    errorCode.Description = "XXX - FIXME"
                Case 17
                    errorCode.Name = "SBO Timeout"
                    errorCode.Description = "Controlled object select arm timer expired"
                Case 18
                    errorCode.Name = "Buffer Small"
                    errorCode.Description = "Buffer too small to perform operation"
                Case 19
                    errorCode.Name = "Open File Error"
                    errorCode.Description = "Unable to open file"
                Case 20
                    errorCode.Name = "Filesystem Write Failure"
                    errorCode.Description = "Failure on write into the file system"
                Case 21
                    errorCode.Name = "NVMBlocks Not Registered"
                    errorCode.Description = "XXX - FIXME"
                Case 22
                    errorCode.Name = "Login Failed"
                    errorCode.Description = "Failed to login"
                Case 23
                    errorCode.Name = "Restricted Channel"
                    errorCode.Description = "XXX - FIXME"
                Case 24
                    errorCode.Name = "Other Restricted User Online"
                    errorCode.Description = "XXX - FIXME"
                Case 25
                    errorCode.Name = "Must Login"
                    errorCode.Description = "XXX - FIXME"
                Case 26
                    errorCode.Name = "Null Pointer Error"
                    errorCode.Description = "XXX - FIXME"
                Case 27
                    errorCode.Name = "Binary Protocol General Exception"
                    errorCode.Description = "XXX - FIXME"
                Case 28
                    errorCode.Name = "Binary Protocol Invalid Command"
                    errorCode.Description = "XXX - FIXME"
                Case 29
                    errorCode.Name = "Binary Protocol Invalid Value"
                    errorCode.Description = "XXX - FIXME"
                Case 30
                    errorCode.Name = "Binary Protocol Packet Size Mismatch"
                    errorCode.Description = "XXX - FIXME"
                Case 31
                    errorCode.Name = "Binary Protocol Connection in use"
                    errorCode.Description = "XXX - FIXME"
                Case 32
                    errorCode.Name = "Binary Protocol Command Unsupported"
                    errorCode.Description = "XXX - FIXME"
                Case 33
                    errorCode.Name = "Binary Protocol Read command has no data"
                    errorCode.Description = "XXX - FIXME"
                Case 34
                    errorCode.Name = "Binary Portocol Edit command has no data"
                    errorCode.Description = "XXX - FIXME"
                Case 35
                    errorCode.Name = "No Fault Records"
                    errorCode.Description = "XXX - FIXME"
                Case 36
                    errorCode.Name = "No Selected Fault Record"
                    errorCode.Description = "XXX - FIXME"
                Case 37
                    errorCode.Name = "Invalid Fault Id"
                    errorCode.Description = "XXX - FIXME"
                Case 38
                    errorCode.Name = "Oscillographic Record does not exist"
                    errorCode.Description = "XXX - FIXME"
                Case 39
                    errorCode.Name = "Illegal Invalid Oscillographic Record Selection"
                    errorCode.Description = "XXX - FIXME"
                Case 40
                    errorCode.Name = "Invalid Style Number"
                    errorCode.Description = "XXX - FIXME"
                Case 41
                    errorCode.Name = "Saving In Progress"
                    errorCode.Description = "Past saving operation still underway."
                Case 42
                    errorCode.Name = "Type Not Supported"
                    errorCode.Description = "Type Not Supported"
                Case 43
                    errorCode.Name = "Contact Output Override Disabled"
                    errorCode.Description = "Contact Output Override Disabled"
                Case 44
                    errorCode.Name = "Local Output Control Active"
                    errorCode.Description = "Local Output Control Active"
                ' The fallback keeps the method from returning an ErrorCode with blank text for
                ' numbers the table does not list.
                Case Else
                    errorCode.Name = "Unknown"
                    errorCode.Description = "Unknown Error"
            End Select

        Catch ex As Exception
            ' If setting any property throws, the failure is logged and Nothing is returned, so
            ' callers must be ready for Nothing as well as an ErrorCode.
            log.ErrorFormat("ErrorCode object ({0}) does not exist.", errorCodeValue)
            Return Nothing
        End Try
        Return errorCode
    End Function

    ''' <summary>
    ''' Every key maps to an empty string; no lookup is done.
    ''' </summary>
    Public Overrides Function GetSettingName(ByVal key As String) As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Performs no work; the supplied data is not stored or sent.
    ''' </summary>
    Public Overrides Sub SaveDataToMemory(data() As Basler.BESTCOMS.Communications.SendDataEventArgs.DeviceData)

    End Sub
End Class
