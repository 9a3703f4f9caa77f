/*
 * Carries byte streams over a serial port in two ways: Framing wraps each write in a checksummed
 * frame from ProtocolFramingMethods and runs a stop-and-wait exchange with a one-bit alternating
 * sequence number, while Modem drives a dial-up modem with AT commands over a port supplied by the
 * caller. In Framing, Write and WriteReset send a frame through WriteFrame and block on
 * _writehandle until the serial DataReceived handler sees the matching acknowledgement. The same
 * handler unescapes incoming bytes, acknowledges data frames and appends their payload to
 * _dataqueue, which Read drains. The handler ignores input until event_enabled is set, which
 * WriteReset does. Modem runs a fixed reset, configure and dial sequence, paces each step with
 * timer-based delays, and parses numeric result codes to set ConnectionSuccessful and LastError.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using Basler.TracerX;
using LibUsbDotNet;
using LibUsbDotNet.DeviceNotify;
using LibUsbDotNet.Main;
using Basler;

namespace Basler.Communication
{
    namespace BinaryProtocol
    {
        #region Framing

        /// <summary>
        /// Stop-and-wait link over one SerialPort: Connect opens the port and by default performs a
        /// reset handshake, and after that each Write must be acknowledged before the sequence bit
        /// flips. Writers are serialised by _writelock and readers by _readlock. All raw port I/O
        /// is serialised by a lock on the port object itself, so acks sent from the receive thread
        /// never interleave with outgoing frames.
        /// </summary>
        internal class Framing : IConnection
        {
            #region Fields

            protected static readonly Logger log = Logger.GetLogger(
                "Basler.Communication.BinaryProtocol.Framing");

            /// <summary>
            /// Limit in ms for each single wait in Read; a Read that keeps receiving frames can
            /// block longer in total, because each frame starts a new wait.
            /// </summary>
            private int _timeout = 5000;

            /// <summary>
            /// Used both as the SerialPort read timeout and as the settling pause after Open,
            /// before the buffers are discarded.
            /// </summary>
            private const int PORT_READ_TIMEOUT = 500;

            /// <summary>
            /// A port.Write blocked longer than this, for example by flow control, ends in an
            /// exception from LowLevelWrite rather than in a false result.
            /// </summary>
            private const int PORT_WRITE_TIMEOUT = 17500;

            /// <summary>
            /// Number of transmissions of one frame before WriteFrame gives up: the first send plus
            /// two retransmissions.
            /// </summary>
            private const int MAX_RETRANSMIT = 3;

            /// <summary>
            /// Null whenever the link is closed; Connected, DataAvailable and AvailableDataAmount
            /// test for that, but LowLevelWrite and LowLevelRead lock on it, so they need an open
            /// connection.
            /// </summary>
            internal SerialPort port = null;

            /// <summary>
            /// Payload bytes of accepted data frames, filled by the receive handler and drained in
            /// order by Read; both sides lock on this queue.
            /// </summary>
            private readonly Queue<byte> _dataqueue = new Queue<byte>();

            /// <summary>
            /// Manual-reset signal set by the receive handler when an ack carrying the current
            /// _writeseq arrives; WriteFrame resets it before each send so an earlier ack cannot
            /// satisfy a new wait.
            /// </summary>
            private EventWaitHandle _writehandle = new
                              EventWaitHandle(false, EventResetMode.ManualReset);

            /// <summary>
            /// Manual-reset signal set after each received data frame, duplicates included; Read
            /// waits on it while _dataqueue holds fewer bytes than requested.
            /// </summary>
            private EventWaitHandle _readhandle = new
                              EventWaitHandle(false, EventResetMode.ManualReset);

            /// <summary>
            /// Serialises Write so that one frame's send, ack wait and sequence toggle finish
            /// before the next frame starts.
            /// </summary>
            private object _writelock = new object();

            private object _readlock = new object();

            /// <summary>
            /// Alternating bit (0 or 1) placed in outgoing data frames and matched against incoming
            /// acks; it flips only after an acknowledged write and returns to 0 on WriteReset.
            /// </summary>
            private int _writeseq = 0;

            /// <summary>
            /// Bit expected on the next new data frame; a frame carrying the other bit is treated
            /// as a retransmission, which is acknowledged but not queued again.
            /// </summary>
            private int _readseq = 0;

            /// <summary>
            /// Ack wait in ms for each attempt, set by Connect: 5000 for a modem link, 1000
            /// otherwise. With three attempts, a failing write takes about 3 s, or about 15 s over
            /// a modem, before the reset is tried.
            /// </summary>
            private int _ackTimeout = 0;

            /// <summary>
            /// Count of failed ack waits for the frame in flight; zeroed by a successful WriteFrame
            /// and by WriteReset.
            /// </summary>
            private int _retransmit_count = 0;

            /// <summary>
            /// Gate for the receive handler; while it is false, incoming bytes stay unread in the
            /// port buffer.
            /// </summary>
            private bool event_enabled = false;

            /// <summary>
            /// True when the last byte received was the escape byte, so the next byte is taken
            /// literally; it persists across DataReceived events, so an escape split between two
            /// events still decodes.
            /// </summary>
            private bool _esc = false;
            /// <summary>
            /// Unescaped bytes of the frame being received, up to but not including its end marker;
            /// cleared after each end marker, whether or not the frame parses.
            /// </summary>
            private readonly Queue<byte> _readqueue = new Queue<byte>();

            #endregion

            #region Properties

            /// <summary>
            /// Exposes event_enabled; Connect with reset false leaves it unchanged, so a caller
            /// that skips the reset has to set it to true before frames can be received.
            /// </summary>
            public bool HandleSerialDataReceivedEvent
            {
                get { return event_enabled; }
                set { event_enabled = value; }
            }

            /// <summary>
            /// The timeout period in ms used for all blocking calls.
            /// </summary>
            public override int Timeout
            {
                get { return _timeout; }
                set { _timeout = value; }
            }

            public override bool Connected
            {
                get { return port != null && port.IsOpen; }
            }

            /// <summary>
            /// Counts only raw bytes in the port's input buffer; bytes the handler has already
            /// decoded into _dataqueue are not included.
            /// </summary>
            public bool DataAvailable
            {
                get
                {
                    return port != null && port.IsOpen && port.BytesToRead > 0;
                }
            }

            /// <summary>
            /// Raw byte count in the port's input buffer, or 0 when closed; frame payloads already
            /// moved into _dataqueue are not counted.
            /// </summary>
            public int AvailableDataAmount
            {
                get
                {
                    int ret = 0;
                    if (port != null && port.IsOpen)
                    {
                        ret = port.BytesToRead;
                    }

                    return ret;
                }
            }

            #endregion

            #region Methods

            /// <summary>
            /// Replaces any current connection with a new port using the given settings. The order
            /// matters: the handler is attached before Open, the port settles for PORT_READ_TIMEOUT
            /// ms, and both buffers are discarded so bytes from the opening are not parsed. Only
            /// after that is the reset handshake sent.
            /// </summary>
            public void Connect(string portName, int baudRate, Parity parity,
                                int dataBits, StopBits stopBits, bool handShaking,
                                bool reset = true, bool isModem = false,
                                Handshake handShakeType = Handshake.RequestToSend)
            {
                using (log.VerboseCall("Connect"))
                {
                    /* Close the connection if server is trying to connect twice to the same
                     * camera.
                     */
                    if (Connected)
                    {
                        Close();
                    }
                     // Clear the data received before the connection.
                    _dataqueue.Clear();

                    port = new SerialPort(portName, baudRate, parity, dataBits,
                                          stopBits);
                    port.ReadTimeout = PORT_READ_TIMEOUT;
                    port.DataReceived += SerialDataReceivedEventHandler;
                    if (handShaking)
                    {
                        port.Handshake = handShakeType;

                        port.RtsEnable = true;
                    }
                    else
                    {
                        port.Handshake = Handshake.None;
                    }

                    // Modem links get DTR and RTS asserted and a 5000 ms ack wait; direct links
                    // wait 1000 ms per attempt.
                    if (isModem)
                    {
                        // For modem set both DTR and RTS to TRUE
                        port.DtrEnable = true;
                        port.RtsEnable = true;
                        _ackTimeout = 5000;
                    }
                    else
                    {
                        _ackTimeout = 1000;
                    }

                    port.WriteTimeout = PORT_WRITE_TIMEOUT;
                    try
                    {
                        port.Open();
                    }
                    catch (UnauthorizedAccessException e)
                    {
                        // An UnauthorizedAccessException from Open, which .NET raises when the
                        // port is already open elsewhere, is reported as ConnectionInUse with the
                        // original as the inner exception.
                        throw new ConnectionException(
                       ConnectionException.Reason.ConnectionInUse,
                       "Could not open Framing Port " + portName, e);
                    }

                    Thread.Sleep(PORT_READ_TIMEOUT);

                    port.DiscardInBuffer();
                    port.DiscardOutBuffer();

                    // WriteReset zeroes both sequence bits and enables the receive handler; if its
                    // reset frame gets no ack after three tries, Connect throws a Timeout
                    // ConnectionException.
                    if (reset && !WriteReset())
                    {
                        throw new
                            ConnectionException(
                            ConnectionException.Reason.Timeout,
                            "Timeout reseting frame.");
                    }
                }
            }

            /// <summary>
            /// Closes the base stream before the port and ignores the two exceptions a closed or
            /// removed device can raise there, so the finally block can still close the port and
            /// detach the handler. Calling it when already closed only sets port to null again.
            /// </summary>
            public override void Close()
            {
                using (log.VerboseCall("Close"))
                {
                    // Dispose the iosequence and close connection.
                    if (port != null)
                    {
                        try
                        {
                            if (port.IsOpen && port.BaseStream != null)
                            {
                                port.BaseStream.Close();
                            }
                        }
                        catch (ObjectDisposedException)
                        {
                            ; // Stream has already been closed and disposed
                        }
                        catch (UnauthorizedAccessException)
                        {
                            ;
                        }
                        finally
                        {
                            // Both conditions are checked since an exception occurred when IsOpen is false.
                            if (port != null)
                            {
                                if (port.IsOpen)
                                {
                                    port.Close();
                                }

                                port.DataReceived -= SerialDataReceivedEventHandler;
                            }
                        }
                    }

                    port = null;
                }
            }

            /// <summary>
            /// Sends one data frame holding size bytes of buffer from offset and blocks until it is
            /// acknowledged or WriteFrame gives up. It returns false if formatting fails or no ack
            /// arrives. In the second case WriteFrame has also sent a reset, so both sequence bits
            /// are back to 0, and the payload is not resent here.
            /// </summary>
            public override bool Write(byte[] buffer, int offset, int size)
            {
                using (log.VerboseCall("Write"))
                {
                    bool status = false;

                    lock (_writelock)
                    {
                        // Format the frame
                        byte[] frame;
                        if (ProtocolFramingMethods.FormatFrame(
                            ProtocolFramingMethods.CopyBuffer(buffer, size, offset),
                            out frame, _writeseq, ProtocolFramingMethods.OptionTypes.DataFrame))
                        {
                            _readhandle.Reset();
                            // Write the frame
                            status = WriteFrame(frame, false);

                            // Increment the sequence count in the bank after a valid write
                            if (status)
                            {
                                // Flipping only after an ack keeps this bit in step with the
                                // receiver, whose _readseq also flips only when it accepts a new
                                // frame; for example 0 becomes 1 after the first acknowledged
                                // write.
                                _writeseq = (_writeseq == 0) ? 1 : 0;
                            }
                        }
                    }
                    return status;
                }
            }

            /// <summary>
            /// Write the given frame and wait for its acknowledgement, retransmitting on timeout.
            /// </summary>
            /// <param name="frame">Frame to write</param>
            /// <param name="isReset">True if the frame is a reset frame</param>
            /// <returns>True if the frame was acknowledged</returns>
            private bool WriteFrame(byte[] frame, bool isReset)
            {
                using (log.VerboseCall("Write Frame"))
                {
                    // Reset before the first send so only an ack arriving from now on counts;
                    // because the handle is manual-reset, an ack that lands before WaitOne starts
                    // still completes the wait.
                    _writehandle.Reset();

                    // Attempt to send the buffer
                    LowLevelWrite(frame, 0, frame.Length);

                    // The count grows only after a failed wait, so the loop runs the wait at most
                    // three times and an ack on any of them passes the check below.
                    while (!_writehandle.WaitOne(_ackTimeout) &&
                        ++_retransmit_count < Framing.MAX_RETRANSMIT)
                    {
                        // Retry on failure to receive ack
                        log.Info("Retransmit frame");
                        // Each retransmission resends the identical frame with the same sequence
                        // bit, so a receiver that already accepted it only acknowledges it again.
                        _writehandle.Reset();
                        LowLevelWrite(frame, 0, frame.Length);
                    }
                    // Determine if the frame send was successful
                    if (_retransmit_count < Framing.MAX_RETRANSMIT)
                    {
                        // Success on any of the three waits clears the counter for the next frame.
                        _retransmit_count = 0;
                        return true;
                    }
                    else
                    {
                        // Reaching here means _retransmit_count has reached MAX_RETRANSMIT after
                        // three unanswered waits.
                        log.Info("Failed to send frame");
                        // Reset connection after too many retries
                        if (!isReset)
                        {
                            // A failed data frame triggers one reset attempt; a failed reset frame
                            // is not followed by another reset.
                            WriteReset();
                        }
                        return false;
                    }
                }
            }

            /// <summary>
            /// Writes raw bytes with no framing and logs them as hex at debug level. The lock on
            /// port serialises this with acks sent from the receive thread. It returns true
            /// unconditionally, because a failed port.Write throws instead.
            /// </summary>
            public override bool LowLevelWrite(byte[] buffer, int offset, int size)
            {
                using (log.VerboseCall("LowLevelWrite"))
                {
                    /* Logging all written data if logging mode is [debug or above].
                     * Added a DebugFomat below which writes {0} when Logging mode is Debug or above.
                     */
                    log.DebugFormat("Write: {0}", NetPortable.GetByteHex(buffer, size, offset));

                    /* Synchronizing the port object on which operations like Open() and Close() are performed. 
                     */
                    lock (port)
                    {
                        port.Write(buffer, offset, size);
                    }

                    return true;
                }
            }

            /// <summary>
            /// Reads raw bytes straight from the port, bypassing the framing and _dataqueue, and
            /// returns the count port.Read gave, which can be less than size. With the 500 ms read
            /// timeout, port.Read throws TimeoutException when nothing arrives.
            /// </summary>
            public override int LowLevelRead(byte[] buffer, int offset, int size)
            {
                using (log.VerboseCall("LowLevelRead"))
                {
                    int n;

                    lock (port)
                    {
                        n = port.Read(buffer, offset, size);
                    }
                    if (n > 0)
                    {
                        log.DebugFormat("Read: {0}", NetPortable.GetByteHex(buffer, n, offset));
                    }
                    else
                    {
                        log.DebugFormat("Read returned {0}", n);
                    }
                    return n;
                }
            }

            /// <summary>
            /// Sends a reset frame with sequence 0 after zeroing both sequence bits and the retry
            /// count, and returns whether it was acknowledged. It takes no lock itself; WriteFrame
            /// calls it while Write still holds _writelock. Enabling the handler first lets the
            /// reset's ack be seen.
            /// </summary>
            public bool WriteReset()
            {
                using (log.VerboseCall("Write Reset"))
                {
                    _writeseq = 0;
                    _readseq = 0;
                    _retransmit_count = 0;
                    event_enabled = true;

                    // Format the frame
                    byte[] frame;
                    if (ProtocolFramingMethods.FormatFrame(
                        null, out frame, _writeseq, ProtocolFramingMethods.OptionTypes.Reset))
                    {
                        return WriteFrame(frame, true);
                    }
                    else
                    {
                        return false;
                    }
                }
            }

            /// <summary>
            /// Copies exactly size bytes from _dataqueue into buffer at offset, or throws
            /// TimeoutException. Each wait lasts up to Timeout ms and every frame starts a new one.
            /// For example, with size 10 and 4 bytes queued, a 3-byte frame raises the count to 7
            /// and starts a new wait; if no further frame arrives within Timeout, the call throws
            /// and the 7 bytes stay queued for the next Read.
            /// </summary>
            public override int Read(byte[] buffer, int offset, int size)
            {
                using (log.VerboseCall("Read"))
                {
                    lock (_readlock)
                    {
                        // If the total number of requested bytes is not available, wait
                        bool wait = true;
                        while (_dataqueue.Count < size && wait != false)
                        {
                            wait = _readhandle.WaitOne(Timeout);

                            // Reset after each successful wait so the next pass blocks until
                            // another frame arrives.
                            if (wait)
                            {
                                _readhandle.Reset();
                            }
                        }

                        if (_dataqueue.Count < size)
                        {
                            log.DebugFormat("Expected {0} bytes got {1} bytes", size,
                                            _dataqueue.Count);
                            throw new TimeoutException("Timeout In Framing Read");
                        }
                        // Put the bytes in the queue into the buffer
                        lock (_dataqueue)
                        {
                            for (int i = 0; i < size; i++)
                            {
                                // The receive thread writes _dataqueue under this lock, not under _readlock.
                                buffer[i + offset] = _dataqueue.Dequeue();
                            }
                        }
                        return size;
                    }
                }
            }

            #endregion

            #region Event Handlers

            /// <summary>
            /// Runs on the SerialPort's event thread. Bytes go one at a time to IsEndOfFrame, which
            /// unescapes them into _readqueue and reports an unescaped end marker; each complete
            /// frame is then parsed and handled by type. Bytes after the last end marker stay in
            /// _readqueue for the next event.
            /// </summary>
            private void SerialDataReceivedEventHandler(object sender,
                                       SerialDataReceivedEventArgs e)
            {
                // Returning here leaves the bytes in the port's input buffer, where a later event
                // with handling enabled, or LowLevelRead, will find them.
                if (!event_enabled)
                {
                    return;
                }
                try
                {
                    while (port.BytesToRead > 0)
                    {
                        int aByte = port.ReadByte();
                        /* There is a very remote chance for -1 as int value with match to a byte which
                         * can lead ambiguity in serial data. Reading as a byte removes that issue.
                         * Here aByte will never be -1.
                         */
                        if (aByte >= 0 && ProtocolFramingMethods.IsEndOfFrame((byte)aByte, _readqueue, ref _esc))
                        {
                            byte[] data;
                            byte[] frame1 = _readqueue.ToArray();
                            log.DebugFormat("Frame Found: {0}",
                                            NetPortable.GetByteHex(frame1, frame1.Length));

                            ProtocolFramingMethods.OptionTypes type;
                            byte seq;
                            // A frame that fails the size, start-marker or CRC checks is dropped
                            // without an ack, so the sender's ack wait times out and it
                            // retransmits.
                            if (ProtocolFramingMethods.ParseFrame(frame1, out data,
                                                                  out type, out seq))
                            {
                                int i;
                                switch (type)
                                {
                                    case ProtocolFramingMethods.OptionTypes.DataFrame:
                                        log.Debug("Data Frame");
                                        // A frame with the expected bit is new: its payload is
                                        // queued and the expected bit flips. A frame with the
                                        // other bit is a retransmission whose ack was lost, and a
                                        // frame with no payload gives null data; neither is
                                        // queued, and neither flips the bit.
                                        if (seq == _readseq && data != null)
                                        {
                                            _readseq = (_readseq == 0) ? 1 : 0;
                                            // Parse the data into the queue
                                            lock (_dataqueue)
                                            {
                                                for (i = 0; i < data.Length; i++)
                                                {
                                                    _dataqueue.Enqueue(data[i]);
                                                }
                                            }
                                        }
                                        // Send the ack frame regardless
                                        byte[] ackFrame;
                                        // The ack echoes the received frame's own bit, so a
                                        // retransmitted duplicate is acknowledged again and the
                                        // sender can move on.
                                        if (
                                            ProtocolFramingMethods.FormatFrame(null,
                                                out ackFrame, seq,
                                                ProtocolFramingMethods.OptionTypes.
                                                    AckFrame))
                                        {
                                            LowLevelWrite(ackFrame, 0, ackFrame.Length);
                                        }

                                        // Assert flag on successful reception
                                        _readhandle.Set();
                                        break;

                                    case ProtocolFramingMethods.OptionTypes.AckFrame:
                                        log.Debug("Ack Frame");
                                        // Assert flag on success ack reception
                                        if (seq == _writeseq)
                                        {
                                            // An ack whose bit differs from _writeseq belongs to
                                            // an earlier frame and is ignored.
                                            _writehandle.Set();
                                        }
                                        break;

                                    // Reset and reserved frame types land here and are only
                                    // logged; a received reset changes neither _readseq nor
                                    // _writeseq.
                                    default:
                                        log.Error("Invalid Frame Type");
                                        break;
                                }
                            }

                            // Cleared after every end marker, so the bytes of a bad frame cannot
                            // become the start of the next one.
                            _readqueue.Clear();
                        }
                    }

                    if (_readqueue.Count > 0)
                    {
                        log.VerboseFormat("Data left if queue {0}",
                                          NetPortable.GetByteHex(_readqueue.ToArray(), -1, 0));

                    }
                }
                catch (Exception ex)
                {
                    // Exceptions are logged and not rethrown from the event thread; bytes this
                    // event had not yet read stay in the port buffer.
                    log.Error(ex);
                }
            }

            #endregion
        }

        #endregion

        #region Modem

        /// <summary>
        /// Dials out through an AT-command modem on a SerialPort opened by the caller.
        /// DoModemConnection runs a fixed sequence: escape to command mode, ATZ0, AT&amp;F, the
        /// optional init string, ATE0, ATV0M1L3Q0X4, then ATD plus the number. Each command is
        /// preceded by a pause and followed by a delay, and ParseData turns the numeric reply into
        /// ConnectionSuccessful, ModemStatus and LastError.
        /// </summary>
        internal class Modem
        {
            /// <summary>
            /// Wait in ms for the dial reply; running out throws TimeoutException from
            /// DoModemConnection.
            /// </summary>
            public const int CONNECTION_TIMEOUT_MS = 75000;

            /// <summary>
            /// Set false on entry to DoModemConnection and DoModemDisconnection and true on exit,
            /// except when DoModemConnection exits through a TimeoutException, which leaves it
            /// false. A nested disconnection started by an error reply sets it true before the
            /// outer call ends.
            /// </summary>
            public bool ConnectionDisconnectionTaskComplete = false;

            private struct Constants
            {
                internal const string CrLf = "\r\n";
                internal const string Cr = "\r";
                internal const string Lf = "\n";
            }

            
            private struct Commands
            {
                internal const string SEND_AT = "AT";
                internal const string SEND_VERBOSE = "V1";
                internal const string SEND_TERSE = "V0";
                internal const string DIAL_NUMBER = "D";
                internal const string HANGUP = "H";
                internal const string DEFAULT_BAUD = "9600";
                internal const string SEND_REBOOT = "Z0";
                internal const string SEND_LOCAL_ECHO_OFF = "E0";
                internal const string SEND_ONLINE_ECHO_OFF = "F0";
                internal const string SEND_DISPLAY_RESULT_CODE = "Q0";
                internal const string SEND_RESULT_CODE_AFTER_OP = "X4";
                internal const string SEND_SPKR_ON = "M1";
                internal const string SEND_SPKR_VOL = "L3";
                internal const string SEND_FACTORY_DEFAULTS = "&F";
            }

            
            /// <summary>
            /// Numeric result codes the modem returns after ATV0; ParseData treats 3, 4, 6, 7 and 8
            /// as failures and every other number, including 0 and 2, as success.
            /// </summary>
            private enum ResponseCodes : int
            {
                OK = 0,
                CONNECT = 1,
                RING = 2,
                NO_CARRIER = 3,
                GENERAL_ERROR = 4,
                CONNECT_1200 = 5,
                NO_DIAL_TONE = 6,
                BUSY = 7,
                NO_ANSWER = 8,
                CONNECT_0600 = 9,
                CONNECT_2400 = 10
            }

            private Logger log = Logger.GetLogger(
                "Basler.Communication.BinaryProtocol.Modem");

            /// <summary>
            /// Shared with the caller through the constructor; this class never opens or closes it.
            /// </summary>
            private System.IO.Ports.SerialPort _conn;

            private string _phoneNumber = "";

            private string _status = "";
            public string ModemStatus
            {
                get { return _status; }
            }

            private string _modemInitializationString = "";
            public string ModemInitializationString
            {
                get { return _modemInitializationString; }
                set { _modemInitializationString = value; }
            }

            private bool _connectionSuccessful;
            public bool ConnectionSuccessful
            {
                get { return _connectionSuccessful; }
            }

            /// <summary>
            /// One-shot timers: each Elapsed handler disables its own timer, and DoDelay and
            /// ReadUntilAllDataReceived poll Enabled to learn that the interval has passed.
            /// </summary>
            private System.Timers.Timer _generalTimer = new System.Timers.Timer(1000);

            private System.Timers.Timer _delayTimer = new System.Timers.Timer(1000);

            /// <summary>
            /// Set by DoModemDisconnection so that a hang-up reply which is not a success code only
            /// clears this flag and does not start another disconnection.
            /// </summary>
            bool _disconnecting = false;

            /// <summary>
            /// Last failing result code seen, for example 7 after a busy reply; success replies
            /// leave it unchanged.
            /// </summary>
            private int _lastError = 0;
            public int LastError
            {
                get { return _lastError; }
            }

            /// <summary>
            /// Stores the number and the port and wires the timer handlers; no I/O happens until
            /// DoModemConnection.
            /// </summary>
            public Modem(string phoneNumber, ref System.IO.Ports.SerialPort conn)
            {
                _phoneNumber = phoneNumber;
                _conn = conn;

                _generalTimer.Elapsed += _generalTimer_Elapsed;
                _delayTimer.Elapsed += _delayTimer_Elapsed;
            }

            /// <summary>
            /// Runs the setup and dial steps in order; ATV0 in SetOtherOptions has to take effect
            /// before dialing so the dial reply is a number ParseData can classify.
            /// TimeoutException is rethrown; any other exception is logged, and the outcome is left
            /// in ConnectionSuccessful.
            /// </summary>
            public void DoModemConnection()
            {
                ConnectionDisconnectionTaskComplete = false;
                try
                {
                    _status = "Initializing Modem";
                    log.Info(_status);

                    RebootModem(true);

                    SetFactoryDefaults();

                    SetCustomInitString();

                    SetLocalEchoOff();

                    SetOtherOptions();

                    SendModemConnectionRequest();
                }
                catch (Exception ex)
                {
                    if (ex is TimeoutException)
                    {
                        throw;
                    }
                    else
                    {
                        log.Error(ex);
                    }
                }
                ConnectionDisconnectionTaskComplete = true;
            }

            /// <summary>
            /// Escapes to command mode and sends ATH, then marks the connection as not successful
            /// whatever the reply was; exceptions are logged and not rethrown.
            /// </summary>
            public void DoModemDisconnection()
            {
                ConnectionDisconnectionTaskComplete = false;
                try
                {
                    // This is used to stop the data received function from attempting to do certain operations again
                    // in case the modem disconnection procedure requires sending one or more commands and receiving
                    // the response(s)
                    _disconnecting = true;

                    _status = "Disconnecting from modem";
                    log.Info(_status);

                    SetCommandMode();

                    RequestHangUp();

                    _connectionSuccessful = false;
                }
                catch (Exception ex)
                {
                    log.Error(ex.Message.ToString());
                }
                ConnectionDisconnectionTaskComplete = true;
            }

            /// <summary>
            /// Accepts anything int.TryParse accepts with its default style, including a leading
            /// sign and surrounding whitespace.
            /// </summary>
            private bool IsNumeric(string data)
            {
                int result;

                if (int.TryParse(data, out result))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            /// <summary>
            /// Drops pending input so a stale reply is not read as the answer to the next command;
            /// errors, such as a closed port, are only logged.
            /// </summary>
            private void ClearBuffer()
            {
                try
                {
                    if (_conn != null)
                    {
                        _conn.DiscardInBuffer();
                    }
                }
                catch (Exception ex)
                {
                    log.Error(ex.Message);
                }
            }

            /// <summary>
            /// Classifies one modem reply after removing every CR and LF and trimming, so two
            /// replies read together merge, for example "0" and "1" into "01", which parses as 1.
            /// Only an integer is classified: "7" sets LastError to 7, clears ConnectionSuccessful
            /// and hangs up, while "1" runs HandleSuccessfulConnection. A text reply such as "OK"
            /// only clears ConnectionSuccessful, unless a disconnection is in progress.
            /// </summary>
            private void ParseData(string data)
            {
                bool successFound = false;
                bool errorFound = false;

                string s = data.Replace(Constants.Lf, "").Replace(Constants.Cr, "").Trim();

                if (IsNumeric(s))
                {
                    // Any integer is cast, so values outside the enum, such as 12 or -1, fall to
                    // the default branch and count as success.
                    ResponseCodes response = (ResponseCodes)int.Parse(s);

                    switch (response)
                    {
                        case ResponseCodes.GENERAL_ERROR: errorFound = true;
                            _status = "Invalid Response!";
                            log.Info(_status);
                            break;
                        case ResponseCodes.NO_ANSWER: errorFound = true;
                            _status = "No Answer!";
                            log.Info(_status);
                            break;
                        case ResponseCodes.NO_DIAL_TONE: errorFound = true;
                            _status = "No Dial Tone!";
                            log.Info(_status);
                            break;
                        case ResponseCodes.NO_CARRIER: errorFound = true;
                            _status = "No Carrier!";
                            log.Info(_status);
                            break;
                        case ResponseCodes.BUSY: errorFound = true;
                            _status = "Device responded with busy signal!";
                            log.Info(_status);
                            break;
                        default: successFound = true;
                            log.Info("Successfull Connection");
                            break;
                    }

                    if (!successFound)
                    {
                        _lastError = (int)response;
                    }
                }

                if (string.IsNullOrEmpty(s))
                {
                    log.Debug("Modem Response:  <EMPTY>");
                }
                else
                {
                    log.Debug("Modem Response:  " + s + Constants.CrLf);
                }

            
                if (successFound == true)
                {
                    HandleSuccessfulConnection();
                }
                else
                {
                    // During a disconnection, a non-success reply only ends the disconnecting
                    // state; otherwise it marks the connection failed, and an error code also
                    // starts DoModemDisconnection.
                    if (_disconnecting)
                    {
                        _disconnecting = false;
                    }
                    else
                    {
                        _connectionSuccessful = false;

                        if (errorFound == true)
                        {
                            DoModemDisconnection();
                        }
                    }
                }


               
            }

            /// <summary>
            /// Blocks the calling thread for at least delayTimeMs while polling every 100 ms, so
            /// the pause rounds up to a 100 ms step; 250 ms becomes about 300 ms.
            /// </summary>
            private void DoDelay(int delayTimeMs)
            {
                StartDelayTimer(delayTimeMs);
                do
                {
                    Thread.Sleep(100);
                } while (_delayTimer.Enabled);
            }

            /// <summary>
            /// Optionally escapes to command mode first, then sends ATZ0 after a 500 ms pause,
            /// parses its reply, and waits another 2 s.
            /// </summary>
            private void RebootModem(bool setCommandModeFirst = false)
            {
                string command = "";

                _status = "Sending command to reboot modem";
                log.Info(_status);

                if (setCommandModeFirst)
                {
                    SetCommandMode();
                }

                command = Commands.SEND_AT + Commands.SEND_REBOOT;

                SendModemCommand(command, 500, true);

                DoDelay(2000);
            }

            /// <summary>
            /// Sends three '+' characters with no line ending and no reply parsing, with at least
            /// one second of silence on the line before and after, as the Hayes escape convention
            /// requires.
            /// </summary>
            private void SetCommandMode()
            {
                string command = "";

                Thread.Sleep(1000);
                ClearBuffer();

                DoDelay(1000);

                command = "+";
                SendModemCommand(command, 0, false, false);

                Thread.Sleep(50);
                SendModemCommand(command, 0, false, false);

                Thread.Sleep(50);
                SendModemCommand(command, 0, false, false);

                DoDelay(1000);               
            }

            private void SetFactoryDefaults()
            {
                ClearBuffer();

                SendModemCommand(Commands.SEND_AT + Commands.SEND_FACTORY_DEFAULTS, 250, true);

                DoDelay(500);
            }

            /// <summary>
            /// Skipped when empty; the string is sent as given plus CR LF, with no AT prefix added,
            /// so it needs its own.
            /// </summary>
            private void SetCustomInitString()
            {
                if (!string.IsNullOrEmpty(ModemInitializationString))
                {
                    ClearBuffer();

                    SendModemCommand(ModemInitializationString, 1000, true);

                    DoDelay(2000);
                }
            }

            private void SetLocalEchoOff()
            {
                ClearBuffer();
                SendModemCommand(Commands.SEND_AT + Commands.SEND_LOCAL_ECHO_OFF, 250, true);

                DoDelay(500);
            }

            private void RequestHangUp()
            {
                string command = "";
                ClearBuffer();

                command = Commands.SEND_AT + Commands.HANGUP;
                SendModemCommand(command, 250, true);

                DoDelay(500);
            }

            /// <summary>
            /// V0 switches replies to numeric codes, which ParseData needs for the dial result. X4
            /// enables extended result codes such as busy and no dial tone, and M1 and L3 set the
            /// speaker.
            /// </summary>
            private void SetOtherOptions()
            {
                string command;

                command = Commands.SEND_AT + Commands.SEND_TERSE +
                            Commands.SEND_SPKR_ON +
                            Commands.SEND_SPKR_VOL +
                            Commands.SEND_DISPLAY_RESULT_CODE +
                            Commands.SEND_RESULT_CODE_AFTER_OP;

                ClearBuffer();

                SendModemCommand(command, 500, true);

                DoDelay(1000);
            }

            /// <summary>
            /// Called for every success code, not only a connect code, so even a 0 reply to a setup
            /// command sets ConnectionSuccessful and costs 3 s; SendModemConnectionRequest clears
            /// the flag before dialing, so the dial reply decides the final value.
            /// </summary>
            private void HandleSuccessfulConnection()
            {
                _connectionSuccessful = true;
                log.Debug("Modem connection successful!");

                DoDelay(3000);
            }

            /// <summary>
            /// Reads whatever is buffered right now, possibly a partial reply, and decodes it as
            /// UTF-8; returns empty when nothing is waiting.
            /// </summary>
            private string ReadData()
            {
                string s = string.Empty;
                int bufferSize = _conn.BytesToRead;
                int totalBytesRead = 0;

                if (bufferSize > 0)
                {
                    byte[] inData = new byte[bufferSize];
                    totalBytesRead = _conn.Read(inData, 0, bufferSize);
                    s = System.Text.Encoding.UTF8.GetString(inData);
                }

                return s;
            }

            /// <summary>
            /// With a non-negative timeout, it polls every 100 ms until data appears, then reads
            /// until one read leaves the buffer empty, so a reply arriving in pieces can end the
            /// read early. If the timer expires first, any data already read is discarded and
            /// timedOut is set. A negative timeout polls every 250 ms with no limit. The timer
            /// keeps running after success until it elapses or the next StartGeneralTimer restarts
            /// it.
            /// </summary>
            private string ReadUntilAllDataReceived(int timeOutMs, out bool timedOut)
            {
                string data = "";
                bool doTimeout = false;

                timedOut = false;

                if (timeOutMs >= 0)
                {
                    StartGeneralTimer(timeOutMs);
                    doTimeout = true;
                }

                if (doTimeout)
                {
                    try
                    {
                        while (_generalTimer.Enabled)
                        {
                            if (_conn.BytesToRead <= 0)
                            {
                                Thread.Sleep(100);

                                if (!_generalTimer.Enabled)
                                {
                                    log.Info("Timeout waiting for data from modem after " + timeOutMs + "ms");
                                    timedOut = true;
                                    return "";
                                }

                                continue;
                            }

                            data += ReadData();

                            if (_conn.BytesToRead <= 0)
                            {
                                break;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // An exception ends the loop and is logged; the result then depends only
                        // on whether the timer has already expired.
                        log.Error(ex.Message.ToString(), true);
                    }
                }
                else
                {
                    do
                    {
                        while (_conn.BytesToRead <= 0)
                        {
                            Thread.Sleep(250);
                        }

                        data += ReadData();
                    } while (_conn.BytesToRead > 0);
                }

                // Data read just before expiry is still dropped if the timer has stopped by the
                // time of this check.
                if (doTimeout && !_generalTimer.Enabled)
                {
                    log.Info("Timeout waiting for data from modem after " + timeOutMs + "ms");
                    timedOut = true;
                    return "";
                }

                return data;
            }

            /// <summary>
            /// Waits waitTimeMs before writing and appends CR LF unless told not to. When
            /// parseResponse is true, it reads the reply for up to 3000 ms and hands it to
            /// ParseData; a timed-out reply is only logged.
            /// </summary>
            private void SendModemCommand(string command, int waitTimeMs = 0, bool parseResponse = true, bool appendCrLf = true)
            {
                Thread.Sleep(waitTimeMs);

                log.Debug("Modem Command:  " + command);

                if (appendCrLf)
                {
                    _conn.Write(command + '\r' + '\n');
                }
                else
                {
                    _conn.Write(command);
                }

                if (parseResponse)
                {
                    int timeOutMs = 3000;
                    bool timedOut = false;
                    string returnData = ReadUntilAllDataReceived(timeOutMs, out timedOut);
                    if (timedOut)
                    {
                        log.Debug("Timed out waiting for response from modem after " + timeOutMs + "ms");
                    }
                    else
                    {
                        ParseData(returnData);
                    }
                }
            }
            
            /// <summary>
            /// Clears ConnectionSuccessful, sends ATD plus the number terminated by CR only, and
            /// waits up to CONNECTION_TIMEOUT_MS for the result code. A timeout propagates as
            /// TimeoutException; other errors are logged.
            /// </summary>
            private void SendModemConnectionRequest()
            {
                _status = "Dialing " + _phoneNumber + "...";
                log.Info(_status);

                try
                {
                    _connectionSuccessful = false;

                    string command = Commands.SEND_AT + Commands.DIAL_NUMBER + _phoneNumber;
                    log.Debug("Modem Connection Request:  " + command);
                    _conn.Write(command + '\r');

                    string returnData = "";
                    bool timedOut = false;
                    returnData = ReadUntilAllDataReceived(CONNECTION_TIMEOUT_MS, out timedOut);

                    if (!timedOut)
                    {
                        ParseData(returnData);
                    }
                    else
                    {
                        throw new TimeoutException("Timeout connecting to modem.");
                    }
                }
                catch (TimeoutException)
                {
                    throw;
                }
                catch (Exception ex)
                {
                    log.Error(ex.Message.ToString(), true);
                }
            }

            private void StopGeneralTimer()
            {
                _generalTimer.Enabled = false;
            }

            /// <summary>
            /// Stopping first restarts the countdown from zero, even when an earlier interval is
            /// still running.
            /// </summary>
            private void StartGeneralTimer(int timeIntervalMs)
            {
                StopGeneralTimer();
                _generalTimer.Interval = timeIntervalMs;
                _generalTimer.Start();
            }

            /// <summary>
            /// Disabling the timer here is the signal the polling loops watch for; with no
            /// SynchronizingObject set, this handler runs on a thread-pool thread.
            /// </summary>
            private void _generalTimer_Elapsed(object sender,
                                               System.Timers.ElapsedEventArgs e)
            {
                StopGeneralTimer();
            }

            private void StopDelayTimer()
            {
                _delayTimer.Enabled = false;
            }

            private void StartDelayTimer(int timeIntervalMs)
            {
                StopDelayTimer();
                _delayTimer.Interval = timeIntervalMs;
                _delayTimer.Start();
            }

            private void _delayTimer_Elapsed(object sender,
                                             System.Timers.ElapsedEventArgs e)
            {
                StopDelayTimer();
            }
        }


        #endregion
    }
}
