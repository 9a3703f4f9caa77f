' Adds a device-connection flow and a save flow on top of the base communications. ConnectToDevice
' lets the user pick a device, probes it to confirm the model, initializes the base, then creates
' an AppBEProtocol bound to this object and connects. RequestSave shows a modal WaitView whose
' work callback, StartSaveProcess, asks the protocol for the edit key and then closes the view,
' while a one-second Forms timer steps the progress display. _curWaitView and _saveTimer are
' shared between RequestSave and the tick handler and are set only while a save runs. Log-on
' requests from the protocol are re-raised from this class, so UI code subscribes here.
Imports Basler.BESTCOMS.Communications
Imports Basler.DeviceLibrary
Imports Basler.Utilities
Imports Basler.TracerX

Friend Class AppCommunications
    Inherits BaseCommunications

    Private log As Logger = Logger.GetLogger("BEST61850Shell.AppCommunications")

    Public Event ConnectionError(ByVal message As String, ByVal ex As Exception)


    ''' <summary>
    ''' WithEvents wires RequestLogOn_handler to whichever protocol is assigned. Assigning a new one
    ''' through Protocol or ConnectToDevice moves the handler to the new object.
    ''' </summary>
    Private WithEvents _proto As AppBEProtocol

    'Need timer for displayed progress to update smoothly.
    'The added time want to do must be longer than the timer otherwise the timer is useless
    Private WithEvents _saveTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Holds the open wait view only for the duration of RequestSave; the tick handler checks it
    ''' for Nothing.
    ''' </summary>
    Private _curWaitView As Basler.Utilities.WaitView

    Public Property Protocol As AppBEProtocol
        Get
            Return _proto
        End Get
        Set(ByVal value As AppBEProtocol)
            _proto = value
        End Set
    End Property


    ''' <summary>
    ''' Carries the inputs to the WaitView work callback and brings its result back. result starts
    ''' False, so a request that throws is reported as a failed save.
    ''' </summary>
    Private Class StartSaveArgs
        Public Property e As RequestEventArgs
        Public Property saveArgs() As BaseBEProtocol.RequestSaveArgs
        Public Property bypassSecurity As Boolean
        Public Property showTxEvents As Boolean
        Public Property owner As Form
        Public Property result As Boolean

        Public Sub New(ByVal e As RequestEventArgs,
                       ByVal saveArgs As BaseBEProtocol.RequestSaveArgs,
                       Optional ByVal bypassSecurity As Boolean = False,
                       Optional ByVal showTxEvents As Boolean = True,
                       Optional ByVal owner As Form = Nothing)
            Me.e = e
            Me.saveArgs = saveArgs
            Me.bypassSecurity = bypassSecurity
            Me.showTxEvents = showTxEvents
            Me.owner = owner
            Me.result = False
        End Sub
    End Class

    ''' <summary>
    ''' Called by the WaitView with the state object given to Initialize. The Finally closes the
    ''' view even when the request throws, so the modal ShowDialog in RequestSave always returns.
    ''' </summary>
    Private Sub StartSaveProcess(ByVal closeFormDelegate As Basler.Utilities.WaitView.CloseFormDelegate, ByVal waitview As IStatusView, ByVal state As Object)
        Try
            Dim saveArgs As StartSaveArgs = CType(state, StartSaveArgs)
            saveArgs.result = _proto.RequestEditKey(saveArgs.e, saveArgs.saveArgs, saveArgs.bypassSecurity, saveArgs.showTxEvents, saveArgs.owner)
        Catch ex As Exception
            log.Error(ex)
        Finally
            closeFormDelegate.Invoke()
        End Try
    End Sub

    ''' <summary>
    ''' Fires every 1000 ms while a save runs and steps the progress display with
    ''' PerformProgressStep(-1), but only while a wait view is open.
    ''' </summary>
    Private Sub SaveTimer_tick(ByVal sender As Object, ByVal e As EventArgs) Handles _saveTimer.Tick
        If _curWaitView IsNot Nothing Then
            _curWaitView.PerformProgressStep(-1)
        End If
    End Sub


    Public Sub New()
        ' The base is built with ProgramData.MAX_TX_LIMIT; the temporary probe object in
        ' ConnectAndCheckDevice uses 0 instead.
        MyBase.New(ProgramData.MAX_TX_LIMIT)
    End Sub


    ''' <summary>
    ''' Returns True only when a device was chosen, its model was accepted, and initialization and
    ''' Connect raised no exception; deviceName receives the model name on success.
    ''' </summary>
    Public Function ConnectToDevice(Optional ByRef deviceName As String = "") As Boolean

        Dim result As Boolean = False
        Dim device As DeviceDirectory = Nothing

        Try
            result = ConnectAndCheckDevice(device, deviceName)
            ' Pauses one second after the probe, whether or not a device was accepted.
            System.Threading.Thread.Sleep(1000)

            If result Then
                ' The base is initialized with the device's default method before the protocol is
                ' created and given this object, and Connect runs last.
                Initialize(device.DefaultConnectMethod, device)

                _proto = New AppBEProtocol()
                _proto.Initialize(Me)
                Connect()
            End If 'Disconnect() performed in OnDialogClose in Shell_Loaded
        Catch ex As Exception
            ' Any failure is reported through ConnectionError, then Disconnect runs and False is
            ' returned.
            RaiseEvent ConnectionError("Error Connecting To Device", ex)
            Disconnect()
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Accepts only the first entry of ProgramData.DEVICES. Failures show a message box and return
    ''' False, and model is left unchanged.
    ''' </summary>
    Private Function ConnectAndCheckDevice(ByRef selectedDevice As DeviceDirectory, ByRef model As String) As Boolean
        Dim result As Boolean = True

        Dim connector As New NewConnectionSelector(Application.ProductName)
        Dim reqDevs As New AvailableDevices
        reqDevs.Add(ProgramData.DEVICES(0))
        ' Nothing comes back when no device is chosen, which ends the check with False and no
        ' message.
        selectedDevice = connector.GetSelectedDevice(Basler.BESTCOMS.Communications.IConnection.ConnectionMethod.CDCEthernet, reqDevs, ProgramData.CommSettings, "Device Connection", "*EMPTY*", True, Nothing)
        connector = Nothing

        If selectedDevice IsNot Nothing Then
            Dim com As New BaseCommunications(0)
            com.DeviceInfo.SetDescription(selectedDevice.Description)

            Dim conn As QuickConnector = New QuickConnector(selectedDevice, selectedDevice.DefaultConnectMethod)
            ' An empty model name from the probe is treated as the device not answering.
            If conn.ModelName <> "" Then
                If reqDevs.Contains(conn.ModelName) Then
                    model = conn.ModelName
                    result = True
                Else
                    MessageBox.Show(String.Format("{0} is unable to connect to this device ({1}).  Please contact Basler Electric for more information regarding this error.", Application.ProductName, conn.ModelName), "Device Not Valid", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    result = False
                End If
            Else
                MessageBox.Show("Connection failed device may not be present.", "Connection Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If
        Else
            result = False
        End If

        Return result
    End Function


    ''' <summary>
    ''' Returns false on cancel or if the key increment is rejected.
    ''' If the key is incremented, canceled is not set to false and 
    ''' the function returns false.
    ''' </summary>
    ''' <param name="key">Save key
    ''' e.g. 'S00', 'S02', etc.
    ''' </param>
    ''' <param name="e">Key increment or cancel not performed if
    ''' set to Nothing by event handler.</param>
    ''' <param name="canceled">Cancel was selected in a logout or the 
    ''' "RequestSaveEvent" was set to Nothing causing an instance of 
    ''' <see cref="Basler.DeviceLibrary.RequestEventArgs"/>
    ''' </param>
    ''' <returns>True on successful save, false otherwise</returns>
    Public Function RequestSave(ByVal key As String,
                                ByVal e As RequestEventArgs,
                                Optional ByRef canceled As Boolean = False,
                                Optional ByVal bypassSecurity As Boolean = False,
                                Optional ByVal showTxEvents As Boolean = True,
                                Optional ByVal waitTimeMs As Integer = 3000,
                                Optional ByVal owner As Form = Nothing) As Boolean

        ' canceled is reset to False here and is not changed again within this method.
        canceled = False
        Dim result As Boolean = False
        ' Using disposes the wait view even if an exception escapes the Try.
        Using WaitView As New Basler.Utilities.WaitView(owner)
            Try

                _curWaitView = WaitView
                Dim req As New RequestParameters("RequestSave", New Basler.BESTCOMS.Communications.SendDataEventArgs.DeviceData("1", key, 2), waitTimeMs, showTxEvents)
                ' Reads e.DeviceDescription, so a Nothing e throws here; the Catch below logs it
                ' and the method returns False.
                log.Verbose(String.Format("Data Saved in {0}.", e.DeviceDescription))

                e.Request = req
                Dim saveArgs As New BaseBEProtocol.RequestSaveArgs
                Dim startArgs As New StartSaveArgs(e, saveArgs, bypassSecurity, showTxEvents, owner)
                ' The fifth argument is the wait time in milliseconds divided by 2000 and rounded
                ' by CInt. The default 3000 gives 1.5, which rounds to even 2, and 5000 gives 2.5,
                ' which also rounds to 2.
                WaitView.Initialize("Saving", "Saving In Progress.....", "*EMPTY*", True, CInt(waitTimeMs / 2000), 1, True, AddressOf StartSaveProcess, startArgs, False)
                ' The timer starts before ShowDialog so its ticks are processed by the modal
                ' dialog's message loop.
                _saveTimer = New System.Windows.Forms.Timer With {.Interval = 1000}
                _saveTimer.Start()
                WaitView.ShowDialog(owner)

                ' Read only after the dialog closes, which happens once StartSaveProcess has
                ' stored its result and run its Finally.
                result = startArgs.result

                _saveTimer.Stop()
                _saveTimer = Nothing


            Catch ex As Exception
                log.Error(ex)
                result = False
            End Try
            ' Cleared so any later timer tick finds no view to update.
            _curWaitView = Nothing
            'Should be immediately freed by VS in the LockWindowUpdate function in Basler.WaitView
        End Using
        Return result
    End Function

    ''' <summary>
    ''' This handler doesn't seem like it should be 
    ''' required. However, the IDE yells otherwise.
    ''' </summary>
    Public Overridable Function RequestLogOn_handler(ByVal password As String, ByVal userName As String, ByRef result As System.Windows.Forms.DialogResult, ByVal owner As System.Windows.Forms.ContainerControl, ByRef logOnState As Boolean) As Boolean Handles _proto.RequestLogOn
        ' Forwards the ByRef arguments unchanged, so the subscriber's result and logOnState reach
        ' the protocol's prompt loop. The function's own return value is not used by the event.
        RaiseEvent RequestLogOn(password, userName, result, owner, logOnState)
    End Function
    ''' <summary>
    ''' Subscribers here act for the protocol's RequestLogOn; this is where the real log-on is done
    ''' and the result is reported.
    ''' </summary>
    Public Event RequestLogOn(ByVal password As String, ByVal userName As String, ByRef result As System.Windows.Forms.DialogResult, ByVal owner As System.Windows.Forms.ContainerControl, ByRef logOnState As Boolean)

End Class
