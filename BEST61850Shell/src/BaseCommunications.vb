Imports Basler.TracerX
Imports Basler.BESTCOMS.Communications
Imports Basler.DeviceLibrary
Imports System.ComponentModel

''' <summary>
''' Wraps one IConnection, mirrors its events to callers and tracks the link state in CommMetrics.
''' Initialize must run before Connect, Disconnect or ResetDeviceComms do anything.
''' </summary>
Friend Class BaseCommunications

    Implements ICommunications
    Implements IBEProtocolService

#Region "Class Variables/Constants"

    Private log As Logger = Logger.GetLogger("BEST61850Shell.BaseCommunications")

#End Region

#Region "Events"

    Public Event EventOccurredForTesting As ICommunications.EventOccurredForTestingEventHandler Implements ICommunications.EventOccurredForTesting

    ''' <summary>
    ''' sent when we want to put an entry in the event log
    ''' </summary>
    ''' <param name="message">text to show</param>
    Public Event AddEventToLog(ByVal message As String)

    Public Event DeviceConnected(ByVal e As ConnectedEventArgs) Implements ICommunications.DeviceConnected

    Public Event DeviceDisconnected(ByVal e As Basler.BESTCOMS.Communications.DisconnectedEventArgs) Implements ICommunications.DeviceDisconnected

    Public Event OnError(ByVal e As ErrorEventArgs) Implements ICommunications.OnError

    Public Event RequestDisconnect(ByVal sender As Object, ByVal e As System.EventArgs) Implements ICommunications.RequestDisconnect

    Public Event LowLevelReceiveTimeOut() Implements ICommunications.LowLevelReceiveTimeOut

    Public Event StartConnectionTimer() Implements ICommunications.StartConnectionTimer

    Public Event DataReceived(ByVal length As Int32) Implements ICommunications.DataReceived

    Public Event AccessRequested(ByVal e As System.ComponentModel.CancelEventArgs) Implements ICommunications.AccessRequested

#End Region

#Region "Class Variables"

    Protected WithEvents _connection As IConnection
    Protected _deviceInfo As New DeviceInfo
    Protected _connectMethod As IConnection.ConnectionMethod
    Protected _commMetrics As New Basler.BESTCOMS.Communications.CommMetrics
    Protected _commonKeys As ICommonKeys
    Protected _appMaxTxLimit As Integer
    Protected _showRxBuffer As Boolean = False
    Protected _showRxBufferAsHex As Boolean = False
    Protected _allowModemToReset As Boolean = False

#End Region

#Region "Public Properties - ICommProperties"

    Public ReadOnly Property Connection() As IConnection Implements ICommunications.Connection
        Get
            Return _connection
        End Get
    End Property

    Public ReadOnly Property DeviceInfo As DeviceInfo Implements ICommunications.DeviceInfo
        Get
            Return _deviceInfo
        End Get
    End Property

    Public Property ShowRxBufferAsHex As Boolean Implements ICommunications.ShowRxBufferAsHex
        Get
            Return _showRxBufferAsHex
        End Get
        Set(ByVal Value As Boolean)
            _showRxBufferAsHex = Value
        End Set
    End Property

    Public ReadOnly Property ConnectMethod As IConnection.ConnectionMethod Implements ICommunications.ConnectMethod
        Get
            Return _connectMethod
        End Get
    End Property

    Public ReadOnly Property Metrics() As CommMetrics
        Get
            Return _commMetrics
        End Get
    End Property

    Public ReadOnly Property CommonKeys As ICommonKeys Implements ICommunications.CommonKeys
        Get
            Return _commonKeys
        End Get
    End Property

    Public Property AllowModemToReset As Boolean Implements ICommunications.AllowModemToReset
        Get
            Return _allowModemToReset
        End Get
        Set(ByVal value As Boolean)
            _allowModemToReset = value
        End Set
    End Property

#End Region

#Region "Public Methods - ICommunications"

    ''' <summary>
    ''' Handling initialization of communication
    ''' </summary>
    ''' <param name="connectMethod">How is the communication interface connected (TCP, Modem, serial)</param>
    ''' <remarks></remarks>
    Public Sub Initialize(ByVal connectMethod As IConnection.ConnectionMethod, ByVal deviceParams As DeviceDirectory) Implements ICommunications.Initialize
        InitEventHandlers()
        Try
            _commMetrics.State = CommMetrics.CommState.eCommStateInitializing
            _connectMethod = connectMethod

            ' Assigning through the WithEvents field moves the Handles bindings below onto the new
            ' Comm, so events from any earlier connection no longer reach this class.
            _connection = New Comm(connectMethod, deviceParams)
            _commMetrics.Reset()

            If _connection IsNot Nothing Then
                ' CUShort throws OverflowException when the limit is below 0 or above 65535. The
                ' Catch below then leaves the state Closed. A limit of 0 turns the max test off.
                _connection.Initialize(_commMetrics, CUShort(_appMaxTxLimit), False)
            End If

            _commMetrics.State = CommMetrics.CommState.eCommStateOpen
        Catch ex As Exception
            'updated catch command to generate a message to the Event Log if an error occurs
            RaiseEvent AddEventToLog(String.Format("Error initializing {0} connection!", connectMethod.ToString))
            log.Error(ex)
            ' If the Comm constructor throws, _connection keeps its earlier value. If Initialize
            ' throws, _connection holds the new Comm and the state is still Closed.
            _commMetrics.State = CommMetrics.CommState.eCommStateClosed
        End Try
    End Sub

    ''' <summary>
    ''' (interface impelementation) Sets device info object from new connection plugin
    ''' </summary>
    ''' <param name="info">New device info object</param>
    ''' <returns>True if the dev info is okay for the connection, false if not</returns>
    ''' <remarks></remarks>
    Public Function SetDeviceInfo(ByVal info As DeviceInfo) As Boolean Implements ICommunications.SetDeviceInfo
        _deviceInfo = info
        Return True
    End Function

    Public Sub Connect() Implements ICommunications.Connect
        If _connection IsNot Nothing Then
            ' The state is set before the call, so a connect event raised during Connect can still
            ' override it with its own state.
            _commMetrics.State = CommMetrics.CommState.eCommStateConnecting
            _connection.Connect()
        End If
    End Sub

    Public Sub Disconnect() Implements ICommunications.Disconnect
        ' Disconnect only acts when the link is open. Otherwise neither the state nor the
        ' connection is touched.
        If _connection IsNot Nothing AndAlso _
           _connection.IsOpen Then
            _commMetrics.State = CommMetrics.CommState.eCommStateDisconnecting
            _connection.Disconnect()
        End If
    End Sub

    Public ReadOnly Property ActivateKey As String Implements ICommunications.ActivateKey
        Get
            ' With the constructor that takes only appMaxTxLimit, _commonKeys is Nothing and this
            ' read throws NullReferenceException. The same applies to SaveKey.
            Return _commonKeys.Activate
        End Get
    End Property

    Public ReadOnly Property SaveKey As String Implements ICommunications.SaveKey
        Get
            Return _commonKeys.Save
        End Get
    End Property

    Public ReadOnly Property IsCommsOpen As Boolean Implements ICommunications.IsCommsOpen
        Get
            ' Passing Me applies the same null and open checks that outside callers get from the
            ' shared method.
            Return IsValidComms(Me)
        End Get
    End Property

    Public ReadOnly Property DeviceDescription As String Implements ICommunications.DeviceDescription
        Get
            Dim retValue As String

            ' SetDeviceInfo stores whatever it is given, including Nothing. In that case the
            ' description is an empty string.
            If (_deviceInfo Is Nothing) _
              Then
                retValue = String.Empty
            Else
                retValue = _deviceInfo.Description
            End If

            Return retValue
        End Get
    End Property

    Public ReadOnly Property AppMaxTxLimit As Integer Implements ICommunications.AppMaxTxLimit
        Get
            Return _appMaxTxLimit
        End Get
    End Property

    Public Sub ResetDeviceComms() Implements ICommunications.ResetDeviceComms
        If _connection IsNot Nothing Then
            ' Reinitializing stays in place until one of the connection event handlers below sets
            ' another state.
            _commMetrics.State = CommMetrics.CommState.eCommStateReinitializing
            _connection.ResetDevice()
        End If
    End Sub

#End Region

#Region "Public Shared Methods"

    ''' <summary>
    ''' Returns true if comms is opened else it returns false.
    ''' </summary>
    ''' <param name="comm">Comms object to query.</param>
    ''' <returns>Boolean true if open.</returns>
    Public Shared Function IsValidComms(ByVal comm As ICommunications) As Boolean
        Dim isValid As Boolean
        ' AndAlso stops at the first Nothing, so IsOpen is read only when both comm and Connection
        ' exist.
        If (comm IsNot Nothing AndAlso comm.Connection IsNot Nothing AndAlso comm.Connection.IsOpen) Then
            isValid = True
        Else
            isValid = False
        End If
        Return isValid
    End Function

#End Region

#Region "Public Constructors"

    Public Sub New(ByVal commonKeys As ICommonKeys, ByVal appMaxTxLimit As Integer)
        _commonKeys = commonKeys
        _appMaxTxLimit = appMaxTxLimit
    End Sub

    ''' <summary>
    ''' Constructor for use by BestTestSets dlls to create PortTypeConnectionModule implementations
    ''' </summary>
    ''' <param name="appMaxTxLimit">Max numbber of bytes to send in any message.  0 (zero) turns this feature off (no max test)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal appMaxTxLimit As Integer)
        ' Leaves the command keys unset, so ActivateKey and SaveKey cannot be used on objects
        ' built here.
        _commonKeys = Nothing
        _appMaxTxLimit = appMaxTxLimit
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub InitEventHandlers()
        ' empty for now ...
    End Sub

    ''' <summary>
    ''' Occures when the device has been connected for the communuication channel.
    ''' </summary>
    ''' <param name="e">Connected event arguments</param>
    ''' <remarks>This event is only raised once per connection</remarks>
    Private Sub _connection_DeviceConnected(ByVal e As ConnectedEventArgs) Handles _connection.OnConnected
        ' Subscribers are notified before the state becomes Connected, so during DeviceConnected
        ' the metrics still show the earlier state, usually Connecting.
        RaiseEvent DeviceConnected(e)
        _commMetrics.State = CommMetrics.CommState.eCommStateConnected
    End Sub

    ''' <summary>
    ''' Occures when the device has been disconnected from the communication channel
    ''' </summary>
    ''' <param name="e">Disconnected event argurments</param>
    Private Sub _connection_DeviceDisconnected(ByVal e As DisconnectedEventArgs) Handles _connection.OnDisconnected
        ' As with the connected event, handlers run while the metrics still hold the earlier
        ' state. The state becomes Disconnected only after they return.
        RaiseEvent DeviceDisconnected(e)
        _commMetrics.State = CommMetrics.CommState.eCommStateDisconnected
    End Sub

    ''' <summary>
    ''' Occures when the communication channel throws an error.
    ''' </summary>
    ''' <param name="e">Error event arguments</param>
    Private Sub _connection_OnError(ByVal e As ErrorEventArgs) Handles _connection.OnError
        ' The state becomes Error only after OnError subscribers return, so they still see the
        ' state from before the failure.
        RaiseEvent OnError(e)
        _commMetrics.State = CommMetrics.CommState.eCommStateError
    End Sub

    ''' <summary>
    ''' Our trigger for the connect timer of our communication channel.  
    ''' This is used to time how long it should take to establish a 
    ''' connection to the device.
    ''' </summary>
    Private Sub _connection_StartConnectionTimer() Handles _connection.StartConnectionTimer
        RaiseEvent StartConnectionTimer()
    End Sub

    ''' <summary>
    ''' The same CancelEventArgs instance is passed on, so a subscriber setting Cancel is seen by
    ''' the connection.
    ''' </summary>
    Private Sub _connection_AccessRequested(ByVal e As CancelEventArgs) Handles _connection.AccessRequested
        RaiseEvent AccessRequested(e)
    End Sub

#End Region

End Class
