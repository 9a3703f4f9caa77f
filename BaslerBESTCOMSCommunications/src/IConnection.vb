''' <summary>
''' Defines the contract that each connection to a device implements, whether over Ethernet, USB,
''' serial or modem. Callers set it up with Initialize, open it with Connect or a low-level connect,
''' then move raw bytes with Read, ReadTo and Write or run whole requests with ExecuteRequest.
''' ResponseParameters carries each request's outcome back to the caller. Progress, errors and state
''' changes come back through the properties and events. The enums give the shared codes that
''' implementers and callers use to describe methods, states and failures.
''' </summary>
Public Interface IConnection
    Inherits IDisposable

#Region "Enums"
    ''' <summary>
    ''' The hex values are just 0, 1 and 2, and GetSecurityKeys reports one of them through its
    ''' ByRef argument.
    ''' </summary>
    Enum CertType
        PFX = &H0
        PEM = &H1
        DER = &H2
    End Enum
    ''' <summary>
    ''' Success and state codes start at 25, which leaves room below for the read and write error
    ''' codes.
    ''' </summary>
    Enum StatusCode
        ValidOperation = 0
        Connected = 25
        AlreadyConnected = 26
        Disconnected = 27
        AlreadyDisconnected = 28
        ServerStarted = 29
        ServerShutDown = 30
    End Enum
    ''' <summary>
    ''' Each state code is defined from StatusCode, so a StatusCode value converted to
    ''' ErrorStatusCode keeps the same number and name, and both enums can describe a result.
    ''' </summary>
    Enum ErrorStatusCode

        'get the basic repeated-use's status codes working
        ValidOperation = StatusCode.ValidOperation 'can use to deliver general info
        ''' <summary>
        ''' Values 1 and 2 fall in the gap left below StatusCode.Connected at 25, so they cannot
        ''' clash with a state code.
        ''' </summary>
        WriteError = 1
        ReadError = 2

        'connection related status codes
        Connected = StatusCode.Connected
        AlreadyConnected = StatusCode.AlreadyConnected
        Disconnected = StatusCode.Disconnected
        AlreadyDisconnected = StatusCode.AlreadyDisconnected
        ServerStarted = StatusCode.ServerStarted
        ServerShutDown = StatusCode.ServerShutDown

        'connection related errors
        ConnectionError = 50
        DisconnectionError = 51
        ServerStartError = 52
        ServerShutDownError = 53


        'communication related error status codes

        InvalidRemotePortChange = 100
        InvalidRemoteHoseChange = 101
        InvalidRemoteHostAddress = 102
        IpDaemonAlreadyListening = 104
        InvalidLocalPortChange = 106
        InvalidLocalHostChange = 107
        InvalidMaxConnectionsChange = 108
        InvalidMaxLineLengthChange = 112
        RemotePortCannotBeZero = 116
        InvalidConnectionID = 126

        'Winsock error status codes
        InterruptedSystemCall = 10004
        BadFileNumber = 10009
        AccessDenied = 10013
        BadAddress = 10014
        InvalidArgument = 10022
        TooManyOpenFiles = 10024
        OperationWouldBlock = 10035
        OperationNowInProgress = 10036
        OperationAlreadyInProgress = 10037
        SocketOpOnNonSocket = 10038
        DestinationAddrRequired = 10039
        MessageTooLong = 10040
        InvalidProtocolForSocket = 10041
        InvalidProtocolOption = 10042
        ProtocolNotSupported = 10043
        SocketTypeNotSupported = 10044
        OperationNotSupportedOnSocket = 10045
        ProtocolFamilyNotSupported = 10046
        AddrFamilyNotSupportedByProtoFamily = 10047
        AddressAlreadyInUse = 10048
        CannotAssignAddress = 10049
        NetworkDown = 10050
        NetworkUnreachable = 10051
        NetDroppedConnOrReset = 10052
        SoftwareCausedConnAbort = 10053
        ConnResetByPeer = 10054
        NoBufferSpaceAvailable = 10055
        SocketAlreadyConnected = 10056
        SocketNotConnected = 10057
        CannotSendAfterSocketShutdown = 10058
        TooManyReferences = 10059
        ConnectionTimedOut = 10060
        ConnectionRefused = 10061
        TooManySymbolicLinkLevels = 10062
        FileNameTooLong = 10063
        HostDown = 10064
        NoRouteToHost = 10065
        DirectoryNotEmpty = 10066
        TooManyProcesses = 10067
        TooManyUsers = 10068
        DiscQuotaExceeded = 10069
        StaleNfsFileHandle = 10070
        TooManyRemotePathLevels = 10071
        NetworkSubsystemUnavailable = 10091
        WinsockDllVersionOutOfRange = 10092
        WinsockNotYetLoaded = 10093
        HostNotFound = 11001
        NonAuthHostNotFound = 11002
        NonRecoverableErrors = 11003
        ValidNameNoDataRecord = 11004


    End Enum

    ''' <summary>
    ''' Numbered in sequence from 0, with None meaning no failure, so any nonzero value marks the
    ''' step where a transfer went wrong.
    ''' </summary>
    Enum ErrorFlags
        None = 0
        GeneralException = 1
        TimeOut = 2
        CalcTotalSize = 3
        CreateDataPackets = 4
        TotalSizeMismatch = 5
        DataPacketSizeMismatch = 6
        ResponseHasErrorFlagSet = 7
        ReadFailurePriorTo = 8
        ReadFailure = 9
        WriteFailurePriorTo = 10
        WriteFailure = 11
        CommandHeaderInvalid = 12
        ParseCommandHeader = 13
        ParseKeyValuePairs = 14
        ParseNullData = 15
        ExpectingMoreData = 16
        ParseErrorValuePairs = 17
    End Enum


    ''' <summary>
    ''' Unknown has no initializer and so takes 0, while the real methods take distinct bit values
    ''' 1, 2, 4 and 8.
    ''' </summary>
    Enum ConnectionMethod
        Unknown
        Ethernet = 1
        USB = 2
        SerialRS232 = 4
        Modem = 8
        ' Other names callers use for the same methods.
        TcpIp = Ethernet
        CDCEthernet = Ethernet
        LocalUsbViaSerial = USB
        LocalSerial = SerialRS232
        Serial = SerialRS232

    End Enum

    ''' <summary>
    ''' These values run 0 through 3 and do not line up with the bit values of ConnectionMethod, so
    ''' a cast between the two enums does not carry the meaning across.
    ''' </summary>
    Enum ConnectionCategory
        Ethernet
        USB
        SerialOrModem
        DeviceDirectory
    End Enum
#End Region

    'Typical information that the device may want to be aware of
    Event OnConnected(e As ConnectedEventArgs)
    Event OnDisconnected(e As DisconnectedEventArgs)
    Event OnError(e As ErrorEventArgs)

    'We expose an event for testing layer to subscribe to.
    Event EventOccurredForTesting(message As String)

    Event StartConnectionTimer()

    ''' <summary>
    ''' A handler can set Cancel on the CancelEventArgs to refuse the access.
    ''' </summary>
    Event AccessRequested(e As System.ComponentModel.CancelEventArgs)

#Region "Properties"
    Property DisableUSBPNPEvents As Boolean
    Property HighLevelResetRequested() As Boolean

    Property ImplementFraming() As Boolean
    Property ShowLLEvents() As Boolean

    ReadOnly Property IsOpen As Boolean
    ReadOnly Property Metrics As Basler.BESTCOMS.Communications.CommMetrics
    ReadOnly Property ConnMethod As ConnectionMethod
    ReadOnly Property GetModelName As String
    ReadOnly Property RequestBytesSent As Integer
    ReadOnly Property RequestPercentComplete As Single
    Property UseAltProgressCalculation() As Boolean

#End Region

    Structure ResponseParameters
        Public ResponseCode As Integer
        Public ResponseState As CommMetrics.CommState
        Public errorKeys As List(Of Basler.Communication.BinaryProtocol.KeyValuePair)

        ''' <summary>
        ''' This is True only for ErrorOccurred and TimeOutOccurred; every other CommState,
        ''' including the default value of a new structure, counts as no error.
        ''' </summary>
        ReadOnly Property ResponseHadError() As Boolean
            Get
                Return (ResponseState = CommMetrics.CommState.ErrorOccurred OrElse _
                        ResponseState = CommMetrics.CommState.TimeOutOccurred)
            End Get
        End Property
    End Structure

#Region "Functions and Subs"

    ''' <summary>
    ''' The array is passed ByRef, so an implementation may replace the caller's array reference as
    ''' well as fill it.
    ''' </summary>
    Function Read(ByRef data() As Byte, offset As Integer, size As Integer) As Integer

    Function ReadTo(value As String) As String

    Function Write(ByRef data() As Byte, offset As Integer, size As Integer) As Integer

    Function ExecuteRequest(RequestParameters As RequestParameters, view As Basler.Utilities.IStatusView) As ResponseParameters

    Function IsSecure() As Boolean

    ''' <summary>
    ''' The certificate type, key values and CA list come back through the ByRef arguments, and the
    ''' Boolean result tells whether they were obtained.
    ''' </summary>
    Function GetSecurityKeys(ByRef certtype As CertType, ByRef privatekey As UInteger, ByRef certificate As UInteger, ByRef caKeys As List(Of UInteger)) As Boolean

    ''' <summary>
    ''' If implementFraming is left out it defaults to True.
    ''' </summary>
    Sub Initialize(metrics As CommMetrics, appMaxTxLimit As UInt16, Optional implementFraming As Boolean = True)
    ''' <summary>
    ''' This sits alongside Dispose, which comes from IDisposable.
    ''' </summary>
    Sub Destroy()

    Sub Connect()

    Sub ConnectSerialLL(Optional checkModelName As Boolean = True, Optional useXonXoff As Boolean = False)
    Sub ConnectUSBLL()

    Sub Disconnect()
    Sub ResetDevice()

#End Region

End Interface
