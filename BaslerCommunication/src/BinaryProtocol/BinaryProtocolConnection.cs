/*
 * Opens one binary-protocol link at a time and runs request/reply transactions over it; the link
 * can be Ethernet, USB through either of two USB stacks, a framed USB link, a serial port with or
 * without framing, a modem dialled over a framed port, or caller-supplied streams. Each Connect
 * variant replaces _client under _connObjLock and attaches the log handlers. Most of them raise
 * CommandClientConnected once the link is up. The higher-level calls (Read, Write, ModelName, the
 * security calls, discovery) take an ID from NextTransactionID and go through SendData, which
 * sizes packets against Max_Transmit_Size. SendPacket writes each packet and lets ReceivePacket
 * gather the matching replies. Per-instance caches (model name, serial number, protocol version,
 * command support) are cleared by Disconnect. Static state shared by all instances covers logging
 * and a USB plug-and-play listener, which a countdown timer can mute while a USB device is being
 * disconnected.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Basler.TracerX;
using System.IO;
using System.Net.Sockets;
using System.Net;
using System.Threading;
using Basler.Communication.BinaryProtocol;
using System.IO.Ports;
using System.Reflection;
using System.Security.Cryptography;
using System.Com.BaslerElectric.BEUSBIOCOM;
using System.Security.Cryptography.X509Certificates;
using LibUsbDotNet;
using LibUsbDotNet.WinUsb;
using LibUsbDotNet.Info;
using LibUsbDotNet.Main;
using System.Timers;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// An instance holds at most one _client; every Connect variant overwrites it, and Disconnect
    /// closes it and resets the cached device facts that later calls would otherwise reuse.
    /// </summary>
    public class BinaryProtocolConnection
    {        
        /// <summary>
        /// Logger for the Binary Protocol connection.
        /// </summary>
        protected static readonly Logger log = Logger.GetLogger("Basler.Communication.BinaryProtocol.BinaryProtocol");
        /// <summary>
        /// LoggingLevel reads and sets the trace level on this logger, whose name is a prefix of
        /// log's name, while the StartLogging overloads configure the binary file on log itself.
        /// </summary>
        private static readonly Logger binaryProtocolRootLogger = Logger.GetLogger("Basler.Communication.BinaryProtocol");
        /// <summary>
        /// Static, so StartInitialLogging applies its Debug default only on the first call in the
        /// process, and a level set later through LoggingLevel is not overwritten by new instances.
        /// </summary>
        private static bool loggingStarted = false;
        /// <summary>
        /// Default trace level that the StartLogging overloads pass when the caller gives none.
        /// </summary>
        private const Basler.TracerX.TraceLevel TRACE_LEVEL = TraceLevel.Debug;
        /// <summary>
        /// SendData raises this before each chunk while it splits a large value, with the bytes
        /// already sent of the current key and that count as a percentage of the key's length.
        /// </summary>
        public delegate void PercentComplete(float percent, int bytes);
        public event PercentComplete CommandPercentComplete;
        public delegate void ClientConnected();
        /// <summary>
        /// Raised after a successful link by the host-name, IPAddress, parameterless USB,
        /// model/serial USB and serial Connect overloads; ConnectAndWait and the bare ConnectUsbIO,
        /// ConnectLibUsb, ConnectSerialUsbIO, ConnectFramingUSB and stream paths do not raise it.
        /// </summary>
        public event ClientConnected CommandClientConnected;

        /// <summary>
        /// Maximum Transaction ID allowed.
        /// </summary>
        protected const ushort MAX_TRANSACTION_ID = 0xFFFE;

        /// <summary>
        /// The Maximum packet size to send, The max packet length received back
        /// can be seen at BinaryPacket.KnownHeader.MAX_PACKET_SIZE.
        /// </summary>
        protected const ushort MAX_PACKET_SIZE = 8192;

        /// <summary>
        /// Key that SerialNumber reads with a Read command, in place of the SerialNumber command,
        /// when the cached model name matches the single model string it tests for.
        /// </summary>
        private const uint BE1_11_SN_KEY = 600230003;

        /// <summary>
        /// Length of time to wait until receive timeout occurs.
        /// </summary>
        protected const ushort RECEIVE_TIMEOUT = 50000;

        /// <summary>
        /// Length of time between looped listens for a new packet.
        /// </summary>
        protected const int THREAD_SLEEP_TIME_MS = 5;

        /// <summary>
        /// Packet size used read. DO NOT USE MAX_PACKET_SIZE this is a test for BE1-11.
        /// </summary>
        protected const uint READ_PACKET_SIZE = 16384;

        /// <summary>
        /// Maximum Tranmission length.
        /// </summary>
        private ushort _max_transmit_size = 4000;

        /// <summary>
        /// Current transaction id.
        /// </summary>
        private ushort _currentTransactionID;

        /// <summary>
        /// Get or set the max transmit size.
        /// </summary>
        public ushort Max_Transmit_Size
        {
            get
            {
                // SendData compares each packet's running length against this value when deciding
                // whether a key fits or must be split.
                return _max_transmit_size;
            }
            set
            {
                // No range check is made here, whereas the ushort constructor keeps the default
                // when it is given zero.
                _max_transmit_size = value;
                log.InfoFormat("Binary Protocol Max Transmit Size: {0}", _max_transmit_size);
            }
        }

        /// <summary>
        /// Gets or sets the binary protocol trace level for the BP logging. 
        /// </summary>
        public static Basler.TracerX.TraceLevel LoggingLevel
        {
            get
            {
                // Reports the level on the root logger, which is the one the setter changes, not
                // the level that StartLogging set on log.
                return BinaryProtocolConnection.binaryProtocolRootLogger.BinaryFileTraceLevel;
            }
            set
            {
                // StartInitialLogging runs first because on the first call in the process it sets
                // Debug; if it ran after the assignment, it would overwrite the value the caller
                // just set.
                StartInitialLogging();
                binaryProtocolRootLogger.BinaryFileTraceLevel = value;
            }
        }

        /// <summary>
        /// Start logging for the BP library.
        /// </summary>
        public static void StartLogging()
        {
            // The folder fragment is appended to the local application data path by the
            // five-argument overload, and the file name becomes "log".
            StartLogging("\\Test Software\\Binary Protocol Library");
        }

        /// <summary>
        /// Start logging for the BP library.
        /// </summary>
        /// <param name="LogFolder">Output folder of name.</param>
        private static void StartLogging(string LogFolder)
        {
            // Passes the fixed file name "log" on to the next overload.
            StartLogging(LogFolder, "log");
        }
        private static void StartLogging(string LogFolder, string LogName)
        {
            // Calls the full overload with zero archives, a 9 MB size limit and TRACE_LEVEL.
            StartLogging(LogFolder, "log", 0, 9, (byte)TRACE_LEVEL);
        }
        /// <summary>
        /// Start logging for BP library.
        /// </summary>
        /// <param name="LogFolder">Outut folder of name.</param>
        /// <param name="LogName">Name of output file.</param>
        /// <param name="Archives">Number of archivfes to keep.</param>
        /// <param name="MaxSizeMb">Maximum size of the log file.</param>
        /// <param name="TracerLevel">log level.</param>
        private static void StartLogging(string LogFolder, string LogName, uint Archives, uint MaxSizeMb = 9, byte TracerLevel = (byte)TRACE_LEVEL)
        {
            // The directory is built by plain string concatenation of the local application data
            // folder, a fixed vendor subfolder and LogFolder, so LogFolder is taken as a path
            // fragment rather than a full path.
            log.BinaryFile.Directory = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                                        + @"\Basler Electric\" + LogFolder;

            log.BinaryFile.Name = LogName;
            log.BinaryFile.AppendIfSmallerThanMb = 9;
            log.BinaryFile.MaxSizeMb = MaxSizeMb;
            // When the file reaches MaxSizeMb it is renamed instead of overwritten; Archives sets
            // how many renamed copies are kept.
            log.BinaryFile.FullFilePolicy = FullFilePolicy.Rename;
            log.BinaryFile.Archives = Archives;
            // Archives is unsigned, so this is true only when it is zero, as in every call the
            // public StartLogging makes.
            log.BinaryFile.Use_00 = (Archives <= 0);
            log.BinaryFileTraceLevel = (TraceLevel)TracerLevel;
            // Event-handler tracing is turned off, so output from this logger goes only to the
            // binary file.
            log.EventHandlerTraceLevel = TraceLevel.Off;
            // Open comes last so the file is created with the folder, name, size and archive
            // settings above already in place.
            log.BinaryFile.Open();
        }


        private static void StartInitialLogging()
        {
            // Only the first call in the process gives the root logger a Debug level; later calls,
            // including those from every new instance's Init, just keep the flag set.
            if (loggingStarted == false)
            {
                binaryProtocolRootLogger.BinaryFileTraceLevel = TraceLevel.Debug;
            }
            loggingStarted = true;
        }

        /// <summary>
        /// Stop logging for the BP library.
        /// </summary>
        public static void StopLogging()
        {
            // Static and shared, so closing the file stops file output for every instance in the
            // process.
            log.BinaryFile.Close();
        }

        /// <summary>
        /// Sets the communication timeout in mseconds
        /// </summary>
        protected TimeSpan _timeout = new TimeSpan(0, 0, 5);


        /// <summary>
        /// Get/set the communication timeout in seconds
        /// </summary>
        public TimeSpan Timeout
        {
            // SendData copies this to the client, in whole milliseconds, on every call that passes
            // no timeout, and RemoteDiscover uses it as the base that it extends by the discovery
            // time.
            get { return this._timeout; }
            set { this._timeout = value; }
        }

        /// <summary>
        /// Connection object.
        /// </summary>
        internal IConnection _client;

        /// <summary>
        /// Guards the replacement of _client, each packet write and the whole reply-read loop;
        /// Monitor locks are re-entrant, so code holding it can still call IsConnected and
        /// Disconnect, which take it again.
        /// </summary>
        private readonly object _connObjLock = new object(); 

        /// <summary>
        /// Pause in milliseconds before each of the three attempts in Connect(modelName,
        /// serialNumber): 1 s, then 2 s, then 4 s, so a device that never connects fails after
        /// about 7 s of waiting plus the attempts.
        /// </summary>
        private int[] USB_CONNECT_ATTEMPT_DELAYS = { 1000, 2000, 4000 };

        /// <summary>
        /// Subscribes to the current _client's events; Disconnect detaches them with
        /// RemoveClientHandlers before dropping the client, so an old client does not keep logging
        /// through this instance.
        /// </summary>
        private void AddClientHandlers()
        {
            this._client.ClientError += this.RaiseErrorMessage;
            this._client.ClientMessage += this.RaiseGeneralMessage;
        }

        /// <summary>
        /// Must run against the same _client that AddClientHandlers subscribed, which is why
        /// Disconnect calls it before setting _client to null.
        /// </summary>
        private void RemoveClientHandlers()
        {
            this._client.ClientError -= this.RaiseErrorMessage;
            this._client.ClientMessage -= this.RaiseGeneralMessage;
        }

        /// <summary>
        /// Client error text goes to the log at Error level and general messages at Info, and
        /// neither is passed on to callers.
        /// </summary>
        private void RaiseErrorMessage(string message)
        {
            log.Error(message);
        }

        private void RaiseGeneralMessage(string message)
        {
            log.Info(message);
        }

        /// <summary>
        /// Default constructor for the Binary Protocol connection.
        /// </summary>
        public BinaryProtocolConnection()
        {
            // The default constructor keeps the 4000-byte default transmit size.
            Init();
        }

        public BinaryProtocolConnection(ushort max_transmit_size)
        {
            // A zero argument is ignored and the 4000-byte default stays.
            if (max_transmit_size > 0)
            {
                _max_transmit_size = max_transmit_size;
            }
            Init();
        }

        /// <summary>
        /// Runs for every instance: it resets this instance's command cache and transaction
        /// counter, and it creates the shared static timer and USB listener only when they do not
        /// yet exist.
        /// </summary>
        private void Init()
        {
            // Resets the flags that RemoteCommandSupported caches, the same reset that
            // Disconnect(bool) performs.
            for (int i = 0; i < supportedCommands.Length; i++)
            {
                supportedCommands[i] = false;
            }

            StartInitialLogging();
            // Each instance starts its transaction IDs at 0; NextTransactionID then counts up from
            // here.
            _currentTransactionID = 0;

            log.Info("Create New Binary Protocol Class");
            log.InfoFormat("Binary Protocol Max Transmit Size: {0}", _max_transmit_size);

            // The timer is static, so only the first instance creates it. It ticks every 2000 ms
            // and, with AutoReset, keeps ticking until _usbDisconnectTimer_Elapsed stops it once
            // the mute countdown is used up.
            if (_usbDisconnectTimer == null)
            {
                _usbDisconnectTimer = new System.Timers.Timer(2000);
                _usbDisconnectTimer.Elapsed += _usbDisconnectTimer_Elapsed;
                _usbDisconnectTimer.AutoReset = true;
            }

            // When SetupUSBListener fails, the listener stays null, so each later instance tries
            // to create it again.
            if (_usbioListener == null)
            {
                SetupUSBListener();
            }
        }

        /// <summary>
        /// Receives packet.
        /// </summary>
        /// <param name="TransactionID">Transaction ID</param>
        /// <param name="FinalPacket"></param>
        /// <param name="packet"></param>
        private void ReceivePacket(ushort TransactionID, bool FinalPacket, ref BinaryPacket packet, bool AllowSquash)
        {
            // Starts true so the loop below makes at least one read, even when no final packet is
            // required.
            bool WaitForFinal = true;
            using (log.VerboseCall("ReceivePacket"))
            {
                // One buffer of READ_PACKET_SIZE (16384) bytes is reused for every packet in this
                // call; a header that declares a longer packet is rejected below rather than read.
                byte[] packetData = new byte[READ_PACKET_SIZE];
                // When the link is down, the caller's packet is left as it was; SendPacket then
                // sees null and reports failure.
                if (IsConnected == false)
                {
                    return;
                }

                // The lock is held across the whole loop, so no other locked write or read can
                // interleave with the bytes of this reply.
                lock (_connObjLock)
                {
                    // The loop runs while a matching packet is still owed (WaitForFinal) or while
                    // a final reply was asked for and the packet gathered so far lacks the
                    // FinalPacket flag. Example with FinalPacket true: a first matching reply
                    // without the flag sets WaitForFinal false but keeps the loop going; a second
                    // reply that carries the flag is combined and ends it. With FinalPacket false,
                    // one matching reply ends it.
                    while ((FinalPacket && packet != null && (packet.Header.ResponseFlag & CommandHeader.ResponseFlags.FinalPacket) != CommandHeader.ResponseFlags.FinalPacket) || WaitForFinal)
                    {
                        // Counts only this packet's bytes and is used for the verbose log.
                        int dataReadLength = 0;
                        // Read the header of the packet
                        int readCount = this._client.Read(packetData, 0, BinaryProtocolParser.PACKET_HEADER_SIZE);

                        // Update the Read Length and check if there is another packet to receive after this
                        dataReadLength += readCount;
                        // A short header read, from a timeout or a closed link, ends the call;
                        // whatever matching packets were already gathered stay in packet.
                        if (readCount < BinaryProtocolParser.PACKET_HEADER_SIZE)
                        {
                            log.Verbose(string.Format("Read {0} bytes\nPacket Data: {1}", dataReadLength, NetPortable.GetByteHex(packetData, dataReadLength, 0)));
                            packetData = null;
                            return;
                        }

                        // Get the header of the packet and the total length of this packet
                        CommandHeader tempHeader = BinaryProtocolParser.UnpackHeader(packetData, 0);
                        // TotalLength counts the header too, so the remaining read below is
                        // TotalLength minus PACKET_HEADER_SIZE bytes.
                        int packetLength = tempHeader.TotalLength;

                        // Rejects a length shorter than a header or longer than the 16384-byte
                        // buffer. Example: a header declaring 20000 bytes is logged and the call
                        // returns without reading the body.
                        if (packetLength < BinaryProtocolParser.PACKET_HEADER_SIZE || packetLength > packetData.Length)
                        {
                            log.Error(string.Format("Invalid packet length {0} in header", packetLength));
                            packetData = null;
                            return;
                        }

                        // Read the remainder of the packet
                        readCount = this._client.Read(packetData, BinaryProtocolParser.PACKET_HEADER_SIZE, packetLength - BinaryProtocolParser.PACKET_HEADER_SIZE);
                        // The second read fills the buffer from just after the header.
                        dataReadLength += readCount;

                        log.Verbose(string.Format("Read {0} bytes\nPacket Data: {1}", dataReadLength, NetPortable.GetByteHex(packetData, dataReadLength, 0)));

                        // A short body read also ends the call, so a truncated packet is never
                        // unpacked.
                        if (readCount < packetLength - BinaryProtocolParser.PACKET_HEADER_SIZE)
                        {
                            packetData = null;
                            return;
                        }
                    
                        // Unpack the packet
                        BinaryPacket partial_pkt = BinaryProtocolParser.UnpackData(packetData, -1);
                        // SendPacket passes true only when the packet it sent had no repeated
                        // keys; then SquashKeys is applied to each received part.
                        if (AllowSquash)
                        {
                            partial_pkt.SquashKeys();
                        }

                        log.Debug("Received packet: " + partial_pkt.Header.TransactionID);

                        // A reply that carries another transaction ID is logged and dropped, and
                        // the loop reads again, so only replies to this request reach packet.
                        if (partial_pkt.Header.TransactionID != TransactionID)
                        {
                            log.Error("Packet Transaction ID is incorrect expected: " + TransactionID);
                            WaitForFinal = true;
                        }
                        else
                        {
                            // The first matching reply becomes the result and later ones are
                            // merged into it with Combine; SendData passes the same reference in
                            // for every packet of one request, so replies to all its packets end
                            // up in one object.
                            if (packet == null)
                            {
                                packet = partial_pkt;
                            }
                            else
                            {
                                packet.Combine(partial_pkt);
                            }
                            WaitForFinal = false;
                        }
                    }
                }
                packetData = null;
            }
        }

        /// <summary>
        /// Initializes the connection to a 490 using a modem string using a custom modem connection string.
        /// </summary>
        /// <param name="phoneNumber">The phone number to call.</param>
        /// <param name="modemInitializationString">Modem connection string to be used to establish the connection.</param>
        /// <remarks>
        /// This method will only work after calling Connect with the Framing class and the modem flag set to true.
        /// </remarks>
        private bool InitilizeModemConnection(string phoneNumber, string modemInitializationString = "")
        {
            // The test is for the exact type, so only a plain Framing client passes; every other
            // client type throws before any dialling.
            if (_client.GetType() != typeof(Framing))
            {
                throw new System.InvalidOperationException("Modem connections are only valid via Framing connections.");
            }

            // Null, empty and whitespace-only numbers are rejected before the port is touched.
            if (string.IsNullOrWhiteSpace(phoneNumber))
            {
                throw new System.ArgumentNullException("phoneNumber");
            }

            ((Framing)_client).HandleSerialDataReceivedEvent = false;
            // Framing's handling of received serial data is switched off just before this and back
            // on after ResetFraming, so the framing layer does not consume the port's data while
            // the modem is dialling.
            Modem modem = new Modem(phoneNumber, ref ((Framing)_client).port);
            modem.ModemInitializationString = modemInitializationString;
            // ResetFraming comes right after the dial so both ends resume framing in step before
            // handling of received data is turned back on.
            modem.DoModemConnection();
            ResetFraming();
            ((Framing)_client).HandleSerialDataReceivedEvent = true;

            if (modem.ConnectionSuccessful)
            {

                // Up to three model-name reads, each with a 75 s timeout, so an unanswering device
                // can take about 225 s before the TimeoutException. ModelName returns the cached
                // name at once if one is already stored.
                int tries = 3;
                while (tries > 0)
                {
                    // Since this is a modem we need a very long timeout because the modem could take it's time to return the data
                    string model = ModelName(TimeSpan.FromMilliseconds(75000));
                    if (!string.IsNullOrWhiteSpace(model)) { break; }
                    tries--;
                }

                // tries reaches zero only when all three reads returned empty or whitespace text,
                // which is how ModelName reports failure.
                if (tries <= 0)
                {
                    throw new TimeoutException("Failed to read model name from device.");
                }
            }
            else
            {
                // A failed dial is reported with the modem's LastError text.
                throw new ConnectionException(ConnectionException.Reason.Unknown, modem.LastError.ToString());
            }

            // Every failure path throws, so this line returns true; the serial Connect uses that
            // result to decide on its optional framing reset.
            return modem.ConnectionSuccessful;
        }

        /// <summary>
        /// Get the next transaction id.
        /// </summary>
        protected ushort NextTransactionID
        {
            // Hands out the current ID, then advances the counter, wrapping modulo
            // MAX_TRANSACTION_ID. Example: with the counter at 0xFFFD, this returns 0xFFFD and the
            // next call returns 0, so 0xFFFE and 0xFFFF are never handed out.
            get
            {
                ushort rv = _currentTransactionID;
                _currentTransactionID = (ushort)((_currentTransactionID = (ushort)(_currentTransactionID + 1)) % MAX_TRANSACTION_ID);
                log.Debug(string.Format("Next transaction id: {0}", rv));
                return rv;
            }
        }

        /// <summary>
        /// Send packet data.
        /// </summary>
        /// <param name="Command">Command for binary protocol.</param>
        /// <param name="RequestFlags">Request flags to send.</param>
        /// <param name="kvps">Key Values to send.</param>
        /// <param name="TransactionID">Transaction ID to send.</param>
        /// <param name="timeout">Timeout to apply to this request, If null the class instance timeout will be applied.</param>
        /// <returns></returns>
        internal BinaryPacket SendData(Commands Command, CommandHeader.RequestFlags RequestFlags, List<KeyValuePair> kvps, ushort TransactionID, TimeSpan? timeout = null)
        {
            // Sends one request, possibly as several packets, and returns the replies gathered
            // across all of them. Keys are packed in order into a packet until the next one would
            // pass Max_Transmit_Size; then that packet is sent, and its reply awaited, before
            // packing continues. A value too big for one packet is sent in chunks, each in its own
            // packet. Returns null only when no reply was received, or when a send fails in the
            // whole-key branch below.
            using (log.VerboseCall("SendData"))
            {
                BinaryPacket packet = new BinaryPacket();
                BinaryPacket rtnValue = null;
                packet.Header = new CommandHeader();
                int currentOffset = 0;
                bool first = true;

                // Both flags are read before FinalPacket is removed below, because the final
                // decision and the chunk-size choice both need their original values.
                bool finalPacket = (RequestFlags & CommandHeader.RequestFlags.FinalPacket) == CommandHeader.RequestFlags.FinalPacket;
                bool kvpOptions = (RequestFlags & CommandHeader.RequestFlags.KvpOptions) == CommandHeader.RequestFlags.KvpOptions;

                // Removes only FinalPacket, so intermediate packets go out without it; the flag is
                // added back at the end for the last packet only.
                RequestFlags &= ~(RequestFlags & CommandHeader.RequestFlags.FinalPacket);
                packet.Header.Command = Command;
                packet.Header.RequestFlag = RequestFlags;
                packet.Header.ResponseFlag = CommandHeader.ResponseFlags.None;
                packet.Header.TransactionID = TransactionID;
                packet.Header.TotalLength = 0;                

                // The chosen timeout is written to the client before anything is sent, and it
                // stays on the client after this call returns.
                if (timeout == null)
                {
                    _client.Timeout = (int)this._timeout.TotalMilliseconds;
                }
                else
                {
                    _client.Timeout = (int)timeout.Value.TotalMilliseconds;
                }
                log.Verbose(string.Format("Send Data timeout Set To: {0}", _client.Timeout));
                packet.ClearKVPs();
                // Collects the key numbers only for the verbose log line.
                string allkeys = "";

                if (kvps != null)
                {
                    foreach(KeyValuePair kvp in kvps)
                    {
                        allkeys += (kvp.Key + " ");
                    }
                    log.Verbose(string.Format("Sending {1} request for key(s) {0}", allkeys, Command));
                }
                if (kvps != null)
                {
                    // first starts true, so the first key goes through the chunking branch. After
                    // a key has been added whole, first is false and the next key goes through the
                    // whole-value branch. currentOffset tracks how much of the current key has
                    // been sent.
                    foreach (KeyValuePair kvp in kvps)
                    {
                        bool cont = true;
                        while (cont)
                        {
                            uint currentPacketLength = packet.Length;
                            if (first)
                            {
                                // Example: a 10000-byte value with 3000 bytes sent reports 30%. A
                                // zero-length value gives NaN here, since float division by zero
                                // does not throw.
                                float percent = currentOffset / (float)kvp.Length * 100;
                                log.DebugFormat("Commad {0}% complete with {1} bytes sent", percent, currentOffset);
                                if (this.CommandPercentComplete != null)
                                {
                                    this.CommandPercentComplete(percent, currentOffset);
                                }

                                log.Debug(string.Format("Sending key {0}\ncurrenPacketLength: {1}\nkvp.Length: {2}\ncurrentOffset: {3}", kvp.Key, currentPacketLength, kvp.Length, currentOffset));
                                // The test compares what is left of the value (its length minus
                                // currentOffset) plus the packet's current length with the limit;
                                // if all of it fits, the tail is added and sending is left to a
                                // later packet.
                                if (currentPacketLength + kvp.Length - currentOffset <= (uint)_max_transmit_size)
                                {
                                    KeyValuePair existingKey = new KeyValuePair();

                                    existingKey.Key = kvp.Key;
                                    // The length limit is the space left in the packet, which the
                                    // test above has just shown covers every byte still unsent.
                                    existingKey.Value = kvp.GetPartialValue(currentOffset, (int)(_max_transmit_size - currentPacketLength));

                                    packet.AddKVP(existingKey);

                                    cont = false;
                                    first = false;
                                    currentOffset = 0;
                                }
                                else
                                {
                                    KeyValuePair existingKey = new KeyValuePair();

                                    existingKey.Key = kvp.Key;

                                    // Each chunk takes the full transmit size minus the packet
                                    // header and the per-key header, which is the larger size when
                                    // KvpOptions is set. Example with a 4000 limit: a value longer
                                    // than one chunk goes out in chunks of 4000 minus those two
                                    // sizes, until the rest fits the branch above.
                                    existingKey.Value = kvp.GetPartialValue(currentOffset, _max_transmit_size - BinaryProtocolParser.PACKET_HEADER_SIZE - (kvpOptions ? BinaryProtocolParser.PACKET_KVP_INFO_W_OPTIONS_SIZE : BinaryProtocolParser.PACKET_KVP_INFO_SIZE));
                                    currentOffset += existingKey.Value.Length;

                                    packet.AddKVP(existingKey);

                                    // Send the packet if it's too large
                                    if (SendPacket(packet, ref rtnValue, true) == false)
                                    {
                                        return rtnValue;
                                    }

                                    packet.ClearKVPs();
                                    cont = true;
                                    first = true;
                                    // Once the whole value has been sent in chunks, the key is
                                    // done and the loop moves on to the next key with a cleared
                                    // packet.
                                    if (currentOffset >= kvp.Length)
                                    {
                                        currentOffset = 0;
                                        cont = false;
                                    }
                                }
                            }
                            else
                            {
                                log.Debug(string.Format("Sending key {0}\nFirst In Packet\ncurrenPacketLength: {1}\nkvp.Length: {2}", kvp.Key, currentPacketLength, kvp.Length));

                                // Send the packet if it's too larger
                                if (currentPacketLength + kvp.Length <= (uint)_max_transmit_size)
                                {
                                    KeyValuePair existingKey = new KeyValuePair();

                                    existingKey.Key = kvp.Key;
                                    existingKey.Value = kvp.Value;

                                    packet.AddKVP(existingKey);

                                    cont = false;
                                }
                                else
                                {
                                    // Otherwise the keys gathered so far go out first; a failed
                                    // send here returns null rather than the replies gathered.
                                    if (SendPacket(packet, ref rtnValue, true) == false)
                                    {
                                        return null;
                                    }
                                    packet.ClearKVPs();
                                    // first is set true so the same key is tried again against the
                                    // now empty packet, through the branch that can split it.
                                    first = true;
                                    cont = true;
                                }
                            }
                        }
                    }
                }

                // Only the last packet carries FinalPacket, which makes ReceivePacket wait for a
                // reply marked final. With kvps null, this is the only packet, and it has no keys.
                if (finalPacket)
                {
                    packet.Header.RequestFlag |= CommandHeader.RequestFlags.FinalPacket;
                }

                // The last packet is sent even when it holds no keys, because it carries the
                // request, or the final flag, that the device answers.
                if (SendPacket(packet, ref rtnValue, true) == false)
                {
                    return rtnValue;
                }

                // Both outcomes return the gathered replies; callers decide success from null, the
                // error flag or per-key error codes.
                return rtnValue;
            }
        }

        public bool lowlevelwrite(byte[] buffer, int offset, int length)
        {
            // Goes straight to the client, bypassing packet building, transaction IDs and
            // _connObjLock.
            return _client.LowLevelWrite(buffer, offset, length);
        }

        public int lowlevelread(ref byte[] buffer, int offset, int size)
        {
            // Also bypasses the lock; the array is handed to the client as it is.
            return _client.LowLevelRead(buffer, offset, size);
        }

        /// <summary>
        /// Packs and writes one packet, then, when asked, reads its reply into rtnPacket. Returns
        /// true only when the write succeeded and, when a read was requested, a reply arrived
        /// without ErrorFlag and with the same transaction ID. An error reply is still left in
        /// rtnPacket for callers to inspect.
        /// </summary>
        private bool SendPacket(BinaryPacket sendPacket, ref BinaryPacket rtnPacket, bool WaitForRead)
        {
            bool result;
            using (log.VerboseCall("SendPacket"))
            {
                byte[] sendData = BinaryProtocolParser.PackData(sendPacket);
                // The flag on the outgoing packet tells ReceivePacket whether to keep reading
                // until a reply marked final arrives, or to stop after the first matching reply.
                bool finalPacket = ((sendPacket.Header.RequestFlag & CommandHeader.RequestFlags.FinalPacket) == CommandHeader.RequestFlags.FinalPacket);
                log.Verbose(string.Format("Send Packet {0}\nLenght: {1}\nData: {2}", sendPacket.Header.TransactionID, sendData.Length, NetPortable.GetByteHex(sendData, -1, 0)));

                // Send the packet
                
                lock (_connObjLock)
                {
                    // The lock covers only the write; ReceivePacket takes it again for the read.
                    result = this._client.Write(sendData, 0, sendData.Length);
                }

                if (result == true)
                {
                    // Dont return until read is complete
                    // For writes where the final packet is false do not wait for the reply
                    if (WaitForRead == true)
                    {
                        // Receive the incoming packet
                        this.ReceivePacket(sendPacket.Header.TransactionID, finalPacket, ref rtnPacket, sendPacket.HasRepeatedKeys() == false);

                        // Null means no matching packet was read before a short read, a bad length
                        // or a dropped link ended ReceivePacket.
                        if (rtnPacket == null)
                        {
                            log.Warn("Did not receive packet");
                            result = false;
                        }
                        else
                        {
                            log.Verbose(string.Format("Received Packet {0}", rtnPacket.Header.TransactionID));
                            // The error flag or an ID mismatch turns a true result false; the
                            // reply still goes back through rtnPacket.
                            result &= ((rtnPacket.Header.ResponseFlag & CommandHeader.ResponseFlags.ErrorFlag) != CommandHeader.ResponseFlags.ErrorFlag && sendPacket.Header.TransactionID == rtnPacket.Header.TransactionID);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Reset the framing incase the binary protocol packet divider got out of sync between devices.
        /// </summary>
        public void ResetFraming()
        {
            // Exact type checks: only plain Framing and USBFraming clients are reset, and every
            // other client is left alone.
            if (this._client.GetType() == typeof(Framing))
            {
                ((Framing)_client).WriteReset();
            }
            else if (this._client.GetType() == typeof(USBFraming))
            {
                ((USBFraming)_client).WriteReset();
            }
        }

        #region Bp Version 2 Utilities

        /// <summary>
        /// Gets a list of connected usb devices
        /// </summary>
        /// <returns>list of binary protocol device indentifiers connected</returns>
        public static UsbDeviceIndentifier[] GetConnectedUsb()
        {
            // Returns the listener's static device list, which UpdateConnectedUSB refreshes from
            // plug-and-play events or from Connect(modelName, serialNumber).
            return USBListener.USBDevices;
        }

        /// <summary>
        /// Disable the external use of pnp events.
        /// </summary>
        public static bool DisableUSBPNPEvents { get { return _externalIgnoreUsbPnpEvents; } set { _externalIgnoreUsbPnpEvents = value; } }

        /// <summary>
        /// Shared mute countdown: StartIgnoreUSBPNPEventTimer starts it, and each 2000 ms tick
        /// lowers _usbDisconnectSync until refreshes are allowed again.
        /// </summary>
        private static System.Timers.Timer _usbDisconnectTimer = null;
        /// <summary>
        /// Set while the countdown runs after a USB Disconnect, so plug-and-play events from the
        /// teardown do not refresh the device list.
        /// </summary>
        private static bool _internalIgnoreUsbPnpEvents = false;
        /// <summary>
        /// Starts true, so plug-and-play events trigger no refresh until a caller sets
        /// DisableUSBPNPEvents to false; Connect(modelName, serialNumber) refreshes the list itself
        /// while this stays true.
        /// </summary>
        private static bool _externalIgnoreUsbPnpEvents = true;
        /// <summary>
        /// Guards _usbDisconnectSync, _internalIgnoreUsbPnpEvents and starting and stopping the
        /// timer, which the timer thread and disconnecting threads both touch.
        /// </summary>
        private static object _usbpnpLock = new object();
        /// <summary>
        /// Countdown in timer ticks, kept between 0 and 2.
        /// </summary>
        private static int _usbDisconnectSync = 0;

        /// <summary>
        /// System.Timers.Timer raises this on a thread-pool thread. Each tick lowers the count, and
        /// at zero it lifts the mute and stops the timer. Example: one disconnect sets the count to
        /// 1, and the first tick about 2 s later lifts the mute; two disconnects in a row set it to
        /// 2, and the mute lasts about two ticks.
        /// </summary>
        private static void _usbDisconnectTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            bool para_lock = false;

            // Enter critical section
            Monitor.Enter(_usbpnpLock, ref para_lock);
            try
            {
                // Keeps the count from going below zero if a tick arrives after it has already
                // reached zero.
                if (_usbDisconnectSync - 1 >= 0)
                {
                    _usbDisconnectSync--;
                }

                if (_usbDisconnectSync == 0)
                {
                    _internalIgnoreUsbPnpEvents = false;
                    _usbDisconnectTimer.Stop();
                }
            }
            finally
            {
                if (para_lock)
                {
                    Monitor.Exit(_usbpnpLock);
                }
            }
        }

        /// <summary>
        /// Shared plug-and-play source; it stays null when SetupUSBListener fails.
        /// </summary>
        private static UsbIoDeviceInstance _usbioListener = null;
        /// <summary>
        /// Called by Disconnect for USB clients. The first call, with the count at zero, mutes
        /// refreshes and starts the timer; later calls only add to the count, so the mute lasts
        /// longer but the timer is not restarted.
        /// </summary>
        private static void StartIgnoreUSBPNPEventTimer()
        {
            bool para_lock = false;

            Monitor.Enter(_usbpnpLock, ref para_lock);

            try
            {
                if (_usbDisconnectSync == 0)
                {
                    _internalIgnoreUsbPnpEvents = true;
                    _usbDisconnectTimer.Start();
                }

                // Do not increase more than 2 for wait times
                if (_usbDisconnectSync < 2)
                {
                    _usbDisconnectSync += 1;
                }
            }
            finally
            {
                if (para_lock)
                {
                    Monitor.Exit(_usbpnpLock);
                }
            }
        }

        /// <summary>
        /// Creates the static listener and routes its add and remove notifications to one handler.
        /// A COMException means no USB support and is ignored without logging; any other exception
        /// is logged. In both cases the listener may stay null, so a later instance tries again.
        /// </summary>
        private static void SetupUSBListener()
        {
            try
            {
                // The two constructor arguments are passed as they are; their meaning lies in the
                // listener type.
                _usbioListener = new UsbIoDeviceInstance(false, true);
                _usbioListener.PnPAddNotification += usbioListener_PnPAddRemoveNotification;
                _usbioListener.PnPRemoveNotification += usbioListener_PnPAddRemoveNotification;
            }
            catch (System.Runtime.InteropServices.COMException)
            {
                // No USB support
            }
            catch (Exception x)
            {
                log.Error(x);
            }
        }

        /// <summary>
        /// Add and remove events share this handler; the list is refreshed only when neither the
        /// caller's mute nor the disconnect mute is set.
        /// </summary>
        private static void usbioListener_PnPAddRemoveNotification()
        {
            // Runs on seperate thread
            if (_externalIgnoreUsbPnpEvents == false && _internalIgnoreUsbPnpEvents == false)
            {
                USBListener.UpdateConnectedUSB();
            }
        }

        #endregion

        #region Connect & Disconnect
        /// <summary>
        /// Is connection secure.
        /// </summary>
        /// <returns>Secure.</returns>
        public bool IsSecure()
        {
            // Returns false without touching the client when there is no live link.
            if (IsConnected)
            {
                return _client.IsSecure();
            }

            return false;
        }

        /// <summary>
        /// When true, the IPAddress Connect runs the client's own secure handshake right after
        /// connecting, and closes and throws if the result is not Secure, in place of the
        /// connection-in-use check.
        /// </summary>
        private bool _forceSecure;
        /// <summary>
        /// Get or set the force secure value.
        /// </summary>
        public bool ForceSecure
        {
            get
            {
                return _forceSecure;
            }
            set
            {
                _forceSecure = value;
            }
        }

        /// <summary>
        /// Connect to the device using a host name and port number
        /// </summary>
        /// <param name="Name">Hostname of the device</param>
        /// <param name="Port">Port that the device is listening on</param>
        public void Connect(string Name, int Port)
        {
            // A null timeout makes the IPAddress overload use RECEIVE_TIMEOUT on the new client.
            Connect(Name, Port, null);
        }

        /// <summary>
        /// Connect to the device using a host name and port number
        /// </summary>
        /// <param name="Name">Hostname of the device</param>
        /// <param name="Port">Port that the device is listening on</param>
        /// <param name="timeout">Timeout to apply</param>
        public void Connect(string Name, int Port, TimeSpan? timeout)
        {
            // The name is resolved through DNS, and the first address in the returned list is
            // used.
            IPAddress[] addrList = System.Net.Dns.GetHostAddresses(Name);
            log.Debug(string.Format("DNS Connect: {0}:{1}", Name, Port));

            foreach (IPAddress addr in addrList)
            {
                log.Verbose(string.Format("Found address \"{0}\" for {1}", addr, Name));
            }

            // An empty result throws, so no connection attempt is made.
            if (addrList.Length > 0)
            {
                log.Debug(string.Format("Using {0} from DNS", addrList[0]));
                Connect(addrList[0], Port, timeout);
            }
            else
            {
                log.Error("Could not find address for " + Name);
                throw new ConnectionException(ConnectionException.Reason.Unknown, "Could not find address for " + Name);
            }

            if (this.CommandClientConnected != null)
            {
                this.CommandClientConnected();
            }
        }

        /// <summary>
        /// Connect to the device using an IP Address and port number
        /// </summary>
        /// <param name="Address">Device's IP Address</param>
        /// <param name="Port">Port that the device is listening in</param>
        public void Connect(IPAddress Address, int Port, bool UseFrame = false)
        {
            // Passes a null timeout, so RECEIVE_TIMEOUT (50000 ms) is applied.
            Connect(Address, Port, null, UseFrame);
        }

        /// <summary>
        /// Connect to the device using an IP Address and port number
        /// </summary>
        /// <param name="Address">Device's IP Address</param>
        /// <param name="Port">Port that the device is listening in</param>
        /// <param name="timeout">Timeout to apply</param>
        public void Connect(IPAddress Address, int Port, TimeSpan? timeout, bool UseFrame = false)
        {
            // Holds the Ethernet client's own connect result, which decides whether the in-use
            // check below runs; IsConnected is checked separately after the pause.
            bool connected = false;
            using (log.VerboseCall("Connect"))
            {
                // A previous link is closed and the new client created under one lock hold;
                // Disconnect takes the same lock again, which Monitor allows.
                lock (_connObjLock)
                {
                    if (IsConnected)
                    {
                        Disconnect();
                    }
                    log.Info(string.Format("Ethernet Client Connect: {0}:{1}",Address,Port));
                    _client = new Ethernet();
                    AddClientHandlers();


                    // This timeout applies only until the first SendData call, which replaces it
                    // with the per-call timeout or _timeout.
                    if (timeout == null)
                    {
                        _client.Timeout = RECEIVE_TIMEOUT;
                    }
                    else
                    {
                        _client.Timeout = (int)timeout.Value.TotalMilliseconds;
                    }

                    // The receive buffer is 16384 bytes or twice Max_Transmit_Size, whichever is
                    // larger. Example: 4000 gives 8000, so 16384 is used; 10000 gives 20000.
                    int bufferSize = (int)READ_PACKET_SIZE;

                    if (Max_Transmit_Size * 2 > bufferSize)
                    {
                        bufferSize = Max_Transmit_Size * 2;
                    }

                    connected = ((Ethernet)_client).Connect(Address, Port, bufferSize, UseFrame);
                }

                // Waits 100 ms outside the lock before judging the link with IsConnected.
                Thread.Sleep(100);

                // A link that did not come up throws a generic ConnectionException.
                if (_client == null || !IsConnected)
                {
                    throw new ConnectionException(ConnectionException.Reason.Unknown);
                }

                // The forced path calls the client's GoSecure directly and does not send the
                // Security command sequence that the GoSecure method of this class sends.
                if (ForceSecure)
                {
                    X509Certificate cert;
                    SecurityState state = _client.GoSecure(Address.ToString(), false, out cert);
                    if (state != SecurityState.Secure)
                    {
                        _client.Close();
                        throw new ConnectionException(ConnectionException.Reason.Unknown, "Secure connection could not be established");
                    }
                }
                else if (connected)
                {
                    // Reads whatever the device has already sent, without blocking; a packet with
                    // at least one key means the device refused the session as in use, and its
                    // first key's error code goes into the exception text.
                    byte[] data = new byte[MAX_PACKET_SIZE];
                    int read = _client.ReadNonBlocking(data, 0, data.Length);
                    BinaryPacket pkt = BinaryProtocolParser.UnpackData(data, read);
                    if (pkt.KVPs.Count >= 1)
                    {
                        _client.Close();
                        throw new ConnectionException(ConnectionException.Reason.ConnectionInUse, "Error Code: " + pkt.KVPs[0].ErrorCode.ToString());
                    }
                }
            }

            if (this.CommandClientConnected != null)
            {
                this.CommandClientConnected();
            }
        }

        /// <summary>
        /// Connect to the device using an IP Address and port number
        /// </summary>
        /// <param name="Address">Device's IP Address</param>
        /// <param name="Port">Port that the device is listening in</param> 
        public void ConnectAndWait(IPAddress Address, int Port, bool UseFrame = false)
        {
            // Like the IPAddress Connect, but with a fixed RECEIVE_TIMEOUT, no buffer size or
            // ForceSecure handling, a stricter in-use test, and no CommandClientConnected event.
            bool connected = false;
            using (log.VerboseCall("ConnectAndWait"))
            {
                lock (_connObjLock)
                {
                    if (IsConnected)
                    {
                        Disconnect();
                    }
                    _client = new Ethernet();
                    AddClientHandlers();
                    _client.Timeout = RECEIVE_TIMEOUT;
                    connected = ((Ethernet)_client).ConnectAndWait(Address, Port, UseFrame);
                }

                Thread.Sleep(100);

                if (_client == null || !IsConnected)
                {
                    throw new ConnectionException(ConnectionException.Reason.Unknown);
                }

                if (connected)
                {
                    byte[] data = new byte[MAX_PACKET_SIZE];
                    int read = _client.ReadNonBlocking(data, 0, data.Length);
                    BinaryPacket pkt = BinaryProtocolParser.UnpackData(data, read);
                    // The link counts as in use only when the first key's value has at least 5
                    // bytes and starts with 1. Example: a value of {1,0,0,0,0} throws, while {0,…}
                    // or a 4-byte value lets the connection stand.
                    if (pkt.KVPs.Count >= 1 && pkt.KVPs[0].Value.Length >= 5 && pkt.KVPs[0].Value[0] == 1)
                    {
                        _client.Close();
                        throw new ConnectionException(ConnectionException.Reason.ConnectionInUse, "Error Code: " + pkt.KVPs[0].ErrorCode.ToString());
                    }
                }
            }
        }


        /// <summary>
        /// Connect to the device or system over USB
        /// </summary>
        /// <remarks>
        /// - This method will fail if more than one USB binary protocol device is attached.
        /// - This method will attempt to connect repeatedly with short pauses in an attempt to establish a connection.
        /// </remarks>
        public void Connect()
        {
            // Needs exactly one device across both USB stacks, prefers LibUsb when that stack sees
            // it, and gives UsbIO one retry after a second.
            using (log.VerboseCall("Connect USB"))
            {
                if (IsConnected)
                {
                    Disconnect();
                }

                // This UsbIO is created only to count devices with Discover; the link itself is
                // made by ConnectUsbIO.
                UsbIO _usbIO = new UsbIO(0);
                List<UsbRegistry> libUsbDevices = LibUsb.QueryUsb();

                // Counts both stacks together. Example: one LibUsb device and one UsbIO device
                // give 2, which throws even though each stack alone has one.
                int numDevices = libUsbDevices.Count + _usbIO.Discover();

                if (numDevices != 1)
                {
                    throw new ConnectionException(ConnectionException.Reason.Unknown, "Could not find USB device");
                }

                if(libUsbDevices.Count > 0)
                {
                    // mustOwn is true on this path, while the model/serial path passes false.
                    ConnectLibUsb(LibUsb.GetUSBDeviceName(libUsbDevices[0]),true);
                    if (!IsConnected)
                    {
                        throw new ConnectionException(ConnectionException.Reason.Unknown, "Connection attempt failed");
                    }
                }
                else
                {
                    ConnectUsbIO(0);
                    
                    if (!IsConnected)
                    {
                        // UsbIO gets a second attempt after 1 s; LibUsb gets only one.
                        Thread.Sleep(1000);
                        ConnectUsbIO(0);
                    }

                    if (!IsConnected)
                    {
                        throw new ConnectionException(ConnectionException.Reason.Unknown, "Connection attempt failed");
                    }
                }

                if (this.CommandClientConnected != null)
                {
                    this.CommandClientConnected();
                }
            }
        }

        /// <summary>
        /// Connect to the device or system with the idea that it can distinguish devices
        /// </summary>
        /// <remarks>
        /// - This method will give an argument issue when the device can not distinguish X number of
        /// devices in the given vendor and product ids.
        /// - Thia may work with single usb binary protocol device connected.
        /// - This method will attempt to connect repeatedly with short pauses in an attempt to establish a connection.
        /// </remarks>
        /// <param name="modelName">Model Name</param>
        /// <param name="serialNumber">Serial Number</param>
        public void Connect(string modelName, string serialNumber)
        {
            // Finds the device by model and serial number in the listener's list, refreshing the
            // list when needed, then tries up to three times with growing pauses. On success it
            // marks the device as not connectable, so another instance skips it until Disconnect
            // marks it free again.
            using (log.VerboseCall("Connect USB (modelName, serialNumber)"))
            {
                log.InfoFormat("Connecting to {0} - {1}", modelName, serialNumber);
                if (IsConnected)
                {
                    Disconnect();
                }
                UsbDeviceIndentifier device;
                bool found = false;
                // While plug-and-play events are muted by the caller (the default), the list is
                // not kept current by events, so it is refreshed before the lookup.
                if (_externalIgnoreUsbPnpEvents)
                {
                    USBListener.UpdateConnectedUSB();
                }

                found = USBListener.USBDevice(modelName, serialNumber, out device);

                // A device missing from the list, or listed but not yet discovered, gets one more
                // refresh and lookup.
                if (!found || !device.Discoverd)
                {
                    USBListener.UpdateConnectedUSB();
                    found = USBListener.USBDevice(modelName, serialNumber, out device);
                }

                // CanConnect is cleared on success below and set again by Disconnect, so it stays
                // false while another instance holds the device.
                if (found && device.CanConnect)
                {
                    for (int i = 0; i < USB_CONNECT_ATTEMPT_DELAYS.Length; ++i)
                    {
                        // The pause comes before every attempt, the first included, so even a
                        // successful connect waits at least 1 s.
                        Thread.Sleep(USB_CONNECT_ATTEMPT_DELAYS[i]);
                        // The device record chooses the USB stack: LibUsb by device name with
                        // mustOwn false, and otherwise UsbIO by index.
                        if (device.conn == USB_CONNECTIONS.LIBUSB)
                        {
                            ConnectLibUsb(device.USBDeviceName,false);
                        }
                        else
                        {
                            ConnectUsbIO(device.Index);
                        }

                        if (IsConnected)
                        {
                            USBListener.SetCanConnect(modelName, serialNumber, false);
                            if (this.CommandClientConnected != null)
                            {
                                this.CommandClientConnected();
                            }

                            break;
                        }
                    }
                }

                // Also reached when the device was not found or was not connectable, in which case
                // no attempt was made.
                if (!IsConnected)
                {
                    throw new ConnectionException(ConnectionException.Reason.Unknown, string.Format("Connection attempt failed to {0} - {1}", modelName, serialNumber));
                }
            }

            
        }

        /// <summary>
        /// Connect to the device or system over USB
        /// </summary>
        /// <remarks>
        /// - This method will fail if more than one USB binary protocol device is attached.
        /// - This method will attempt to connect repeatedly with short pauses in an attempt to establish a connection.
        /// </remarks>
        public void ConnectSerialUsbIO(int UsbDeviceIndex, int baudrate, bool handshaking)
        {
            // Replaces the client with a UsbIO at the given index and opens it with the baud rate
            // and handshaking given. It checks nothing afterwards and raises no event, so callers
            // test IsConnected themselves.
            bool para_lock = false;

            // Enter critical section
            Monitor.Enter(_connObjLock, ref para_lock);
            try
            {
                if (IsConnected)
                {
                    Disconnect();
                }
                log.Info(string.Format("Usb Client Connect: {0}", UsbDeviceIndex));
                _client = new UsbIO(UsbDeviceIndex);
                AddClientHandlers();
                ((UsbIO)(_client)).Connect(baudrate, handshaking);
            }
            finally
            {
                if (para_lock)
                {
                    Monitor.Exit(_connObjLock);
                }
            }
        }

        /// <summary>
        /// Used by both USB Connect overloads, which check IsConnected afterwards; a failed open
        /// shows only as a false IsConnected.
        /// </summary>
        internal void ConnectUsbIO(int UsbDeviceIndex)
        {
            bool para_lock = false;

            // Enter critical section
            Monitor.Enter(_connObjLock, ref para_lock);
            try
            {
                if (IsConnected)
                {
                    Disconnect();
                }

                log.Info(string.Format("Usb Client Connect: {0}", UsbDeviceIndex));
                _client = new UsbIO(UsbDeviceIndex);
                AddClientHandlers();
                ((UsbIO)(_client)).Connect();
            }
            finally
            {
                if (para_lock)
                {
                    Monitor.Exit(_connObjLock);
                }
            }
        }


        /// <summary>
        /// Connect to the device or system over USB
        /// </summary>
        /// <remarks>
        /// - At this time LibUsb only supports Windows 7.
        /// - This method will fail if more than one USB binary protocol device is attached.
        /// - This method will attempt to connect repeatedly with short pauses in an attempt to establish a connection.
        /// </remarks>
        public void ConnectLibUsb(string usbDeviceName, bool mustOwn)
        {
            // mustOwn is passed through to the LibUsb client; the two false arguments are fixed
            // here.
            bool para_lock = false;
            
            // Enter critical section
            Monitor.Enter(_connObjLock, ref para_lock);
            try
            {
                if (IsConnected)
                {
                    Disconnect();
                }
                log.Info(string.Format("Usb Client Connect: {0}", usbDeviceName));
                _client = new LibUsb();
                AddClientHandlers();
                ((LibUsb)_client).Connect(usbDeviceName, false, false, mustOwn);
            }
            finally
            {
                if (para_lock)
                {
                    Monitor.Exit(_connObjLock);
                }
            }
        }

        /// <summary>
        /// Same replace-under-lock pattern, with a USBFraming client; ResetFraming can resync this
        /// client type later.
        /// </summary>
        public void ConnectFramingUSB()
        {
            bool para_lock = false;

            // Enter critical section
            Monitor.Enter(_connObjLock, ref para_lock);
            try
            {
                if (IsConnected)
                {
                    Disconnect();
                }

                _client = new USBFraming();
                AddClientHandlers();
                ((USBFraming)_client).Connect();
            }
            finally
            {
                if (para_lock)
                {
                    Monitor.Exit(_connObjLock);
                }
            }
        }

        /// <summary>
        /// Connect binary protocol over serial port to a device.
        /// </summary>
        /// <param name="portName">Name of the port to connect over</param>
        /// <param name="baudRate">Baudrate</param>
        /// <param name="parity">Parity Method</param>
        /// <param name="dataBits">Data Bits</param>
        /// <param name="stopBits">Stop Bits</param>
        /// <param name="handShaking">Handshaking</param>
        /// <param name="useFraming">Indicate whether this connection is using binary protocol framing. False indicates no framing used.</param>
        /// <param name="isModem">Prepare to establish connection over modem. False indicates not a modem connection.</param>
        /// <param name="framingReset">Resets framing after modem is established.</param>
        /// <param name="phoneNumber">Phone number to connect to.</param>
        /// <param name="modemInitializationString">Modem command to initialize the modem.</param>
        public void Connect(string portName, int baudRate, Parity parity, int dataBits, StopBits stopBits, bool handShaking, bool useFraming, bool framingReset = true, bool isModem = false, Handshake handShakeType = Handshake.RequestToSend, string phoneNumber = "", string modemInitializationString = "")
        {
            // Framing.Connect gets its reset flag only for a non-modem link; for a modem link the
            // reset waits until after dialling. Example: framingReset true with isModem true
            // passes false here and resets after the dial succeeds.
            if (useFraming)
            {
                _client = new Framing();
                ((Framing)_client).Connect(portName, baudRate, parity, dataBits, stopBits, handShaking, framingReset && !isModem, isModem, handShakeType);
            }
            else
            {
                _client = new Serial();
                ((Serial)_client).Connect(portName, baudRate, parity, dataBits, stopBits, handShaking, handShakeType);
            }

            // Checked before any dialling, so a port that failed to open throws before the modem
            // is used.
            if (!IsConnected)
            {
                throw new ConnectionException(ConnectionException.Reason.Unknown, "Connection attemp failed");
            }

            // Short-circuit: the modem sequence runs only when isModem is set, and it throws on
            // failure, so the extra reset runs only after a successful dial.
            if (isModem && InitilizeModemConnection(phoneNumber, modemInitializationString))
            {
                if (framingReset) { ResetFraming(); }
            }

            if (this.CommandClientConnected != null)
            {
                this.CommandClientConnected();
            }
        }

        /// <summary>
        /// Check if device is connected.
        /// </summary>
        public bool IsConnected
        {
            // Takes _connObjLock, which is re-entrant, so methods that already hold it can call
            // this. A null client, or an exception from the client's Connected property, reads as
            // false.
            get
            {
                bool para_lock = false;

                Monitor.Enter(_connObjLock, ref para_lock);
                try
                {
                    if (_client == null)
                    {
                        return false;
                    }

                    try
                    {
                        return _client.Connected;
                    }
                    catch
                    {
                        return false;
                    }
                }
                finally
                {
                    if (para_lock)
                    {
                        Monitor.Exit(_connObjLock);
                    }
                }
            }
        }

        /// <summary>
        /// For internal use.
        /// </summary>
        /// <param name="instream">For internal use.</param>
        /// <param name="outstream">For internal use.</param>
        /// <param name="parent">For internal use.</param>
        /// <param name="supportSecure">For internal use.</param>
        public void Connect(Stream instream, Stream outstream, IDisposable parent, bool supportSecure)
        {
            // Wraps the caller's streams as the client; no log handlers are attached and no event
            // is raised here.
            _client = new StreamConnection(instream, outstream, parent, supportSecure);
        }

        /// <summary>
        /// Disconnect from current device
        /// </summary>
        public void Disconnect()
        {
            Disconnect(false);
        }

        /// <summary>
        /// Disconnect raw with out extra steps.
        /// </summary>
        public void Disconnect(bool raw)
        {
            // The caches are reset before the lock is taken. A version of -1 makes
            // DeviceBinaryProtocolVersion ask the next device again, and clearing the flags makes
            // RemoteCommandSupported query capabilities again.
            _deviceVersion = -1;
            for (int i = 0; i < supportedCommands.Length; i++)
            {
                supportedCommands[i] = false;
            }

            bool para_lock = false;

            // Enter critical section
            Monitor.Enter(_connObjLock, ref para_lock);
            try
            {
                if (_client != null)
                {
                        bool isBE1 = false;
                        string modelName = string.Empty, serialNumber = string.Empty;

                        // Only USB clients in non-raw mode query the device before closing: the
                        // model and serial number, from the cache or by a round trip, identify the
                        // listener entry to free, and the mute keeps the unplug events of the
                        // teardown from refreshing the list.
                        if (_client is UsbIO || _client is LibUsb)
                        {
                            if (!raw)
                            {
                                isBE1 = true;
                                modelName = ModelName();
                                serialNumber = SerialNumber();

                                StartIgnoreUSBPNPEventTimer();
                            }
                        }

                        // The client is closed before its handlers are removed and the reference
                        // cleared.
                        _client.Close();

                        RemoveClientHandlers();
                        _client = null;

                        UsbDeviceIndentifier indentifier;
                        // Marks the device connectable again so Connect(modelName, serialNumber)
                        // can choose it; this happens only when the listener still lists it.
                        if (isBE1 && USBListener.USBDevice(modelName, serialNumber, out indentifier))
                        {
                            USBListener.SetCanConnect(modelName, serialNumber, true);
                        }
                }
                // The cached name and serial number are cleared only after the USB lookup above
                // has used them.
                this._modelName = string.Empty;
                this._serialNumber = string.Empty;
                log.Debug("Disconnect");
            }
            finally
            {
                if (para_lock)
                {
                    Monitor.Exit(_connObjLock);
                }
            }
        }

        private string _modelName = string.Empty;

        /// <summary>
        /// Get the device model name.
        /// </summary>
        /// <returns>Model name.</returns>
        public string ModelName()
        {
            // A null timeout makes SendData use _timeout.
            return ModelName(null);
        }
        /// <summary>
        /// Get the device model name.
        /// </summary>
        /// <param name="timeout">Time to wait for a response from the device</param>
        /// <returns>Model name.</returns>
        public string ModelName(TimeSpan? timeout)
        {
            using (log.VerboseCall("ModelName"))
            {
                // A stored name is returned without device traffic until Disconnect clears it.
                if (string.IsNullOrWhiteSpace(_modelName) == false)
                {
                    return _modelName;
                }

                try
                {  
                    // No FinalPacket flag is set, so ReceivePacket stops after the first reply
                    // with the matching ID.
                    BinaryPacket packet = SendData(Commands.ModelName, CommandHeader.RequestFlags.None, null, NextTransactionID, timeout);

                    if (packet != null && packet.KVPs != null && packet.KVPs.Count > 0)
                    {
                        // The first key's value is decoded as ASCII and cached.
                        this._modelName = Encoding.ASCII.GetString(packet.KVPs[0].Value);
                        log.Debug("Read model name as " + _modelName);
                        return _modelName;
                    }
                }
                catch (Exception x)
                {
                    // Exceptions are logged and not rethrown; any failure returns an empty string,
                    // which callers such as the modem loop detect with IsNullOrWhiteSpace.
                    log.Error(x);
                }
                log.Warn("Could not obtain model name");
                return string.Empty;
            }
        }

        private string _serialNumber = string.Empty;

        /// <summary>
        /// Get the device serial number.
        /// </summary>
        /// <returns>Serial number.</returns>
        public string SerialNumber()
        {
            return SerialNumber(null);
        }

        /// <summary>
        /// Get the device serial number.
        /// </summary>
        /// <param name="timeout">Time to wait for a response from the device</param>
        /// <returns>Serial number.</returns>
        public string SerialNumber(TimeSpan? timeout)
        {
            using (log.VerboseCall())
            {
                // A stored serial number is returned without device traffic until Disconnect
                // clears it.
                if (string.IsNullOrWhiteSpace(_serialNumber) == false)
                {
                    return _serialNumber;
                }
                try
                {
                    // Fills the model-name cache; the result is read from _modelName rather than
                    // the return value.
                    this.ModelName(timeout);
                    // For the one model string tested here, the serial number is read as the value
                    // of BE1_11_SN_KEY through a Read command; every other model uses the
                    // SerialNumber command.
                    if (this._modelName == "BE1-11")
                    {
                        List<KeyValuePair> kvps = new List<KeyValuePair>();
                        kvps.Add(new KeyValuePair(BE1_11_SN_KEY));
                        BinaryPacket packet = SendData(Commands.Read, CommandHeader.RequestFlags.Key | CommandHeader.RequestFlags.FinalPacket, kvps, NextTransactionID, timeout);
                        if (packet != null && packet.KVPs != null && packet.KVPs.Count > 0)
                        {
                            this._serialNumber = Encoding.ASCII.GetString(packet.KVPs[0].Value);
                            // An empty value returns "Unknown" instead of the empty string used
                            // for other failures.
                            if (this._serialNumber.Length > 0)
                            {
                                log.Debug("Read serial number as " + _serialNumber);
                                return _serialNumber;
                            }
                            else
                            {
                                log.Warn("Unable to read Serial Number.");
                                return "Unknown";
                            }
                        }
                    }
                    else
                    {
                        BinaryPacket packet = SendData(Commands.SerialNumber, CommandHeader.RequestFlags.FinalPacket, null, NextTransactionID, timeout);
                        if (packet != null && packet.KVPs != null && packet.KVPs.Count > 0)
                        {
                            this._serialNumber = Encoding.ASCII.GetString(packet.KVPs[0].Value);
                            // A reply of "DefaultSerial" is not returned by this branch; the call
                            // falls through to the warning and the empty-string result.
                            if (this._serialNumber != "DefaultSerial")
                            {
                                log.Debug("Read serial number as " + _serialNumber);
                                return _serialNumber;
                            }   
                        }
                    }
                }
                catch (Exception x)
                {
                    log.Error(x);
                }
                log.Warn("Could not obtain Serial Number");
                return string.Empty;
            }
        }


        /// <summary>
        /// Read all the settings key values.
        /// </summary>
        /// <param name="timeout">Timeout to await a response from the unit</param>
        /// <returns>List of keys.</returns>
        public List<KeyValuePair> ReadAllSettings(TimeSpan? timeout)
        {
            // Throws ConnectionClosedException when the link is down and TimeoutException when no
            // reply arrives. Timeouts are logged as warnings, everything else as errors, and all
            // are rethrown. The reply's keys are returned without checking per-key error codes.
            using (log.VerboseCall("ReadAllSettings"))
            {
                try
                {
                    if (IsConnected == false)
                    {
                        log.Warn("Client not connected");
                        throw new ConnectionClosedException();
                    }

                    BinaryPacket packet = SendData(Commands.AllSettings, CommandHeader.RequestFlags.FinalPacket, null, NextTransactionID, timeout);

                    if (packet == null)
                    {
                        throw new TimeoutException();
                    }

                    return packet.KVPs;
                }
                catch (TimeoutException x)
                {
                    log.Warn(x);
                    throw;
                }
                catch (Exception x)
                {
                    log.Error(x);
                    throw;
                }
            }
        }

        /// <summary>
        /// Read all the metering key values.
        /// </summary>
        /// <param name="timeout">Timeout to await a response from the unit</param>
        /// <returns>List of keys.</returns>
        public List<KeyValuePair> ReadAllMeterData(TimeSpan? timeout = null)
        {
            // Same flow as ReadAllSettings, with the AllMeterData command and an optional timeout.
            using (log.VerboseCall("ReadAllSettings"))
            {
                try
                {
                    if (IsConnected == false)
                    {
                        log.Warn("Client not connected");
                        throw new ConnectionClosedException();
                    }

                    BinaryPacket packet = SendData(Commands.AllMeterData, CommandHeader.RequestFlags.FinalPacket, null, NextTransactionID, timeout);

                    if (packet == null)
                    {
                        throw new TimeoutException();
                    }

                    return packet.KVPs;
                }
                catch (TimeoutException x)
                {
                    log.Warn(x);
                    throw;
                }
                catch (Exception x)
                {
                    log.Error(x);
                    throw;
                }
            }
        }

        /// <summary>
        /// Read all the metering key values.
        /// </summary>
        /// <param name="MeteringCommand">Command to used to read metering.</param>
        /// <param name="timeout">Timeout to await a response from the unit</param>
        /// <returns>List of keys.</returns>
        public List<KeyValuePair> ReadMetering(Commands MeteringCommand, TimeSpan? timeout)
        {
            using (log.VerboseCall("ReadMetering"))
            {
                // Only the three metering packet commands are accepted; anything else throws
                // before the connection is checked.
                if (MeteringCommand != Commands.MeterPacketHiMedLow && MeteringCommand != Commands.MeterPacketHiMed && MeteringCommand != Commands.MeterPacketHi)
                {
                    log.Error("Invalid Metering Command");
                    throw new ArgumentOutOfRangeException();
                }

                try
                {
                    log.Verbose("Request Metering " + MeteringCommand);
                    if (IsConnected == false)
                    {
                        log.Warn("Client not connected");
                        throw new ConnectionClosedException();
                    }
                    BinaryPacket packet = SendData(MeteringCommand, CommandHeader.RequestFlags.FinalPacket, null, NextTransactionID, timeout);

                    if (packet == null)
                    {
                        throw new TimeoutException();
                    }

                    // Keys are returned with no per-key error check, as in the other bulk reads.
                    return packet.KVPs;
                }
                catch (TimeoutException x)
                {
                    log.Warn(x);
                    throw;
                }
                catch (Exception x)
                {
                    log.Error(x);
                    throw;
                }
            }
        }

        /// <summary>
        /// Read the data from given keys.
        /// </summary>
        /// <param name="KVPs">List of keys to fill with relavent data</param>
        /// <param name="timeout">Timeout to await a response from the unit</param>
        /// <returns>List of keys.</returns>
        public List<KeyValuePair> Read(List<KeyValuePair> KVPs, TimeSpan? timeout)
        {
            // Every requested key must come back without error, otherwise an exception is thrown.
            // Errors take priority over missing keys.
            using (log.VerboseCall("Read"))
            {
                // The connection check sits outside the try, so ConnectionClosedException reaches
                // the caller without being logged by the catch blocks.
                if (IsConnected == false)
                {
                    log.Warn("Client not connected");
                    throw new ConnectionClosedException();
                }
                try
                {
                    // The ID is kept in a local so the timeout log can name the transaction.
                    ushort transID = NextTransactionID;
                    BinaryPacket packet = SendData(Commands.Read, CommandHeader.RequestFlags.Key | CommandHeader.RequestFlags.FinalPacket, KVPs, transID, timeout);

                    if (packet == null)
                    {
                        log.Warn(string.Format("Failed to receive packet for transaction: {0}", transID));
                        throw new TimeoutException();
                    }

                    // When the reply has no key list, the checks are skipped and null is returned.
                    if (packet.KVPs != null)
                    {
                        List<int> errorCodes = new List<int>();
                        List<uint> missingKeys = new List<uint>();
                        // Each requested key is looked up in the reply: present with a non-SUCCESS
                        // code adds its code, and absent adds its key number.
                        for (int i = 0; i < KVPs.Count; ++i)
                        {
                            if (packet.Contains(KVPs[i].Key) == true)
                            {
                                if (packet[KVPs[i].Key].ErrorCode != (int)ErrorCodes.SUCCESS)
                                {
                                    errorCodes.Add(packet[KVPs[i].Key].ErrorCode);
                                }
                            }
                            else
                            {
                                missingKeys.Add(KVPs[i].Key);
                            }
                        }

                        // Example: one key with an error and another key missing raises
                        // CommunicationErrorException, which carries every code and the reply's
                        // keys, not the IOException.
                        if (errorCodes.Count > 0)
                        {
                            throw new CommunicationErrorException(errorCodes.ToArray(), packet.KVPs);
                        }

                        if (missingKeys.Count > 0)
                        {
                            // Missing keys are reported only as a count; the general catch logs
                            // this as an error before rethrowing.
                            throw new System.IO.IOException(string.Format("Missing {0} keys in response from device", missingKeys.Count));
                        }
                    }

                    return packet.KVPs;
                }
                catch (TimeoutException x)
                {
                    log.Warn(x);
                    throw;
                }
                catch (CommunicationErrorException x)
                {
                    log.InfoFormat("CommunicationErrorException: Device error code {0}", x.ErrorCode);
                    throw;
                }
                catch (Exception x)
                {
                    log.Error(x);
                    throw;
                }
            }
        }

        /// <summary>
        /// Write the data from given keys.
        /// </summary>
        /// <param name="KVPs">List of keys to fill with relavent data</param>
        /// <param name="timeout">Timeout to await a response from the unit</param>
        /// <returns>List of keys.</returns>
        public List<KeyValuePair> Write(List<KeyValuePair> KVPs, TimeSpan? timeout)
        {
            using (log.VerboseCall("Write"))
            {
                // A null list is rejected before the connection check, with an ArgumentException.
                if (KVPs == null)
                {
                    log.Error("Keys & Data Mismatch");
                    throw new ArgumentException("Key/Data length mismatch");
                }

                if (IsConnected == false)
                {
                    log.Warn("Client not connected");
                    throw new ConnectionClosedException();
                }

                try
                {
                    ushort transID = NextTransactionID;
                    // Uses the Edit command, with Key and FinalPacket set, so the values travel in
                    // SendData's packets and the device's final reply ends the wait.
                    BinaryPacket packet = SendData(Commands.Edit, CommandHeader.RequestFlags.Key | CommandHeader.RequestFlags.FinalPacket, KVPs, transID, timeout);

                    if (packet == null)
                    {
                        log.Warn(string.Format("Failed to receive packet for transaction: {0}", transID));
                        throw new TimeoutException();
                    }

                    // Only per-key device error codes raise an exception on this path.
                    if (packet.KVPs != null)
                    {
                        List<int> errorCodes = new List<int>();
                        List<uint> missingKeys = new List<uint>();
                        for (int i = 0; i < KVPs.Count; ++i)
                        {
                            if (packet.Contains(KVPs[i].Key) == true)
                            {
                                if (packet[KVPs[i].Key].ErrorCode != (int)ErrorCodes.SUCCESS)
                                {
                                    errorCodes.Add(packet[KVPs[i].Key].ErrorCode);
                                }
                            }
                            else
                            {
                                missingKeys.Add(KVPs[i].Key);
                            }
                        }
                        
                        if (errorCodes.Count > 0)
                        {
                            throw new CommunicationErrorException(errorCodes.ToArray(), packet.KVPs);
                        }
                    }

                    return packet.KVPs;
                }
                catch (TimeoutException x)
                {
                    log.Warn(x);
                    throw;
                }
                catch (CommunicationErrorException x)
                {
                    log.InfoFormat("CommunicationErrorException: Device error code {0}", x.ErrorCode);
                    throw;
                }
                catch (Exception x)
                {
                    log.Error(x);
                    throw;
                }
            }
        }
        #endregion

        #region Key Info
        /// <summary>
        /// Read the key data type and flags.
        /// </summary>
        /// <param name="KVPs">List of keys to fill with relavent data</param>
        /// <param name="timeout">Timeout to await a response from the unit</param>
        /// <returns>List of keys.</returns>
        public List<KeyValuePair> ReadKeyInfo(List<KeyValuePair> KVPs, TimeSpan? timeout)
        {
            using (log.VerboseCall("ReadKeyInfo"))
            {
                // Same null-list and connection checks as Write, in the same order.
                if (KVPs == null)
                {
                    log.Error("Keys Empty");
                    throw new ArgumentException("Key/Data length mismatch");
                }

                if (IsConnected == false)
                {
                    log.Warn("Client not connected");
                    throw new ConnectionClosedException();
                }

                try
                {
                    ushort transID = NextTransactionID;
                    // DataType command; the reply's keys carry the type and flag data, and per-key
                    // errors are checked as in Write.
                    BinaryPacket packet = SendData(Commands.DataType, CommandHeader.RequestFlags.Key | CommandHeader.RequestFlags.FinalPacket, KVPs, transID, timeout);

                    if (packet == null)
                    {
                        log.Warn(string.Format("Failed to receive packet for transaction: {0}", transID));
                        throw new TimeoutException();
                    }

                    if (packet.KVPs != null)
                    {
                        List<int> errorCodes = new List<int>();
                        List<uint> missingKeys = new List<uint>();
                        for (int i = 0; i < KVPs.Count; ++i)
                        {
                            if (packet.Contains(KVPs[i].Key) == true)
                            {
                                if (packet[KVPs[i].Key].ErrorCode != (int)ErrorCodes.SUCCESS)
                                {
                                    errorCodes.Add(packet[KVPs[i].Key].ErrorCode);
                                }
                            }
                            else
                            {
                                missingKeys.Add(KVPs[i].Key);
                            }
                        }

                        if (errorCodes.Count > 0)
                        {
                            throw new CommunicationErrorException(errorCodes.ToArray(), packet.KVPs);
                        }
                    }

                    return packet.KVPs;
                }
                catch (TimeoutException x)
                {
                    log.Warn(x);
                    throw;
                }
                catch (CommunicationErrorException x)
                {
                    log.InfoFormat("CommunicationErrorException: Device error code {0}", x.ErrorCode);
                    throw;
                }
                catch (Exception x)
                {
                    log.Error(x);
                    throw;
                }
            }
        }
        #endregion

        #region Security
        /// <summary>
        /// Ask communication to go secure.
        /// </summary>
        /// <param name="cert">Output certificate.</param>
        /// <returns>Secure state.</returns>
        public SecurityState GoSecure(string hostname, bool IgnoreCertificateErrors, out X509Certificate cert)
        {
            // cert stays null on every path that returns before the client handshake.
            cert = null;

            try
            {
                // Reading the version may itself send a ModelName request the first time after a
                // connect; devices below version 1 get no Security traffic.
                if (DeviceBinaryProtocolVersion < 1)
                {
                    return SecurityState.NotSupported;
                }

                // The packet is built by hand instead of through SendData, so the client's timeout
                // is not changed here.
                BinaryPacket packet = new BinaryPacket();
                packet.Header = new CommandHeader();
                packet.Header.Command = Commands.Security;
                packet.Header.RequestFlag = CommandHeader.RequestFlags.FinalPacket;
                packet.Header.ResponseFlag = CommandHeader.ResponseFlags.None;
                packet.Header.TransactionID = NextTransactionID;
                packet.Header.TotalLength = 0;
                packet.ClearKVPs();
                // Step 1 sends the Switch key with the value 1 in network byte order and waits for
                // the reply.
                packet.KVPs.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.Switch, NetPortable.htonl(1)));

                BinaryPacket rtnPacket = new BinaryPacket();
                SendPacket(packet, ref rtnPacket, true);

                packet.ClearKVPs();                
                // An error reply to step 1 means the device declines, and the link is left
                // unsecured.
                if (rtnPacket.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
                {
                    return SecurityState.NotSupported;
                }

                // Step 2 uses a new ID with the value 2 and is sent without waiting, then the
                // client runs its own secure handshake with the host name; steps 3 and -1 below
                // keep this ID.
                packet.Header.TransactionID = NextTransactionID;
                packet.KVPs.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.Switch, NetPortable.htonl(2)));
                SendPacket(packet, ref rtnPacket, false);

                SecurityState state = _client.GoSecure(hostname, IgnoreCertificateErrors, out cert);

                // Value 3 is sent when the handshake succeeded or certificate errors are ignored;
                // otherwise the request goes out with ErrorFlag and -1, and the client drops its
                // secure layer. The handshake state is returned either way.
                if (state == SecurityState.Secure || IgnoreCertificateErrors)
                {
                    packet.ClearKVPs();
                    packet.KVPs.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.Switch, NetPortable.htonl(3)));
                    SendPacket(packet, ref rtnPacket, false);
                }
                else
                {
                    packet.Header.ResponseFlag = CommandHeader.ResponseFlags.ErrorFlag;
                    packet.ClearKVPs();
                    packet.KVPs.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.Switch, NetPortable.htonl(-1)));
                    SendPacket(packet, ref rtnPacket, false);
                    _client.RemoveSecure();
                }

                return state;
            }
            catch (Exception x)
            {
                log.Error(x);
                return SecurityState.NotSupported;
            }
        }

        /// <summary>
        /// Get the security capability of devices.
        /// </summary>
        /// <param name="CheckEnabled">Check only for enabled mode.</param>
        /// <param name="timeout">Timeout</param>
        /// <returns>Supported</returns>
        public bool SecureCapability(bool CheckEnabled, TimeSpan? timeout = null)
        {
            // Returns false without traffic when the link is down, the interface cannot go secure,
            // or the device is below protocol version 1.
            try
            {
                if (IsConnected == false || _client.InterfaceSupportSecure() == false)
                {
                    return false;
                }

                if (DeviceBinaryProtocolVersion < 1)
                {
                    return false;
                }

                List<KeyValuePair> kvps = new List<KeyValuePair>();
                // CheckEnabled chooses which Security key is asked for: the one for enabled mode
                // or the one for capability.
                uint key = CheckEnabled ? (uint)Basler.Communication.BinaryProtocol.SecurityKeys.Enabled : (uint)Basler.Communication.BinaryProtocol.SecurityKeys.Capability;
                kvps.Add(new KeyValuePair(key));
                BinaryPacket packet = SendData(Commands.Security, CommandHeader.RequestFlags.Key | CommandHeader.RequestFlags.FinalPacket, kvps, NextTransactionID, timeout);

                // True only for a reply without ErrorFlag whose first key is the one requested and
                // whose value decodes to 1 in network order. A null reply throws inside the try
                // and ends as false.
                if (packet.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag) == false && packet.KVPcount > 0 && packet.KVPs[0].Key == key && packet.KVPs[0].Value != null && NetPortable.ntohl(packet.KVPs[0].Value) == 1)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception x)
            {
                log.Error(x);
                return false;
            }
        }

        /// <summary>
        /// Get the device security keys.
        /// </summary>
        /// <param name="PrivateKey">Private key.</param>
        /// <param name="Certificate">Certificate to use.</param>
        /// <param name="CACerts">Certificate authorities to trust.</param>
        /// <param name="timeout">Timeout</param>
        /// <returns>Success of operation</returns>
        public bool SecurityKeys(out SecureConnectionCertTypes CertType, out uint PrivateKey, out uint Certificate, out List<uint> CACerts, TimeSpan? timeout = null)
        {
            // The outputs are set first, so every false return leaves them at these defaults.
            PrivateKey = 0;
            Certificate = 0;
            CertType = SecureConnectionCertTypes.Pem;
            CACerts = new List<uint>();
            try
            {
                if (IsConnected == false || DeviceBinaryProtocolVersion < 1)
                {
                    return false;
                }

                List<KeyValuePair> kvps = new List<KeyValuePair>();
                // Requests keys 3, 4, 2 and 17 in one Security read.
                kvps.Add(new KeyValuePair(3));
                kvps.Add(new KeyValuePair(4));
                kvps.Add(new KeyValuePair(2));
                kvps.Add(new KeyValuePair(17));
                BinaryPacket packet = SendData(Commands.Security, CommandHeader.RequestFlags.Key | CommandHeader.RequestFlags.FinalPacket, kvps, NextTransactionID, timeout);

                // At least three keys must come back, and keys 3, 4 and 2 must each be present,
                // error-free and have a value.
                if (packet.KVPcount >= 3)
                {
                    if (packet[3u] != null && packet[3u].ErrorCode == 0 && packet[3u].Value != null && packet[4u] != null && packet[4u].ErrorCode == 0 && packet[4u].Value != null && packet[2u] != null && packet[2u].ErrorCode == 0 && packet[2u].Value != null)
                    {
                        // Keys 3, 4 and 2 fill PrivateKey, Certificate and CertType, each decoded
                        // from network byte order.
                        PrivateKey = NetPortable.ntohul(packet[3u].Value);
                        Certificate = NetPortable.ntohul(packet[4u].Value);
                        CertType = (SecureConnectionCertTypes)NetPortable.ntohul(packet[2u].Value);

                        // Every error-free entry for key 17 adds one value, so a reply with
                        // several such entries fills CACerts with several values.
                        for (int i = 0; i < packet.KVPcount; ++i)
                        {
                            if (packet.KVPs[i].Key == 17 && packet.KVPs[i].ErrorCode == 0)
                            {
                                CACerts.Add(NetPortable.ntohul(packet.KVPs[i].Value));
                            }
                        }

                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            catch (Exception x)
            {
                log.Error(x);
                return false;
            }
        }
        #endregion

        #region Forward connection
        /// <summary>
        /// Key 0 carries the address converted to the IP_ADDRESS byte form and key 1 the port in
        /// network order, sent with a fixed 30 s timeout. On an error reply the device's code from
        /// key 0 is returned, or 3 when the reply has no keys. Any exception, including a null
        /// reply, gives UNKNOWN_ERROR.
        /// </summary>
        public ForwardConnectionResponse ForwardConnection(IPAddress ip, ushort port)
        {
            try
            {
                if (DeviceBinaryProtocolVersion < 1)
                {
                    return ForwardConnectionResponse.UNKNOWN_ERROR;
                }

                List<KeyValuePair> Pkvps = new List<KeyValuePair>();
                Pkvps.Add(new KeyValuePair(0, ConvertBP.ConvertValue(ip.ToString(), BEType.IP_ADDRESS)));
                Pkvps.Add(new KeyValuePair(1, NetPortable.htons(port)));
                BinaryPacket pkt = SendData(Commands.ForwardConnection, CommandHeader.RequestFlags.FinalPacket, Pkvps, NextTransactionID, new TimeSpan(0, 0, 30));

                if (pkt.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
                {
                    return (ForwardConnectionResponse)(pkt.KVPcount > 0 ? NetPortable.ntohl(pkt[0u].Value) : 3);
                }

                // Only a reply without ErrorFlag leads to the client's SetupSecondSecure.
                _client.SetupSecondSecure();
                return ForwardConnectionResponse.CONNECTED;
            }
            catch (Exception x)
            {
                log.Warn(x);
                return ForwardConnectionResponse.UNKNOWN_ERROR;
            }
        }
        #endregion

        #region Version Number Logic

        /// <summary>
        /// -1 means not yet asked; Disconnect sets it back to -1.
        /// </summary>
        private int _deviceVersion = -1;
        /// <summary>
        /// Get the version of the Binary protocol the device
        /// supports.
        /// </summary>
        public int DeviceBinaryProtocolVersion
        {
            get
            {
                using (log.VerboseCall("DeviceBinaryProtocolVersion"))
                {
                    if (_deviceVersion == -1)
                    {
                        // Set to 0 before the query, so a failed or unanswered query leaves 0 and
                        // is not tried again until Disconnect resets the value to -1.
                        _deviceVersion = 0;
                        try
                        {
                            // Sends a ModelName command, the same as ModelName but without
                            // touching its cache, and looks for key 1 in the reply.
                            BinaryPacket packet = SendData(Commands.ModelName, CommandHeader.RequestFlags.None, null, NextTransactionID, null);

                            if (packet != null && packet.KVPs != null && packet.KVPs.Count > 0)
                            {
                                foreach (KeyValuePair kvp in packet.KVPs)
                                {
                                    // Key 1's value is read in network byte order; if several
                                    // key-1 entries arrive, the last one wins.
                                    if (kvp.Key == 1u)
                                    {
                                        _deviceVersion = NetPortable.ntohl(kvp.Value);
                                    }
                                }
                            }
                        }
                        catch (Exception x)
                        {
                            log.Error(x);
                        }
                    }
                    return _deviceVersion;
                }
            }
        }

        /// <summary>
        /// One flag per name in the Commands enum, indexed by the command's integer value.
        /// </summary>
        private bool[] supportedCommands = new bool[Enum.GetNames(typeof(Commands)).Length];
        public bool RemoteCommandSupported(Commands Command)
        {
            // Only a cached true short-circuits; a stored false leads to a fresh Capability
            // request on the next call, unless the version check below answers first.
            if (supportedCommands[(int)Command] == true)
            {
                return true;
            }

            if (DeviceBinaryProtocolVersion <= 0)
            {
                return supportedCommands[(int)Command] = false;
            }

            BinaryPacket packet = SendData(Commands.Capability, CommandHeader.RequestFlags.None, null, NextTransactionID, null);

            if (packet == null)
            {
                return supportedCommands[(int)Command] = false;
            }

            // Looks for the reply key whose number equals the command's value; List.Find returns
            // null when there is none.
            KeyValuePair kvp = packet.KVPs.Find(x => x.Key == (uint)Command);

            if (kvp == null || kvp.Value.Length < 1)
            {
                return supportedCommands[(int)Command] = false;
            }

            // Supported means the first byte of the key's value is above zero.
            return supportedCommands[(int)Command] = kvp.Value[0] > 0;
        }
        #endregion

        #region Remote discover
        /// <summary>
        /// Allows remote discover of 490 devices.
        /// </summary>
        /// <param name="responses">Responses list.</param>
        /// <param name="discoveryTimeMs">Period of time to wait in MS.</param>
        /// <param name="timeout">Timeout to await the last response in MS.</param>
        /// <returns>Success.</returns>
        public bool RemoteDiscover(out List<string> responses, int discoveryTimeMs, TimeSpan? timeout = null)
        {
            // responses is always a list, empty on every false return.
            responses = new List<string>();
            try
            {
                if (DeviceBinaryProtocolVersion <= 0)
                {
                    return false;
                }

                List<KeyValuePair> kvps = new List<KeyValuePair>();

                if (timeout == null)
                {
                    // The default wait is _timeout plus the discovery period. Example: 5 s plus
                    // 3000 ms gives 8 s, so the reply can arrive after the device's listening
                    // window ends.
                    timeout = _timeout.Add(new TimeSpan(0, 0, 0, 0, discoveryTimeMs));
                }

                // The discovery period in milliseconds goes to the device as key 0, in network
                // byte order.
                kvps.Add(new KeyValuePair(0, NetPortable.htonl(discoveryTimeMs)));
                BinaryPacket packet = SendData(Commands.Discovery, CommandHeader.RequestFlags.Key | CommandHeader.RequestFlags.FinalPacket, kvps, NextTransactionID, timeout);

                if (packet == null || packet.KVPcount <= 0 || packet.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
                {
                    return false;
                }

                foreach (KeyValuePair kvp in packet.KVPs)
                {
                    // Each key with a non-empty value becomes one response string; empty values
                    // are skipped.
                    if (kvp.Value.Length > 0)
                    {
                        responses.Add(ConvertBP.GetValueAsString(BEType.STRING, kvp.Value));
                    }
                }

                return true;
            }
            catch (Exception x)
            {
                log.Error(x);
                return false;
            }
        }
        #endregion
    }
}
