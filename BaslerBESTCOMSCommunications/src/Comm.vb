Imports System.Net
Imports System.IO.Ports
Imports System.Threading
Imports System.Net.NetworkInformation
Imports System.ComponentModel
Imports Basler.Communication.BinaryProtocol
Imports Basler.Utilities
Imports Basler.Communication

''' <summary>
''' Each Comm object will contain the low level communication code for a single communication method to a single device.
''' </summary>
''' <remarks>
''' classes such as SerialPort and UdpClient can be re-initialized.  By keeping the code at this level the BESTCOMS API level can work with a consistant connection object.
''' BESTCOMS COMS API should not call any communication dll directly, it should always do it thru this object.
''' </remarks>
Public Class Comm
    Implements IConnection

#Region " Local Variables"

#Region " Public Events"

    Public Event EventOccurredForTesting(ByVal EventType As String) Implements IConnection.EventOccurredForTesting ' Used for automated testing.
    ''' <summary>
    ''' Connection outcome events are raised synchronously on the calling thread; when Connect
    ''' raises them, syncObjConnect is still held. OnError carries an IConnection.ErrorStatusCode in
    ''' StatusCode, while the successful connect and disconnect paths send 0.
    ''' </summary>
    Public Event OnConnected(ByVal e As ConnectedEventArgs) Implements IConnection.OnConnected
    Public Event OnDisconnected(ByVal e As DisconnectedEventArgs) Implements IConnection.OnDisconnected
    Public Event OnError(ByVal e As ErrorEventArgs) Implements IConnection.OnError
    Public Event StartConnectionTimer() Implements IConnection.StartConnectionTimer
    ''' <summary>
    ''' Raised by ExecuteRequest when a Read is refused with device error code 6. A handler sets
    ''' Cancel to stop; otherwise the same registers are read again.
    ''' </summary>
    Public Event AccessRequested(ByVal e As CancelEventArgs) Implements IConnection.AccessRequested


#End Region

    ''' <summary>
    ''' Created by Initialize and cleared by Destroy and Dispose. Nearly every member dereferences
    ''' it, so Initialize must run before Connect, the read and write methods, ExecuteRequest or
    ''' setting UseAltProgressCalculation. The progress handler is attached to its
    ''' CommandPercentComplete event by UseAltProgressCalculation, not by a Handles clause.
    ''' </summary>
    Private WithEvents conn As ExtendedBinaryProtocolConnection = Nothing
    ''' <summary>
    ''' Named logger for the warnings and errors written here, including the fatal entries logged
    ''' when Connect, Disconnect, Read, Write or ExecuteRequest fail.
    ''' </summary>
    Private log As TracerX.Logger = TracerX.Logger.GetLogger("Basler.BESTCOMS.Communications.Comm")
    ''' <summary>
    ''' Connection settings shared with the caller. The connect paths read ports, addresses, serial
    ''' parameter sets and gateway data from it. They also write back Model, USBDeviceName and
    ''' SerialNumber, so the caller sees what was actually selected and connected.
    ''' </summary>
    Private _deviceParams As DeviceDirectory = Nothing
    ''' <summary>
    ''' Progress target for the request now running. ExecuteRequest sets it on entry and clears it
    ''' on exit, so conn_CommandPercentComplete only updates a view while a request is in progress.
    ''' </summary>
    Private _view As IStatusView = Nothing

    ''' <summary>
    ''' Four separate locks, so reads, writes, ExecuteRequest and the connect paths each serialize
    ''' only among themselves. For example, a Read and a Write on different threads can reach conn
    ''' at the same time.
    ''' </summary>
    Private syncObjRead As New Object
    Private syncObjWrite As New Object
    Private syncObjExecuteRequest As New Object
    Private syncObjConnect As New Object
    ''' <summary>
    ''' Guard for Disconnect: 0 means idle and 1 means a disconnect is running.
    ''' Interlocked.CompareExchange lets only one caller in, so a second concurrent or nested call
    ''' returns at once instead of running the disconnect again.
    ''' </summary>
    Private _disconnectingBusyFlag As Integer = 0

    ''' <summary>
    ''' Single-character command that TestBootloaderConnection sends to see whether a bootloader is
    ''' answering.
    ''' </summary>
    Private Const BT_LD_TEST_CMD As String = "T"
    ' Reponse will depend on firmware in the bootloader or flashloader and also on the device.  We are going to look for this exact match and if not
    ' match try more looser matches.  The exact match will be true if the device is already in the bootloader, the loose match if the device is just
    ' power cycled and it powers up into the bootloader.
    Private Const BT_LD_PROMPT As String = "P: Program" & vbCrLf & "E: Erase" & vbCrLf
    ''' <summary>
    ''' Full reply ReadTo waits for after the test command: the echoed command, CR LF, a question
    ''' mark, CR LF, and then the prompt. ReadTo matches these bytes in exactly this order.
    ''' </summary>
    Private Const BT_LD_TEST_CMD_RESPONSE As String = BT_LD_TEST_CMD & vbCrLf & "?" & vbCrLf & BT_LD_PROMPT


    Private _HighLevelResetRequested As Boolean

    ''' <summary>
    ''' Framing flag passed into the serial conn.Connect calls in ConnectSerial and ConnectSerialLL.
    ''' It is set by Initialize (default True) and by the ImplementFraming setter.
    ''' </summary>
    Private _implementFraming As Boolean

    ''' <summary>
    ''' Open state assigned only by Connect, ConnectSerialLL, ConnectUSBLL and Disconnect. It is a
    ''' snapshot taken at those points rather than a live query of conn.IsConnected.
    ''' </summary>
    Private _isOpen As Boolean

#Region "Commmetrics"

    ''' <summary>
    ''' Caller-owned metrics object handed in by Initialize. ERRinfo is overwritten by every failure
    ''' and by the connect and disconnect messages, so it holds only the most recent status text.
    ''' </summary>
    Private _metrics As CommMetrics

    ''' <summary>
    ''' Property to display the Communications Metrics.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Metrics As CommMetrics Implements IConnection.Metrics
        Get
            Return _metrics
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Fixed by the constructor. It chooses which connect path Connect takes, which low-level
    ''' connect is allowed, and whether Disconnect pauses after closing (Modem only).
    ''' </summary>
    Private _connectionMethod As IConnection.ConnectionMethod = IConnection.ConnectionMethod.Unknown
    ''' <summary>
    ''' Model name read from the device by the connect paths. Connect resets it to empty first, and
    ''' ExecuteRequest answers the ModelName command from this cached value without contacting the
    ''' device.
    ''' </summary>
    Private _modelname As String = ""

    ''' <summary>
    ''' Byte count from the last progress callback. It keeps its last value between requests because
    ''' nothing here resets it.
    ''' </summary>
    Private _RequestBytesSent As Integer
    Public ReadOnly Property RequestBytesSent() As Integer Implements IConnection.RequestBytesSent
        Get
            Return _RequestBytesSent
        End Get
    End Property


    ''' <summary>
    ''' Percent from the last CommandPercentComplete callback. It only changes while
    ''' UseAltProgressCalculation has the handler attached.
    ''' </summary>
    Private _RequestPercentComplete As Single = 0.0!

    ''' <summary>
    ''' Records whether conn_CommandPercentComplete is attached, so the setter adds or removes the
    ''' handler only when the value really changes.
    ''' </summary>
    Private _useAltProgressCalculation As Boolean = False

#End Region

#Region " Properties"

    ''' <summary>
    ''' Passes straight through to a Shared property of BinaryProtocolConnection, so setting it on
    ''' one Comm affects every connection in the process.
    ''' </summary>
    Public Property DisableUSBPNPEvents As Boolean Implements IConnection.DisableUSBPNPEvents
        Get
            Return BinaryProtocolConnection.DisableUSBPNPEvents
        End Get
        Set(value As Boolean)
            BinaryProtocolConnection.DisableUSBPNPEvents = value
        End Set
    End Property


    Public Property HighLevelResetRequested() As Boolean Implements IConnection.HighLevelResetRequested
        Get
            Return _HighLevelResetRequested
        End Get
        Set(value As Boolean)
            _HighLevelResetRequested = value
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns False and the setter discards the value.
    ''' </summary>
    Public Property ShowLLEvents() As Boolean Implements IConnection.ShowLLEvents
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The getter reports False whatever was set. The value given to the setter is kept in
    ''' _implementFraming, and that field is what the serial connect paths use.
    ''' </summary>
    Public Property ImplementFraming As Boolean Implements IConnection.ImplementFraming
        Get
            Return False

        End Get
        Set(value As [Boolean])
            _implementFraming = value
        End Set
    End Property

    '''<summary>
    '''   Returns whether the interface is open.
    ''' </summary>
    '''
    '''<returns>
    '''   <para>
    '''     <c>True</c> if the interface is open; otherwise, <c>false</c>.
    '''   </para>
    ''' </returns>
    Public ReadOnly Property IsOpen() As Boolean Implements IConnection.IsOpen
        Get
            Return _isOpen
        End Get
    End Property

    ''' <summary>
    ''' Shared and mapped onto BinaryProtocolConnection.LoggingLevel, so it applies to the whole
    ''' process. True means the level is exactly Verbose3. Setting False always writes Verbose2,
    ''' whatever level was in place before.
    ''' </summary>
    Public Shared Property LogTxRxEvents() As Boolean
        Get
            If BinaryProtocolConnection.LoggingLevel = TracerX.TraceLevel.Verbose3 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = True Then
                BinaryProtocolConnection.LoggingLevel = TracerX.TraceLevel.Verbose3

            Else
                BinaryProtocolConnection.LoggingLevel = TracerX.TraceLevel.Verbose2
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Connection method we are using.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConnMethod As IConnection.ConnectionMethod Implements IConnection.ConnMethod
        Get
            Return _connectionMethod
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached name. It is empty until a connect path has read the name from the device,
    ''' and Connect clears it again at the start of each attempt.
    ''' </summary>
    Public ReadOnly Property GetModelName As String Implements IConnection.GetModelName
        Get
            Return _modelname
        End Get
    End Property

    Public ReadOnly Property RequestPercentComplete() As Single Implements IConnection.RequestPercentComplete
        Get
            Return _RequestPercentComplete
        End Get
    End Property

    ''' <summary>
    ''' If this value is set to true the program will not use the progress as computed by BP for each command as it progresses through the ACK and reponse phases to calculate
    ''' a percent complete.  If set to true then _RequestPercentComplete will go from 0 to 100 percent in a linear fashion as bytes are sent and as the response come in.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UseAltProgressCalculation() As Boolean Implements IConnection.UseAltProgressCalculation
        Get
            Return _useAltProgressCalculation
        End Get
        Set(value As Boolean)
            ' Acts only on a change of value, so the handler is never attached twice and setting
            ' True a second time does nothing. conn must already exist, which means Initialize has
            ' run.
            If Not value = _useAltProgressCalculation Then
                _useAltProgressCalculation = value
                If value = True Then
                    AddHandler conn.CommandPercentComplete, AddressOf conn_CommandPercentComplete
                Else
                    RemoveHandler conn.CommandPercentComplete, AddressOf conn_CommandPercentComplete
                End If
            End If
        End Set
    End Property

#Region " Constructor"

    ''' <summary>
    ''' Stores the method and settings only; the protocol connection itself is created later by
    ''' Initialize.
    ''' </summary>
    Sub New(ByVal ConnectionMethod As IConnection.ConnectionMethod, ByVal deviceParams As DeviceDirectory)
        _connectionMethod = ConnectionMethod
        _deviceParams = deviceParams
        log.Info("Starting")
    End Sub

#End Region

    ''' <summary>
    ''' When the connection is created the metric object and max Transmit Limit can be set.
    ''' </summary>
    ''' <param name="metrics"></param>
    ''' <param name="appMaxTxLimit"></param>
    ''' <remarks></remarks>
    Sub Initialize(ByVal metrics As CommMetrics, ByVal appMaxTxLimit As UInt16, Optional ByVal implementFraming As Boolean = True) Implements IConnection.Initialize
        ' Must run before any connect or I/O call because it creates conn. Each call replaces conn
        ' with a new connection whose default timeout is 15 seconds.
        _metrics = metrics
        _implementFraming = implementFraming
        _metrics.ImplementsFraming = implementFraming
        conn = New ExtendedBinaryProtocolConnection(appMaxTxLimit) With {.Timeout = TimeSpan.FromSeconds(15)}
        ' The metric records the transmit size read back from the new connection, not the
        ' appMaxTxLimit value that was passed in.
        _metrics.MaxTxLimit = conn.Max_Transmit_Size

    End Sub

    ''' <summary>
    ''' To get the percent complete of the current property/method call.
    ''' </summary>
    ''' <param name="percent"></param>
    ''' <param name="bytes"></param>
    ''' <remarks></remarks>
    Private Sub conn_CommandPercentComplete(percent As Single, bytes As Integer)
        ' Runs on whatever thread conn raises the event on. Any exception, such as one thrown by
        ' the view, is logged as a warning so it never travels back into conn.
        Try
            _RequestPercentComplete = percent
            _RequestBytesSent = bytes
            ' _view is set only during ExecuteRequest, so progress reported outside a request
            ' updates the fields but no view.
            If _view IsNot Nothing Then
                _view.SetProgressValue(bytes)
            End If
        Catch ex As Exception
            log.Warn(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Initiates the connection to the device.  Each connection type is handled on a connection type basis.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Connect() Implements IConnection.Connect

        ' The USB and serial helpers set this to the background task that did the connecting. The
        ' Ethernet helper leaves it Nothing and connects on this thread.
        Dim ConnectionTask As Task = Nothing
        ' GoSecure clears this when the user rejects the device or the secure upgrade fails. It is
        ' then passed as ShowMessage on the disconnect event raised below.
        Dim allowSendCredentials As Boolean = True
        ' Invoke the Connect to device here.
        SyncLock syncObjConnect
            ' Holding syncObjConnect makes Connect, ConnectSerialLL and ConnectUSBLL mutually
            ' exclusive. The name is cleared so a failed attempt cannot leave the previous
            ' device's model behind.
            _modelname = ""
            Try
                ' Each helper leaves conn connected or not and may set ConnectionTask. Failures
                ' either throw here directly or are captured in the task and rethrown below.
                Select Case _connectionMethod
                    Case IConnection.ConnectionMethod.USB
                        ConnectUSB(ConnectionTask)

                    Case IConnection.ConnectionMethod.Ethernet
                        ConnectEthernet(ConnectionTask)

                    Case IConnection.ConnectionMethod.SerialRS232, IConnection.ConnectionMethod.Modem
                        ConnectSerial(ConnectionTask)

                    Case Else
                        ' Handled by the general catch below, which reports it through OnError
                        ' with ConnectionError status.
                        _metrics.ERRinfo = "Unsupported connection method"
                        Throw New Exception(_metrics.ERRinfo)
                End Select
                ' Asks the device, within five seconds, whether it supports a secure link, and if
                ' so upgrades through GoSecure using the device IP address. GoSecure does nothing
                ' unless conn is connected, may clear allowSendCredentials and may disconnect.
                ' This check runs before a faulted task is examined.
                If (conn.SecureCapability(True, New TimeSpan(0, 0, 5))) Then
                    GoSecure(allowSendCredentials, _deviceParams.IPAddress)
                End If
                ' Exceptions thrown inside the task arrive wrapped in an AggregateException. The
                ' inner one is rethrown so that a ConnectionException from StartUSBConnectionTask
                ' reaches the ConnectionException handler below with its reason intact.
                If ConnectionTask IsNot Nothing AndAlso ConnectionTask.IsFaulted Then
                    If ConnectionTask.Exception.InnerException IsNot Nothing Then
                        Throw ConnectionTask.Exception.InnerException
                    Else
                        Throw ConnectionTask.Exception
                    End If
                End If
                ' Success is judged only by conn.IsConnected, not by whether a helper threw. For
                ' example, a USB selection cancelled by the user leaves no task and no connection,
                ' so this raises OnDisconnected rather than OnError.
                _isOpen = conn.IsConnected
                Dim e As New ConnectedEventArgs
                If _isOpen Then
                    ' Writes the model read during the connect back into the shared settings.
                    _deviceParams.Model = _modelname
                    e.Description = ml_string(121, "Connected to Basler Device")
                    e.StatusCode = 0
                    RaiseEvent OnConnected(e)
                Else
                    ' Requested = False marks the disconnect as not asked for by the user.
                    ' ShowMessage mirrors whether GoSecure let the connection stand.
                    Dim e2 As New DisconnectedEventArgs With {.Description = ml_string(47, "Error Connecting To Device; Device May Not Be Present."), .StatusCode = 0, .Requested = False, .ShowMessage = allowSendCredentials}
                    _metrics.ERRinfo = e2.Description
                    RaiseEvent OnDisconnected(e2)
                End If

            Catch ex As ConnectionException
                ' Only the in-use and unknown reasons get a localized description. For any other
                ' reason Description is not set here, and ERRinfo gets the exception message after
                ' it.
                Dim e2 As New ErrorEventArgs() With {.StatusCode = IConnection.ErrorStatusCode.ConnectionError}
                '  Specific cases for ConnectionException ;that ended in a Connection Failure
                _isOpen = False
                Select Case ex.ExeceptionReason
                    Case ConnectionException.Reason.ConnectionInUse
                        e2.Description = (ml_string(122, "Failed connecting to device.  Connection is in use by another user."))
                        ' The in-use case also shows a modal message box on the calling thread
                        ' before OnError is raised.
                        MsgBox(e2.Description)
                    Case ConnectionException.Reason.Unknown
                        e2.Description = (ml_string(123, "Failed connecting to device."))
                End Select
                ' ERRinfo joins the localized text and the exception's own message on the next
                ' line.
                _metrics.ERRinfo = e2.Description + vbCrLf & ex.Message
                RaiseEvent OnError(e2)
            Catch ex As Exception
                Dim e2 As New ErrorEventArgs()
                ' The description carries both the message and the full stack trace, and the event
                ' goes out with ConnectionError status.
                Dim errorDescription = vbCrLf & ex.Message & vbCrLf & ex.StackTrace
                _isOpen = False
                e2.Description = String.Format(ml_string(124, "Error connecting to Basler Device: {0}."), errorDescription)
                e2.StatusCode = IConnection.ErrorStatusCode.ConnectionError
                log.Fatal(e2.Description, ex)
                _metrics.ERRinfo = e2.Description
                RaiseEvent OnError(e2)
            Finally
                ' The task has finished by this point because the helpers poll until IsCompleted,
                ' and Task.Dispose requires a completed task.
                If ConnectionTask IsNot Nothing Then
                    ConnectionTask.Dispose()
                    ConnectionTask = Nothing
                End If
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Upgrades to an encrypted connection if a device certificate has already been trusted.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GoSecure(ByRef acceptConnection As Boolean, ByVal ipaddr As String)
        ' Does nothing when conn is not connected. acceptConnection is set to False on rejection
        ' or failure, and to True when the user accepts in the dialog. A secure result or a stored
        ' fingerprint match returns with the caller's value unchanged.
        If conn IsNot Nothing And conn.IsConnected Then
            Dim cert As System.Security.Cryptography.X509Certificates.X509Certificate = Nothing
            Try
                ' conn.GoSecure reports the outcome as a SecurityState flag set and returns the
                ' device certificate through cert, which may be Nothing.
                Dim state As SecurityState = conn.GoSecure(ipaddr, True, cert)
                If state <> SecurityState.Secure Then
                    ' With no certificate there is nothing to match or show the user, so the
                    ' connection is refused and closed.
                    If cert Is Nothing Then
                        Windows.Forms.MessageBox.Show("Secure Connection Failed")
                        acceptConnection = False
                        Disconnect()
                        Return
                    End If
                    ' Converts the certificate to its BouncyCastle form to reach its raw signature
                    ' and extensions. BitConverter.ToString turns the signature into
                    ' hyphen-separated hex pairs, which is the form kept in stored entries.
                    Dim bCert As Org.BouncyCastle.X509.X509Certificate = Org.BouncyCastle.Security.DotNetUtilities.FromX509Certificate(cert)
                    Dim sig As String = BitConverter.ToString(bCert.GetSignature())
                    Dim fingerprints As Specialized.StringCollection = New Specialized.StringCollection
                    Dim certData As CertificateDetails2 = New CertificateDetails2
                    certData.Initialize()
                    ' If no stored list exists, the new empty collection stays in place, so a
                    ' Permanently choice below still has a collection to add to.
                    If Not (certData.CertFingerPrints Is Nothing) Then
                        fingerprints = certData.CertFingerPrints
                        For Each fp As String In fingerprints
                            ' An entry matches only when it has exactly three fields and all three
                            ' are equal to the values here: the address used for this connection,
                            ' the certificate hash string and the signature text. The same
                            ' certificate saved for another address does not match.
                            Dim entry As String() = fp.Split(";"c)
                            If entry.Length = 3 AndAlso entry(0).Equals(ipaddr) AndAlso entry(1).Equals(cert.GetCertHashString) AndAlso entry(2).Equals(sig) Then
                                ' Trusted Certificate
                                Return
                            End If
                        Next
                    End If

                    ' Adds one line for each SecurityState flag that is set, so several problems
                    ' can be reported together.
                    Dim message As New Text.StringBuilder
                    message.AppendFormat("Device security validation failed for the following reasons")
                    message.AppendLine()
                    If state.HasFlag(SecurityState.NameMismatch) Then
                        message.AppendFormat("{0}: {1}{2}", "Name Mismatch", "The hostname provided in connection string does not match the remote host name.", Environment.NewLine)
                    End If
                    If state.HasFlag(SecurityState.NoCertificate) Then
                        message.AppendFormat("{0}: {1}{2}", "No Certificate", "The remote host did not provide a certificate.", Environment.NewLine)
                    End If
                    If state.HasFlag(SecurityState.ChainValidationFailed) Then
                        message.AppendFormat("{0}: {1}{2}", "Chain Validation Failed", "The remote host certificate cannot be valdiated against an authority.", Environment.NewLine)
                    End If
                    If state.HasFlag(SecurityState.CertifcateExpired) Then
                        message.AppendFormat("{0}: {1}{2}", "Certificate Expired", "The certificate or one in the certificate chain is expired.", Environment.NewLine)
                    End If
                    If state.HasFlag(SecurityState.InvalidSignature) Then
                        message.AppendFormat("{0}: {1}{2}", "Invalid Signature", "The certificate or one in the certificate chain is expired.", Environment.NewLine)
                    End If
                    If state.HasFlag(SecurityState.RevocationOffline) Then
                        message.AppendFormat("{0}: {1}{2}", "Revocation Offline", "The certificate CRL is offline.", Environment.NewLine)
                    End If
                    If state.HasFlag(SecurityState.UntrustedRoot) Then
                        message.AppendFormat("{0}: {1}{2}", "Untrusted Root", "The certificate's root authority is untrusted.", Environment.NewLine)
                    End If
                    If state.HasFlag(SecurityState.Revoked) Then
                        message.AppendFormat("{0}: {1}{2}", "Revoked", "The certificate or one in the certificate chain is revoked.", Environment.NewLine)
                    End If
                    If state.HasFlag(SecurityState.NotSupported) Then
                        message.AppendFormat("{0}: {1}{2}", "Not Supported", "The remote host does not support secure connection over current interface.", Environment.NewLine)
                    End If
                    ' Ends the reason list by telling the user that connecting remains possible.
                    message.AppendFormat("{0}Connection can still be attempted if the device is trusted.{0}", Environment.NewLine)

                    ' Builds the security dialog: uiErrorInfo gets the failure reasons, TextBox1
                    ' the question naming the address, and uiCertificateInfo the certificate dump.
                    Dim scm As New SecureConnectionMessage
                    scm.Text = "Security Error"
                    scm.uiErrorInfo.AppendText(message.ToString())
                    scm.TextBox1.Text = String.Format("Accept device at {0}?", ipaddr)
                    ' Remembers where the certificate block starts, so that only this block can be
                    ' switched to a monospace font afterwards.
                    Dim startRange As Integer = scm.uiCertificateInfo.Text.Length
                    scm.uiCertificateInfo.AppendText(String.Format("Certificate Information:{0}", Environment.NewLine))
                    scm.uiCertificateInfo.AppendText(Environment.NewLine)
                    scm.uiCertificateInfo.AppendText(cert.ToString())
                    ' Extensions are read from the to-be-signed part of the certificate. When
                    ' there are none, the extension section is left out.
                    Dim extensions As Org.BouncyCastle.Asn1.X509.X509Extensions = bCert.CertificateStructure.TbsCertificate.Extensions
                    If extensions IsNot Nothing Then
                        ' The first MoveNext both positions the enumerator and decides whether to
                        ' print the section header. The Do...Loop While then handles the current
                        ' OID before advancing, so each extension is printed once.
                        Dim e As IEnumerator = extensions.ExtensionOids.GetEnumerator()
                        If e.MoveNext Then
                            scm.uiCertificateInfo.AppendText(String.Format("{0}[Extenstions]{0}", Environment.NewLine))
                        End If
                        Do
                            Dim oid As Org.BouncyCastle.Asn1.DerObjectIdentifier = DirectCast(e.Current, Org.BouncyCastle.Asn1.DerObjectIdentifier)
                            Dim ext As Org.BouncyCastle.Asn1.X509.X509Extension = extensions.GetExtension(oid)
                            ' Each extension value is parsed as DER from its octets and printed in
                            ' readable form for the known types. Any other OID gets a generic
                            ' ASN.1 dump.
                            If ext.Value IsNot Nothing Then
                                Dim octs As Byte() = ext.Value.GetOctets()
                                Dim extValue As Org.BouncyCastle.Asn1.Asn1Object = Org.BouncyCastle.Asn1.Asn1Object.FromByteArray(octs)

                                ' A parse or cast failure for one extension is caught here, so the
                                ' dialog still lists that OID with a masked value and moves on to
                                ' the next extension.
                                Try
                                    scm.uiCertificateInfo.AppendText(" ")
                                    If oid.Equals(Org.BouncyCastle.Asn1.X509.X509Extensions.BasicConstraints) Then
                                        scm.uiCertificateInfo.AppendText(Org.BouncyCastle.Asn1.X509.BasicConstraints.GetInstance(extValue).ToString())
                                    ElseIf oid.Equals(Org.BouncyCastle.Asn1.X509.X509Extensions.KeyUsage) Then
                                        scm.uiCertificateInfo.AppendText(Org.BouncyCastle.Asn1.X509.KeyUsage.GetInstance(extValue).ToString())

                                    ElseIf oid.Equals(Org.BouncyCastle.Asn1.Misc.MiscObjectIdentifiers.NetscapeCertType) Then
                                        scm.uiCertificateInfo.AppendText(New Org.BouncyCastle.Asn1.Misc.NetscapeCertType(CType(extValue, Org.BouncyCastle.Asn1.DerBitString)).ToString())

                                    ElseIf oid.Equals(Org.BouncyCastle.Asn1.Misc.MiscObjectIdentifiers.NetscapeRenewalUrl) Then
                                        scm.uiCertificateInfo.AppendText(New Org.BouncyCastle.Asn1.Misc.NetscapeRevocationUrl(CType(extValue, Org.BouncyCastle.Asn1.DerIA5String)).ToString())

                                    ElseIf oid.Equals(Org.BouncyCastle.Asn1.Misc.MiscObjectIdentifiers.VerisignCzagExtension) Then
                                        scm.uiCertificateInfo.AppendText(New Org.BouncyCastle.Asn1.Misc.VerisignCzagExtension(CType(extValue, Org.BouncyCastle.Asn1.DerIA5String)).ToString())

                                    ElseIf oid.Equals(Org.BouncyCastle.Asn1.X509.X509Name.EmailAddress) Then
                                        scm.uiCertificateInfo.AppendText("Email: ")
                                        scm.uiCertificateInfo.AppendText(DirectCast(extValue, Org.BouncyCastle.Asn1.DerIA5String).ToString())

                                    ElseIf oid.Id.Equals(Org.BouncyCastle.Asn1.X509.X509Extensions.SubjectAlternativeName.Id) Then
                                        Dim ve = bCert.GetExtensionValue(Org.BouncyCastle.Asn1.X509.X509Extensions.SubjectAlternativeName)
                                        ' Subject alternative names are printed on one line
                                        ' separated by commas, so three names give two separators
                                        ' and no trailing comma.
                                        Dim generalNames As Org.BouncyCastle.Asn1.X509.GeneralName() = Org.BouncyCastle.Asn1.X509.GeneralNames.GetInstance(extValue).GetNames()
                                        If generalNames.Length > 0 Then
                                            scm.uiCertificateInfo.AppendText("SubjectAltNames: ")
                                            For i As Integer = 0 To (generalNames.Length - 1)
                                                scm.uiCertificateInfo.AppendText(generalNames(i).Name.ToString())
                                                If (i < (generalNames.Length - 1)) Then
                                                    scm.uiCertificateInfo.AppendText(", ")
                                                End If
                                            Next
                                        End If
                                    Else
                                        scm.uiCertificateInfo.AppendText(oid.Id)
                                        scm.uiCertificateInfo.AppendText(String.Format(" value = {0}", Org.BouncyCastle.Asn1.Utilities.Asn1Dump.DumpAsString(extValue, True)))
                                    End If


                                Catch ex As Exception
                                    scm.uiCertificateInfo.AppendText(oid.Id)
                                    scm.uiCertificateInfo.AppendText(" value = " & "*****")
                                End Try
                            End If

                            scm.uiCertificateInfo.AppendText(Environment.NewLine)
                        Loop While (e.MoveNext())
                    End If

                    ' Prints the signature last, in the same hyphenated hex form that stored
                    ' entries compare against.
                    scm.uiCertificateInfo.AppendText(String.Format("{0}[Signature]{0}", Environment.NewLine))
                    scm.uiCertificateInfo.AppendText(String.Format("  {0}{1}", sig, Environment.NewLine))
                    ' Selects from startRange up to one character before the end and gives that
                    ' span a monospace font at the current size. It then deselects, so the closing
                    ' note keeps the normal font.
                    scm.uiCertificateInfo.Select(startRange, (scm.uiCertificateInfo.Text.Length - startRange) - 1)
                    scm.uiCertificateInfo.SelectionFont = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, scm.uiCertificateInfo.Font.Size)
                    scm.uiCertificateInfo.DeselectAll()
                    scm.uiCertificateInfo.AppendText(String.Format("{0}See manual for more information.{0}", Environment.NewLine))
                    ' The box is made read-only and the caret moved to the top before the dialog
                    ' is shown modally.
                    scm.uiCertificateInfo.ReadOnly = True
                    scm.uiCertificateInfo.SelectionStart = 0
                    scm.ShowDialog()
                    ' Temporarily accepts for this session only. Permanently also appends
                    ' address;hash;signature to the stored list and saves it, so the next
                    ' connection to the same address with the same certificate returns at the
                    ' fingerprint check. Reject closes the connection.
                    Select Case scm.buttonResult
                        Case SecureConnectionMessage.ButtonSelect.Temporarily
                            acceptConnection = True
                        Case SecureConnectionMessage.ButtonSelect.Permanently
                            fingerprints.Add(String.Format("{0};{1};{2}", ipaddr, cert.GetCertHashString(), sig))
                            ' This will need to change for the IPDLX case.  This also needs to be saved in a device configurable class.
                            certData.CertFingerPrints = fingerprints
                            certData.Save()
                            acceptConnection = True
                        Case SecureConnectionMessage.ButtonSelect.Reject
                            acceptConnection = False
                            Disconnect()
                    End Select
                End If
            Catch ex As Exception
                ' Any failure during the upgrade or while building the dialog counts as a
                ' rejection: it is logged, acceptConnection is cleared and the connection is
                ' closed.
                log.Error(ex)
                acceptConnection = False
                Disconnect()
            Finally
                ' X509Certificate.Reset releases the certificate's resources on every path out of
                ' the Try.
                If cert IsNot Nothing Then
                    cert.Reset()
                    cert = Nothing
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' To connect through Serial comport (RS232 or Modem) only.
    ''' </summary>
    ''' <param name="checkModelName"></param>
    ''' <param name="useXonXoff"></param>
    ''' <remarks></remarks>
    Public Sub ConnectSerialLL(Optional ByVal checkModelName As Boolean = True, Optional ByVal useXonXoff As Boolean = False) Implements IConnection.ConnectSerialLL

        ' Low-level serial connect with no dialogs. It tries each stored serial parameter set in
        ' order and stops at the first that gives a model name or, when checkModelName is False, a
        ' bootloader reply.
        SyncLock syncObjConnect
            Select Case _connectionMethod
                Case IConnection.ConnectionMethod.SerialRS232
                    ' A TimeoutException from one parameter set is swallowed so the next set is
                    ' tried. Any other exception leaves the loop and reaches the caller.
                    For Each serialparams As SerialPortSettings In _deviceParams.SerialPortParameters
                        Try
                            Dim fc As Handshake = Handshake.RequestToSend
                            ' Any earlier session is closed before each attempt, so every
                            ' parameter set starts on a freshly opened port.
                            If conn.IsConnected Then
                                conn.Disconnect()
                            End If
                            ' With FlowControlEnabled the port uses hardware plus software
                            ' handshake, otherwise software only. The RequestToSend value assigned
                            ' above is always replaced.
                            If serialparams.FlowControlEnabled Then
                                fc = Handshake.RequestToSendXOnXOff
                            Else
                                fc = Handshake.XOnXOff
                            End If
                            ' The 45-second timeout, longer than the 15 seconds Initialize sets,
                            ' stays on conn after this method returns.
                            conn.Timeout = TimeSpan.FromSeconds(45)
                            conn.Connect(_deviceParams.ComPort, serialparams.BaudRate, serialparams.Parity, serialparams.DataBits, serialparams.StopBits, True, _implementFraming,
                                         True, False, fc, "", "")
                            ' With checkModelName, success means connected with a non-blank model
                            ' name. Without it, the link counts only if the bootloader answers its
                            ' test command exactly.
                            If checkModelName Then
                                _modelname = conn.ModelName
                                If conn.IsConnected AndAlso (Not String.IsNullOrWhiteSpace(_modelname)) Then
                                    Exit For
                                End If
                            Else
                                If TestBootloaderConnection() Then
                                    Exit For
                                End If
                            End If
                        Catch ee As TimeoutException
                        End Try
                    Next
                    ' If every set fails this is False. The caller learns of it only through
                    ' IsOpen, because no event is raised here.
                    _isOpen = conn.IsConnected
                Case Else
                    ' Only SerialRS232 is accepted here, so a Modem connection also ends up in
                    ' this exception.
                    Throw New Exception(String.Format(ml_string(125, "Invalid connection type.  Should be SerialRS232, was {0}."), _connectionMethod))
            End Select
        End SyncLock
    End Sub

    ''' <summary>
    ''' To connect through usb only.  No Message Boxes just a direct connect to the device to get the model name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ConnectUSBLL() Implements IConnection.ConnectUSBLL
        ' Auto-detects the USB device with the parameterless conn.Connect. It raises no events and
        ' accepts only the USB method.
        SyncLock syncObjConnect
            Select Case _connectionMethod
                Case IConnection.ConnectionMethod.USB
                    conn.Connect() ' In this case we want to auto-detect.
                    _isOpen = conn.IsConnected
                Case Else
                    Throw New Exception(String.Format(ml_string(126, "Invalid connection type.  Should be USB, was {0}."), _connectionMethod))
            End Select
        End SyncLock
    End Sub

    ''' <summary>
    ''' Whatever the specific connection type is we just invoke disconnect using the variable connected with the active connection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Disconnect() Implements IConnection.Disconnect
        ' Only the caller that changes the flag from 0 to 1 goes on. A concurrent or nested call,
        ' for example one made from an OnDisconnected handler, skips everything, including
        ' clearing _isOpen.
        If Interlocked.CompareExchange(_disconnectingBusyFlag, 1, 0) = 0 Then
            Try
                If conn IsNot Nothing Then
                    conn.Disconnect()
                    ' A modem link gets a three-second pause after closing, the same pause
                    ' ConnectSerial takes before dialling again.
                    If _connectionMethod = IConnection.ConnectionMethod.Modem Then
                        Thread.Sleep(3000)
                    End If
                End If
                ' We have acked that disconnect did not use the status flag to verify that the unit was disconnected, rather we just check for errors.
                Dim e As New DisconnectedEventArgs With {.Description = ml_string(127, "Disconnected from Basler Device"), .StatusCode = 0}
                ' OnDisconnected is raised on every pass that gets here without an exception, even
                ' when conn was Nothing. ERRinfo then holds the disconnect message.
                _metrics.ERRinfo = e.Description
                RaiseEvent OnDisconnected(e)
            Catch ex As Exception
                Dim e As New ErrorEventArgs()
                Dim errorDescription = vbCrLf & ex.Message & vbCrLf & ex.StackTrace
                e.Description = String.Format(ml_string(128, "Error disconnecting from Basler Device: {0}."), errorDescription)
                e.StatusCode = IConnection.ErrorStatusCode.DisconnectionError
                log.Fatal(e.Description, ex)
                _metrics.ERRinfo = e.Description
                RaiseEvent OnError(e)
            Finally
                ' Released in Finally so that an exception from conn or from an event handler
                ' cannot leave Disconnect blocked for good.
                Interlocked.Exchange(_disconnectingBusyFlag, 0)
            End Try
            ' _isOpen is cleared after the flag is released, whether or not the disconnect
            ' succeeded.
            _isOpen = False
        End If
    End Sub

    ''' <summary>
    ''' A new public method to read data from the device.  There are no parameters passed, the connection already
    ''' has the parameters.  If there is a valid connection and a read success it will fetch the value into *data*.
    ''' The return value is an indication of the size of the data that was read.
    ''' </summary>
    ''' <param name="data"></param>
    ''' <param name="offset"></param>
    ''' <param name="size"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Read(ByRef data As Byte(), ByVal offset As Integer, ByVal size As Integer) As Integer Implements IConnection.Read
        ' Serialized only with other reads. It returns whatever lowlevelread returns; any
        ' exception is logged and turned into -1, which ReadTo treats as a timeout.
        SyncLock (syncObjRead)

            Try
                Return conn.lowlevelread(data, offset, size)

            Catch ex As Exception
                log.Fatal("LowLevelRead Failed.", ex)
                _metrics.ERRinfo = String.Format("LowLevelRead Failed.{0}{1}", vbCrLf, ex.Message)
                Return -1
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' High-level ReadTo function that works in the same way as the functions in SerialPort and SocketStream.
    ''' Reads from the device until a fixed sequence of data is encountered, or a timeout exception is thrown.
    ''' Returns data read, including the terminating sequence.
    ''' </summary>
    ''' <param name="value">Data to terminate read</param>
    ''' <returns>Data read from device, including `value` param</returns>
    ''' <remarks></remarks>
    Public Function ReadTo(value As String) As String Implements IConnection.ReadTo
        Dim readData As String

        ' Reads single bytes through Read and compares them with the ASCII bytes of value. The
        ' result is everything read before the terminator, decoded as ASCII; the terminator is cut
        ' off by the length passed to GetString.
        If String.IsNullOrEmpty(value) Then
            Throw New ArgumentException(ml_string(129, "Value cannot be null or empty."))
        End If

        ' Refuses to read when conn exists but is not connected.
        If Not conn Is Nothing AndAlso Not conn.IsConnected Then
            Throw New InvalidOperationException(ml_string(130, "No open connection."))
        End If

        ' Under ASCII encoding, any character in value outside ASCII becomes a '?' byte, and that
        ' is what gets matched.
        Dim terminator As Byte() = Text.Encoding.ASCII.GetBytes(value)
        Dim index As Integer = 0
        Dim readCol As New List(Of Byte)

        'Read from the device until we find the terminating sequence, an error occurs, or it times out.
        'Slower than using the low-level read `ExtendedBinaryProtocolConnection.lowlevelread(ref data(), offset, size)` because it reads one byte at a time.
        While True
            ' A fresh one-byte buffer on each pass. A negative return, which Read produces when
            ' the lower read throws, is reported as a timeout.
            Dim readVal As Byte() = New Byte(0) {}

            'Throws an exception if we reach the timeout
            If Read(readVal, 0, 1) < 0 Then
                Throw New TimeoutException(ml_string(131, "Timeout on ReadTo."))
            End If
            readCol.Add(readVal(0))

            'If this is NOT the last byte of the terminator, then expect another
            '   - eg Basler connection response; New Line Feed (0x0A) followed by Carriage Return (0x0D)

            If readVal(0) = terminator(index) Then
                ' index counts how many terminator bytes have matched in a row. Example with value
                ' = CR LF and input 'OK' CR CR LF: O and K keep index 0, and the first CR sets it
                ' to 1. The second CR fails the LF test but equals the first terminator byte, so
                ' index becomes 1 again. LF then brings it to 2, which ends the loop.
                index += 1
                ' Once every terminator byte has matched, those bytes are dropped from the end, so
                ' the example returns 'OK'.
                If index = terminator.Length Then
                    'terminator reached, return data read.
                    readData = Text.Encoding.ASCII.GetString(readCol.ToArray, 0, (readCol.Count - terminator.Length))
                    Exit While
                End If
            ElseIf terminator(0) = readVal(0) Then
                ' A byte that breaks the match but could itself start the terminator restarts
                ' matching at position 1 rather than 0.
                index = 1
            Else
                'the terminator sequence was interrupted, so start checking again from the first byte (assuming it's in the current read)
                index = 0
            End If
        End While

        ' There is no byte limit; the loop ends only on a full match or a failed Read.
        Return readData
    End Function

    ''' <summary>
    ''' New Write function that passes the data to be written to the lower level connection.
    ''' </summary>
    ''' <param name="data"></param>
    ''' <param name="offset"></param>
    ''' <param name="size"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Write(ByRef data As Byte(), ByVal offset As Integer, ByVal size As Integer) As Integer Implements IConnection.Write
        ' Serialized only with other writes. It reports size when lowlevelwrite returns True, and
        ' 0 when it returns False or throws; there is no value in between.
        SyncLock (syncObjWrite)
            Try
                If (conn.lowlevelwrite(data, offset, size)) Then
                    Return size
                Else
                    Return 0
                End If
            Catch ex As Exception
                log.Fatal("LowLevelWrite Failed.", ex)
                _metrics.ERRinfo = String.Format("LowLevelWrite Failed.{0}{1}", vbCrLf, ex.Message)
                Return 0
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' To request an command to a device.  Extended commands will also use this method some require no parameters others will use the RequestParameters object.  Extended commands can also require data to be passed to the device.
    ''' </summary>
    ''' <param name="RequestParameters"></param>
    ''' <param name="view"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExecuteRequest(ByVal RequestParameters As RequestParameters, ByVal view As IStatusView) As IConnection.ResponseParameters Implements IConnection.ExecuteRequest
        ' Retry counter for the request. Each branch allows at most five attempts, and in the read
        ' branch the access-denied retries draw on the same counter.
        Dim errCount = 0
        ' Times the whole request, so each retry gets only what is left of WaitTimeMs.
        Dim sw As New Stopwatch
        ' Starts as Connected and becomes TimeOutOccurred or ErrorOccurred on failure. It is
        ' returned as ResponseState together with rspCode and errorKeys.
        Dim cs As CommMetrics.CommState = CommMetrics.CommState.Connected
        Dim rspCode As Integer = 0 ' Code for Status less than 400 is no Error.
        Dim tmpTimeout As Integer = RequestParameters.WaitTimeMs ' Set the timeout to the local variable *tmpTimeout*, save the passed one for later, 
        ' Collects the key/value pairs named by the device in a CommunicationErrorException; they
        ' are returned to the caller as errorKeys.
        Dim errorKeys As New List(Of KeyValuePair)

        ' Only one request runs at a time. The lock also covers setting _view, so progress from
        ' this request reaches this view.
        SyncLock (syncObjExecuteRequest)
            _view = view
            sw.Start()

            With RequestParameters ' defined to hold individual command types
                ' Output fields are reset first so that results from an earlier request cannot
                ' carry over into this one.
                .ResponseHadError = False
                .RxBuffers.Clear()
                Try
                    Select Case .Command
                        Case CommandPacket.Commands.Edit '0xE3

                            ' Register numbers are parsed from the string keys with CUInt, and
                            ' values are encoded in the same order, so index i of both arrays
                            ' refers to the same register.
                            Dim registersToWrite(.KVPairs.Length - 1) As UInteger
                            Dim valuesToWrite(.KVPairs.Length - 1)() As Byte
                            For i As Integer = 0 To (.KVPairs.Length - 1)
                                registersToWrite(i) = CUInt(.KVPairs(i).Key)
                                ' Byte-array pairs are sent as they are. Other values go through
                                ' ConvertBP with the BEType chosen by GetBinaryProtocolDatatype.
                                If .KVPairs(i).DataIsByteArray = True Then
                                    valuesToWrite(i) = .KVPairs(i).Buffer
                                Else
                                    If .KVPairs(i).Type = DeviceDataType.Double OrElse .KVPairs(i).Type = DeviceDataType.Float Then
                                        ' Double and Float text is normalized by
                                        ' FormatUtils.SetDecimalSeparator before conversion, and
                                        ' the normalized text is written back into the pair.
                                        .KVPairs(i).Value = FormatUtils.SetDecimalSeparator(.KVPairs(i).Value)
                                    End If
                                    valuesToWrite(i) = ConvertBP.ConvertValue(.KVPairs(i).Value, GetBinaryProtocolDatatype(.KVPairs(i).Type))
                                End If
                                ' RxBuffers receives the encoded bytes being written, concatenated
                                ' in register order.
                                .RxBuffers.AddRange(valuesToWrite(i))
                            Next


                            ' Same retry shape in the Edit, Read and meter branches: a
                            ' TimeoutException retries with the time left, while a closed
                            ' connection or a device error ends the loop.
                            While errCount < 5
                                Try
                                    conn.Write(registersToWrite, valuesToWrite, TimeSpan.FromMilliseconds(tmpTimeout))

                                    Exit While
                                Catch ex As TimeoutException
                                    errCount += 1
                                    ' The next attempt gets only what remains of the budget.
                                    ' Example: WaitTimeMs 5000 and a timeout after 2000 ms gives
                                    ' tmpTimeout 3000 for retry 1. Once elapsed time reaches 5000
                                    ' or more, the value is not positive and the request is marked
                                    ' as timed out.
                                    tmpTimeout = RequestParameters.WaitTimeMs - CInt(sw.ElapsedMilliseconds)
                                    If tmpTimeout > 0 Then
                                        _metrics.ERRinfo = String.Format("{0} : TimeoutException . Going to retry # {1}.  {2} ms still remaining.", .Command, errCount, tmpTimeout) & vbCrLf & ex.Message
                                        log.Warn(_metrics.ERRinfo, ex)
                                    Else
                                        cs = CommMetrics.CommState.TimeOutOccurred
                                        .ResponseHadError = True
                                        _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ex.Message
                                        log.Error(_metrics.ERRinfo, ex)
                                        Exit While
                                    End If
                                Catch ex As ConnectionClosedException
                                    ' A closed connection sets ErrorOccurred but leaves
                                    ' ResponseHadError as it was.
                                    _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ex.Message
                                    cs = CommMetrics.CommState.ErrorOccurred
                                    log.Error(_metrics.ERRinfo, ex)
                                    Exit While

                                Catch ex As CommunicationErrorException
                                    ' The device's error code becomes the response code, and the
                                    ' registers the device reported are logged in hex, one 'key =
                                    ' 0x...' line each.
                                    _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0} with Error Code {1}.", .Command, ex.ErrorCode)
                                    rspCode = ex.ErrorCode
                                    cs = CommMetrics.CommState.ErrorOccurred
                                    .ResponseHadError = True
                                    log.Error(Metrics.ERRinfo, ex)
                                    errorKeys.AddRange(ex.KVPs)
                                    Dim tmp As New Text.StringBuilder
                                    For Each kvp As KeyValuePair In ex.KVPs
                                        tmp.AppendLine(String.Format("{0} = 0x{1}", kvp.Key, BinaryUtils.ByteArrayToHex(kvp.Value, False)))
                                    Next kvp
                                    log.ErrorFormat("Error with the following key(s){0}{1}", Environment.NewLine, tmp.ToString())
                                    Exit While
                                End Try
                            End While

                        Case CommandPacket.Commands.Read ' 0x03 - Read memory map (sagreqd)

                            ' Reads all registers in one call. The results are matched back to
                            ' KVPairs by position, so the code relies on conn.Read returning them
                            ' in request order.
                            Dim valuesFetched As IList(Of KeyValuePair) = Nothing
                            Dim registersToFetch(.KVPairs.Length - 1) As UInteger
                            For i As Integer = 0 To (.KVPairs.Length - 1)
                                'Strings to numbers here
                                registersToFetch(i) = CUInt(.KVPairs(i).Key)
                            Next


                            While errCount < 5
                                Try
                                    valuesFetched = conn.Read(registersToFetch, TimeSpan.FromMilliseconds(tmpTimeout))
                                    For i As Integer = 0 To (.KVPairs.Length - 1)
                                        ' Each pair gets both the raw bytes and a string decoded
                                        ' with its BEType, and RxBuffers gets the raw bytes
                                        ' concatenated.
                                        .RxBuffers.AddRange(valuesFetched(i).Value)
                                        .KVPairs(i).Buffer = valuesFetched(i).Value
                                        .KVPairs(i).Value = ConvertBP.GetValueAsString(GetBinaryProtocolDatatype(.KVPairs(i).Type), valuesFetched(i).Value)
                                    Next
                                    Exit While
                                Catch ex As TimeoutException
                                    errCount += 1
                                    tmpTimeout = RequestParameters.WaitTimeMs - CInt(sw.ElapsedMilliseconds)
                                    If tmpTimeout > 0 Then
                                        _metrics.ERRinfo = String.Format("{0} : TimeoutException . Going to retry # {1}.  {2} ms still remaining.", .Command, errCount, tmpTimeout) & vbCrLf & ex.Message
                                        log.Warn(_metrics.ERRinfo, ex)
                                    Else
                                        cs = CommMetrics.CommState.TimeOutOccurred
                                        .ResponseHadError = True
                                        _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ex.Message
                                        log.Error(_metrics.ERRinfo, ex)
                                        Exit While
                                    End If
                                Catch ex As ConnectionClosedException
                                    cs = CommMetrics.CommState.ErrorOccurred
                                    _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ex.Message
                                    log.Error(_metrics.ERRinfo, ex)
                                    Exit While
                                Catch ex As CommunicationErrorException
                                    Dim cancelEventsArgs As CancelEventArgs
                                    ' Error code 6 with errCount below 4 raises AccessRequested
                                    ' instead of failing. Four denials raise errCount from 0 to 4,
                                    ' so a fifth denial falls through to the error branch.
                                    If ex.ErrorCode = 6 AndAlso errCount < 4 Then
                                        ' Access denied: ask for access and retry unless cancelled.
                                        ' Retries count with the others; the last denial is
                                        ' reported as an error below.
                                        errCount += 1
                                        cancelEventsArgs = New CancelEventArgs()
                                        RaiseEvent AccessRequested(cancelEventsArgs)
                                        ' When a handler cancels, the loop ends with no error
                                        ' flagged, the state still Connected, and the pairs
                                        ' unchanged.
                                        If cancelEventsArgs.Cancel Then
                                            Exit While
                                        End If
                                    Else
                                        rspCode = ex.ErrorCode
                                        cs = CommMetrics.CommState.ErrorOccurred
                                        .ResponseHadError = True
                                        _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0} with Error Code {1}.", .Command, ex.ErrorCode)
                                        log.Error(_metrics.ERRinfo, ex)
                                        errorKeys.AddRange(ex.KVPs)
                                        Dim tmp As New Text.StringBuilder
                                        For Each kvp As KeyValuePair In ex.KVPs
                                            tmp.AppendLine(String.Format("{0} = 0x{1}", kvp.Key, BinaryUtils.ByteArrayToHex(kvp.Value, False)))
                                        Next kvp
                                        log.ErrorFormat("Error with the following key(s){0}{1}", Environment.NewLine, tmp.ToString())
                                        Exit While
                                    End If
                                End Try
                            End While

                        ' The three meter commands share one path and differ only in the command
                        ' passed to ReadMetering; the third one maps to MeterPacketHiMedLow.
                        Case CommandPacket.Commands.MeterPacketHi, CommandPacket.Commands.MeterPacketHiMed, CommandPacket.Commands.MeterPacketHiLow '0x0B; 0x0C; 0x0D - meter command
                            Dim metering As IList(Of KeyValuePair) = Nothing


                            While errCount < 5
                                Try
                                    If .Command = CommandPacket.Commands.MeterPacketHi Then
                                        metering = conn.ReadMetering(Commands.MeterPacketHi, New TimeSpan?(TimeSpan.FromMilliseconds(tmpTimeout)))
                                    ElseIf .Command = CommandPacket.Commands.MeterPacketHiMed Then
                                        metering = conn.ReadMetering(Commands.MeterPacketHiMed, New TimeSpan?(TimeSpan.FromMilliseconds(tmpTimeout)))
                                    Else
                                        metering = conn.ReadMetering(Commands.MeterPacketHiMedLow, New TimeSpan?(TimeSpan.FromMilliseconds(tmpTimeout)))
                                    End If

                                    ' The request's pairs are replaced by whatever the device
                                    ' returned, sized to the result, with each numeric key turned
                                    ' into a string.
                                    ReDim .KVPairs(metering.Count - 1)
                                    For i As Integer = 0 To (metering.Count - 1)
                                        .KVPairs(i) = New SendDataEventArgs.DeviceData(metering(i).Value, metering(i).Key.ToString(), 0)
                                        .KVPairs(i).DataIsByteArray = True ' Make sure it is not interpreted as a number.
                                        .RxBuffers.AddRange(metering(i).Value)
                                    Next
                                    Exit While
                                Catch ex As TimeoutException
                                    errCount += 1
                                    tmpTimeout = RequestParameters.WaitTimeMs - CInt(sw.ElapsedMilliseconds)
                                    If tmpTimeout > 0 Then
                                        _metrics.ERRinfo = String.Format("{0} : TimeoutException . Going to retry # {1}.  {2} ms still remaining.", .Command, errCount, tmpTimeout) & vbCrLf & ex.Message
                                        log.Warn(_metrics.ERRinfo, ex)
                                    Else
                                        cs = CommMetrics.CommState.TimeOutOccurred
                                        .ResponseHadError = True
                                        _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ex.Message
                                        log.Error(_metrics.ERRinfo, ex)
                                        Exit While
                                    End If
                                Catch ex As ArgumentOutOfRangeException
                                    cs = CommMetrics.CommState.ErrorOccurred
                                    _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ex.Message
                                    log.Verbose(_metrics.ERRinfo, ex)
                                    'We are not setting the response to Have an error here.  obviously the relay is not meterable. That is ok. 
                                    'The status info area will show that an error has occured, but we don't want the screen to have a white background.
                                    Exit While
                                Catch ex As ConnectionClosedException
                                    cs = CommMetrics.CommState.ErrorOccurred
                                    _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ex.Message
                                    log.Error(_metrics.ERRinfo, ex)
                                    Exit While
                                End Try
                            End While

                        Case CommandPacket.Commands.ModelName 'Command number 0x0001
                            ' ModelName is answered locally. The pairs are resized to one entry
                            ' holding the cached _modelname, and both that pair's Buffer and
                            ' RxBuffers receive its ASCII bytes.
                            ReDim Preserve .KVPairs(0)
                            .KVPairs(0) = New SendDataEventArgs.DeviceData(_modelname, "", DeviceDataType.String)
                            .KVPairs(0).DataIsByteArray = False
                            .KVPairs(0).Value = _modelname
                            .KVPairs(0).Buffer = BinaryUtils.AsciiToByteArray(.KVPairs(0).Value)
                            .RxBuffers.AddRange(BinaryUtils.AsciiToByteArray(_modelname))
                            ' We don't need to set the metrics here since no communication to the device was done, the connection has the data that is returned
                            ' stored after connect.

                        Case Else
                            ' An unknown command is flagged as an error but keeps state Connected
                            ' and response code 0.
                            .ResponseHadError = True
                            _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0} : UNKNOWN COMMAND.", .Command)
                            log.Fatal(_metrics.ERRinfo, .Command)
                    End Select
                Catch ioEx As IO.IOException
                    ' IOException sets ErrorOccurred without touching ResponseHadError. Any other
                    ' exception also sets ResponseHadError and is logged as fatal.
                    cs = CommMetrics.CommState.ErrorOccurred
                    _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ioEx.Message
                    log.Error(_metrics.ERRinfo, ioEx)
                Catch ex As Exception
                    .ResponseHadError = True
                    cs = CommMetrics.CommState.ErrorOccurred
                    _metrics.ERRinfo = String.Format("ExecuteRequest Failed {0}.", .Command) & vbCrLf & ex.Message
                    log.Fatal(_metrics.ERRinfo, ex)
                End Try
            End With
            sw.Stop()
        End SyncLock
        ' _view is cleared after the lock is released. Besides what was written into
        ' RequestParameters, the only results are the returned state, code and error keys.
        sw = Nothing
        _view = Nothing
        Return New IConnection.ResponseParameters() With {.ResponseCode = rspCode, .ResponseState = cs, .errorKeys = errorKeys}
    End Function

    ''' <summary>
    ''' CType converts the library's certificate-type enum to IConnection.CertType by numeric value,
    ''' so the two enums must keep matching values.
    ''' </summary>
    Public Function GetSecurityKeys(ByRef certtype As IConnection.CertType, ByRef privatekey As UInt32, ByRef certificate As UInt32, ByRef caKeys As List(Of UInt32)) As Boolean Implements IConnection.GetSecurityKeys
        Dim cert As SecureConnectionCertTypes
        Dim ret As Boolean = conn.SecurityKeys(cert, privatekey, certificate, caKeys, Nothing)
        certtype = CType(cert, IConnection.CertType)
        Return ret
    End Function

    ''' <summary>
    ''' When timeout is left out it is TimeSpan.Zero, the default for a TimeSpan, and is passed on
    ''' unchanged.
    ''' </summary>
    Public Function RemoteDiscoveryAndParse(ByVal discoveryTime As Integer, ByVal inTestMode As Boolean, Optional ByVal timeout As TimeSpan = Nothing) As EthernetDiscoveryResponseInfo()
        Return conn.RemoteDiscoveryAndParse(discoveryTime, inTestMode, timeout)
    End Function

    ''' <summary>
    ''' True is the connection is secure.  This should not be done by checking the conection type, the connection 
    ''' is a low level connection, there are high level objects that should be check to determin if the connection is secure.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsSecure() As Boolean Implements IConnection.IsSecure
        ' Delegates to conn, so it needs Initialize to have run and is unusable after Destroy.
        Return conn.IsSecure()
    End Function

    ''' <summary>
    ''' Closes the Protocol instance and makes it unusable.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Destroy() Implements IConnection.Destroy
        ' Disconnect runs first so the events and ERRinfo are updated, then conn is dropped. Only
        ' a new Initialize makes the object usable again.
        Disconnect()
        conn = Nothing
    End Sub

    ''' <summary>
    ''' Remote connection function
    ''' </summary>
    ''' <remarks>
    ''' Resets a remote device (for devices that support it).
    ''' </remarks>

    Public Sub ResetDevice() Implements IConnection.ResetDevice
        '0x04 Remote Reset

    End Sub

#Region "ConnectionMethod Specific Methods And Functions"

    ''' <summary>
    ''' Maps the device data type to the BEType whose BinaryProtocol encoding ConvertBP uses.
    ''' IntegerWithEnums shares the Int16 encoding, SoftwareREV is handled as a string, and any type
    ''' without a case falls back to one unsigned byte.
    ''' </summary>
    Private Shared Function GetBinaryProtocolDatatype(ByVal x As DeviceDataType) As BEType
        '  Maps the types that are returned and converted.  Some sneaky hard coding here.
        Select Case x
            Case DeviceDataType.Boolean
                Return BEType.Boolean_00

            Case DeviceDataType.Int16, DeviceDataType.IntegerWithEnums
                Return BEType.Int16_01

            Case DeviceDataType.String
                Return BEType.String_06

            Case DeviceDataType.Uint8
                Return BEType.Uint08_02

            Case DeviceDataType.Float
                Return BEType.Float_04

            Case DeviceDataType.Double
                Return BEType.Double_27

            Case DeviceDataType.Int24
                Return BEType.Int24_05

            Case DeviceDataType.UInt32
                Return BEType.Uint32_03

            Case DeviceDataType.Byte
                Return BEType.Byte_07

            Case DeviceDataType.SoftwareREV
                Return BEType.Version_8

            Case Else
                Return BEType.Uint08_02
        End Select

    End Function

    ''' <summary>
    ''' Connects over USB with a wait view shown. A known model plus serial number connects straight
    ''' away; otherwise the attached devices are listed and one is chosen automatically or by the
    ''' user.
    ''' </summary>
    Private Sub ConnectUSB(ByRef ConnectionTask As Task)

        log.Info("ConnectUSB - USBDeviceName=" & _deviceParams.USBDeviceName)

        Using waitView As New WaitView()
            ' Both values must be non-blank to skip discovery. If either is missing, the device
            ' list is built even when the other is known.
            If Not (String.IsNullOrWhiteSpace(_deviceParams.Model)) AndAlso Not (String.IsNullOrWhiteSpace(_deviceParams.SerialNumber)) Then
                waitView.Initialize("*EMPTY*", ml_string(132, "Connecting to ") & _deviceParams.Model, "*EMPTY*", False, 100, 1, True, Nothing, Nothing, False)
                waitView.ShowView()
                StartUSBConnectionTask(ConnectionTask, _deviceParams.Model, _deviceParams.SerialNumber)
                Return
            End If

            waitView.Initialize("*EMPTY*", ml_string(133, "Detecting connected USB devices"), "*EMPTY*", False, 100, 1, True, Nothing, Nothing, False)
            waitView.ShowView()
            Using USBDeviceList As New ConnectedUSB() With {.ShowAddButtons = False}
                ' GetConnectedUsb may return Nothing, which is treated the same as an empty list.
                Dim connectedDevices() As UsbDeviceIndentifier = ExtendedBinaryProtocolConnection.GetConnectedUsb()
                If connectedDevices Is Nothing Then
                    log.Info("No USB connected devices found.")
                Else
                    log.InfoFormat("{0} USB connected device(s) found.", connectedDevices.Length)
                End If
                If connectedDevices IsNot Nothing AndAlso connectedDevices.Length > 0 Then
                    ' The list is filled with the current model passed along. The decision below
                    ' uses the list's own item count rather than connectedDevices.
                    USBDeviceList.UpdateListView(connectedDevices, _deviceParams.Model)
                End If


                If USBDeviceList.uiUSBDevices.Items.Count = 0 Then
                    If _deviceParams.Model <> String.Empty Then
                        MessageBox.Show(String.Format(ml_string(134, "No {0} USB connected devices are available."), _deviceParams.Model), ml_string(135, "USB Connection"))
                    Else
                        MessageBox.Show(ml_string(136, "No USB connected devices available."), ml_string(135, "USB Connection"))
                    End If
                    ' Sentinel device name recorded when nothing is available. No task is started,
                    ' so Connect finds conn disconnected and raises OnDisconnected.
                    _deviceParams.USBDeviceName = "USBNoDevicePresent"
                Else
                    Dim selDevice = ""
                    Dim selSerial = ""
                    Dim model = ""
                    ' With exactly one entry, it is chosen without asking: its Tag holds the
                    ' device name, sub-item 1 the serial number and sub-item 0 the model.
                    If USBDeviceList.uiUSBDevices.Items.Count = 1 Then
                        selDevice = USBDeviceList.uiUSBDevices.Items(0).Tag.ToString()
                        selSerial = USBDeviceList.uiUSBDevices.Items(0).SubItems(1).Text
                        model = USBDeviceList.uiUSBDevices.Items(0).SubItems(0).Text
                    Else
                        If USBDeviceList.ShowDialog() = DialogResult.OK Then
                            selDevice = USBDeviceList.USBDeviceName
                            selSerial = USBDeviceList.USBDeviceSerialNumber
                            model = USBDeviceList.USBModelName
                        Else
                            ' Cancelling stores this sentinel in USBDeviceName, and the model and
                            ' serial are written back as empty strings.
                            selDevice = "USBUserCancel"
                        End If
                    End If
                    ' The selection is written into the shared settings before connecting, so
                    ' StartUSBConnectionTask compares against these values.
                    _deviceParams.Model = model
                    _deviceParams.USBDeviceName = selDevice
                    _deviceParams.SerialNumber = selSerial

                    ' Connects only for a real selection; an empty or cancelled choice leaves
                    ' ConnectionTask as Nothing.
                    If Not String.IsNullOrEmpty(selDevice) AndAlso selDevice <> "USBUserCancel" Then
                        waitView.Initialize("*EMPTY*", ml_string(137, "Connecting to device: ") & USBDeviceList.USBModelName, "*EMPTY*", False, 100, 1, True, Nothing, Nothing, False)
                        Thread.Sleep(500)
                        StartUSBConnectionTask(ConnectionTask, _deviceParams.Model, _deviceParams.SerialNumber)
                    End If
                End If
                connectedDevices = Nothing
                USBDeviceList.Close()
                waitView.Close()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Connects on a thread-pool task while the calling thread pumps messages, so the wait view
    ''' keeps repainting. An exception from the attempt is rethrown from the task as a
    ''' ConnectionException for Connect to unwrap.
    ''' </summary>
    Private Sub StartUSBConnectionTask(ByRef ConnectionTask As Task, ByVal ModelName As String, ByVal SerialNumber As String)
        Dim usbConnectionException As Exception = Nothing
        conn.Timeout = TimeSpan.FromSeconds(15)   'to keep a blue screen devices with USBs from hanging and ignoring BESTCOMS POST Timeouts.
        ConnectionTask = Task.Factory.StartNew(Sub()
                                                   ' The loop runs a single attempt (1 To 1). The
                                                   ' one-second sleep at its end is reached only when
                                                   ' that attempt leaves conn disconnected.
                                                   For ConnAttempt = 1 To 1
                                                       usbConnectionException = Nothing
                                                       Try
                                                           log.Debug("USB connection attempt # " & ConnAttempt)
                                                           If conn.IsConnected Then
                                                               conn.Disconnect()
                                                           End If
                                                           conn.Connect(ModelName, SerialNumber)
                                                       Catch ex As Exception
                                                           usbConnectionException = ex
                                                           log.Warn(usbConnectionException)
                                                       End Try
                                                       ' On success the model, and the serial number when
                                                       ' one is expected, are read with five-second limits.
                                                       ' _modelname is set from the device before any match
                                                       ' check.
                                                       If conn.IsConnected Then
                                                           _modelname = conn.ModelName(New TimeSpan(0, 0, 5))
                                                           If _deviceParams.SerialNumber = String.Empty Then
                                                               Exit For
                                                           End If
                                                           Dim usbSerialNumber As String = conn.SerialNumber(New TimeSpan(0, 0, 5))
                                                           ' Either a matching model or a matching serial
                                                           ' number is accepted; for example, the expected
                                                           ' model with a different serial passes on the model.
                                                           ' Any other result also ends the loop, after the
                                                           ' mismatch is logged.
                                                           If _modelname = _deviceParams.Model OrElse usbSerialNumber = _deviceParams.SerialNumber Then
                                                               Exit For
                                                           End If

                                                           log.Debug(String.Format("another device matching the same model but different serial number has been found (s/n: {0}).  This is not the right device!", SerialNumber))

                                                           ' Could not find device, don't retry
                                                           Exit For
                                                       End If
                                                       Thread.Sleep(1000)
                                                   Next
                                                   ' Only an exception from conn.Connect is kept. A
                                                   ' connect that merely leaves conn disconnected ends
                                                   ' the task normally.
                                                   If usbConnectionException IsNot Nothing Then
                                                       Dim usbConnectionExceptionReason = ConnectionException.Reason.Unknown
                                                       If TypeOf usbConnectionException Is ConnectionException Then
                                                           usbConnectionExceptionReason = (DirectCast(usbConnectionException, ConnectionException).ExeceptionReason)
                                                       End If

                                                       ' The reason is kept when the original was a
                                                       ' ConnectionException and becomes Unknown otherwise,
                                                       ' with the original attached as the inner exception.
                                                       Throw New ConnectionException(usbConnectionExceptionReason, usbConnectionException.Message, usbConnectionException)
                                                   End If
                                               End Sub)

        ' Polls every 50 ms with Application.DoEvents, so UI events are processed while waiting.
        ' The loop ends once the task finishes, whether it succeeded or faulted.
        While Not ConnectionTask.IsCompleted
            Thread.Sleep(50)
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Connects over Ethernet, directly or through a gateway.
    ''' </summary>
    ''' <param name="ConnectionTask"></param>
    ''' <remarks></remarks>
    Private Sub ConnectEthernet(ByRef ConnectionTask As Task)
        ' Runs on the calling thread and never assigns ConnectionTask, so exceptions from
        ' IPAddress.Parse or conn.Connect go straight to Connect's handlers.
        Using waitView = New WaitView()
            waitView.Initialize("*EMPTY*", ml_string(138, "Connecting over Ethernet"), "*EMPTY*", False, 100, 1, True, Nothing, Nothing, False)
            waitView.ShowView()

            ' Disconnect first as there is a bug in the BinaryProtocol layer
            conn.Disconnect()

            ' Gateway path: connect to the gateway, secure that link against the gateway address,
            ' log in, then ask the gateway to forward to the device address and port. A refusal at
            ' GoSecure or at the login closes the connection.
            If _deviceParams.GatewayActive Then
                Dim ContinueConnection As Boolean = True
                conn.Connect(IPAddress.Parse(_deviceParams.GatewayIPAddress), _deviceParams.GatewayIPPort, Nothing, False)
                GoSecure(ContinueConnection, _deviceParams.GatewayIPAddress)
                If ContinueConnection Then
                    If SecureLogin(waitView) Then
                        ForwardConnection(_deviceParams.IPAddress, _deviceParams.IPPort)
                    Else
                        conn.Disconnect()
                    End If
                Else
                    conn.Disconnect()
                End If


            Else
                conn.Connect(IPAddress.Parse(_deviceParams.IPAddress), _deviceParams.IPPort, Nothing, False)
            End If
            ' The model name is read after either path and cached for Connect to publish.
            _modelname = conn.ModelName()
            waitView.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The port arrives as a string and is passed to conn.ForwardConnection unchanged.
    ''' </summary>
    Private Sub ForwardConnection(ByVal ipaddr As String, ByVal port As String)
        conn.ForwardConnection(IPAddress.Parse(ipaddr), port)
    End Sub

    ''' <summary>
    ''' Runs the serial or modem connect on a background task while the calling thread pumps
    ''' messages. It tries each stored parameter set until one gives a connected link with a
    ''' non-blank model name.
    ''' </summary>
    Private Sub ConnectSerial(ByRef ConnectionTask As Task)
        Dim progressDescription As String
        If _connectionMethod = IConnection.ConnectionMethod.Modem Then
            progressDescription = ml_string(139, "Connecting over modem")

        Else
            progressDescription = ml_string(140, "Connecting over RS232")
        End If

        ConnectionTask = Task.Factory.StartNew(Sub()

                                                   Dim serialPortTimeout As TimeSpan = TimeSpan.FromSeconds(45)
                                                   Dim modemCon As Boolean = False
                                                   ' Both modes open _deviceParams.ModemComPort and
                                                   ' pass the phone number and initialization string to
                                                   ' conn.Connect. Only the modem flag differs.
                                                   If _connectionMethod = IConnection.ConnectionMethod.Modem Then
                                                       Dim pingTime As TimeSpan = TimeSpan.FromSeconds(60)
                                                       modemCon = True
                                                   End If
                                                   For Each serialparams As SerialPortSettings In _deviceParams.SerialPortParameters
                                                       Try
                                                           ' Each attempt closes any earlier link first, and a
                                                           ' modem gets three seconds before the next dial.
                                                           conn.Disconnect()
                                                           If modemCon Then
                                                               Thread.Sleep(3000)
                                                           End If
                                                           ' Flow control comes from the parameter set's
                                                           ' FlowControlEnabled with the RequestToSend
                                                           ' handshake, and framing comes from
                                                           ' _implementFraming.
                                                           conn.Connect(_deviceParams.ModemComPort, serialparams.BaudRate, serialparams.Parity, serialparams.DataBits, _
                                                                           serialparams.StopBits, serialparams.FlowControlEnabled, _implementFraming, True, modemCon, Handshake.RequestToSend,
                                                                           _deviceParams.PhoneNumber, _deviceParams.ModemInitializationString)
                                                           ' A set counts as working only when the link is up
                                                           ' and the model name is not blank; otherwise the
                                                           ' next set is tried.
                                                           _modelname = conn.ModelName
                                                           If conn.IsConnected AndAlso (Not String.IsNullOrWhiteSpace(_modelname)) Then
                                                               Exit For
                                                           End If
                                                       Catch ex As TimeoutException
                                                       Catch ex As ConnectionException
                                                           ' A TimeoutException or a baud-rate mismatch moves
                                                           ' on to the next set. Any other connection failure
                                                           ' shows one message, with the modem result decoded
                                                           ' for modem links, and stops trying further sets.
                                                           If ex.ExeceptionReason = ConnectionException.Reason.SerialPortBaudrateMismatch Then
                                                               log.VerboseFormat("Failed to connect at baudrate {0}.", serialparams.BaudRate)
                                                           Else
                                                               If (modemCon) Then
                                                                   Dim errCode = ParseModemErrorCode(ex.Message)
                                                                   CustomMessageBoxController.ShowMessage(ml_string(141, "Failed to connect."),
                                                                                                          errCode, "BESTCOMSPlus®", MessageBoxButtons.OK,
                                                                                                          MessageBoxIcon.Information, False, True)
                                                               Else
                                                                   CustomMessageBoxController.ShowMessage(ml_string(141, "Failed to connect."), "", "BESTCOMSPlus®", MessageBoxButtons.OK,
                                                                                   MessageBoxIcon.Information, False, True)
                                                               End If

                                                               Exit For
                                                           End If
                                                       End Try
                                                   Next


                                               End Sub)
        ' Same 50 ms polling as the USB path. Exceptions other than the two caught inside fault
        ' the task, and Connect rethrows them.
        While Not ConnectionTask.IsCompleted
            Thread.Sleep(50)
            Application.DoEvents()
        End While

    End Sub

    ''' <summary>
    ''' Shows the gateway login dialog modally over owner. OK returns trimmed credentials and Cancel
    ''' sets cancel; any other result leaves both credentials unchanged with cancel False.
    ''' </summary>
    Private Sub ShowLogin(ByRef userName As String, ByRef password As String, ByRef cancel As Boolean, ByVal owner As ContainerControl)
        Dim d As DialogResult = DialogResult.None
        Dim lp As ForwardConnectionLogon = New ForwardConnectionLogon(True)
        cancel = False
        lp.Text = "Active Directory Login Credentials for BESTsrvr Gateway"
        d = lp.ShowDialog(owner)
        If d = DialogResult.OK Then
            userName = lp.UserName.Trim()
            password = lp.Password.Trim()
        ElseIf d = DialogResult.Cancel Then
            cancel = True
        End If
        lp.Dispose()
    End Sub

    ''' <summary>
    ''' Repeats the login until the gateway returns code 0. Cancelling the dialog, or answering
    ''' anything but Yes to the retry prompt, closes the connection and returns False.
    ''' </summary>
    Private Function SecureLogin(ByVal owner As System.Windows.Forms.ContainerControl) As Boolean
        Dim errorCode As Integer = -1
        Dim userName As String = ""
        Dim password As String = ""
        Dim cancel As Boolean
        While errorCode <> 0
            ShowLogin(userName, password, cancel, owner)
            If cancel Then
                conn.Disconnect()
                Return False
            End If
            ' A code of 0 means success; any other code is logged and the user is offered another
            ' try.
            errorCode = conn.Login(userName, password)
            If (errorCode = 0) Then
                Return True
            End If
            log.VerboseFormat("login error code: {0}", errorCode)
            If (MessageBox.Show(owner, "Login Failure.  Do you want to retry entering valid login credentials?", "Retry Entering Login?",
                                MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question) <> DialogResult.Yes) Then
                conn.Disconnect()
                Return False
            End If
        End While

    End Function

    ''' <summary>
    ''' All of the possible responses from a modem that can be detected.  Defined in the specifications.
    ''' </summary>
    ''' <param name="errorCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ParseModemErrorCode(ByVal errorCode As String) As String
        ' Maps the code text taken from the connection exception's message to a localized
        ' description. The message must be exactly one of these digits; anything else reads as an
        ' unknown error.
        Select Case errorCode
            Case "4"
                Return ml_string(142, "Invalid Response.")
            Case "8"
                Return ml_string(143, "No Answer.")
            Case "6"
                Return ml_string(144, "No Dial Tone.")
            Case "3"
                Return ml_string(145, "No Carrier.")
            Case "7"
                Return ml_string(146, "Device responsed with busy signal.")
            Case Else
                Return ml_string(147, "Unknown Error.")
        End Select
    End Function

    ''' <summary>
    ''' To determine that a bootloader is connected.  Will look for the prompt.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TestBootloaderConnection() As Boolean

        ' Any failure, including a ReadTo timeout when the reply differs, means no bootloader is
        ' answering.
        Try
            ' Sends the ASCII test command through Write, then waits with ReadTo for the exact
            ' expected reply. ReadTo returns only once every byte of that reply has arrived in
            ' order.
            Write(System.Text.Encoding.ASCII.GetBytes(BT_LD_TEST_CMD), 0, System.Text.Encoding.ASCII.GetBytes(BT_LD_TEST_CMD).Length)
            ReadTo(BT_LD_TEST_CMD_RESPONSE)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' Set on the first Dispose call so that later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases references only and never disconnects, so Destroy or Disconnect is what closes
        ' the link. The disposing argument is not consulted.
        If Not Me.disposedValue Then
            conn = Nothing
            log = Nothing
            _deviceParams = Nothing
            _view = Nothing
            Me.syncObjRead = Nothing
            Me.syncObjWrite = Nothing
            Me.syncObjExecuteRequest = Nothing
            Me.syncObjConnect = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
