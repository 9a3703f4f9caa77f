/*
 * Discovers devices by sending one UDP multicast datagram and collecting every reply that arrives
 * within a fixed time window. Initialize must run first: it binds the socket, sets the TTL and
 * builds the timer whose tick count defines the window. Each Multicast call starts a background
 * Send thread that transmits and then blocks on Receive. Meanwhile a System.Timers.Timer counts
 * quarter-second ticks and, at the limit, aborts that thread and sets a flag the caller polls.
 * Replies are shared between threads under _responsesLock. The text overload parses each
 * comma-separated reply into an EthernetDiscoveryResponseInfo.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Timers;
using Basler.TracerX;

namespace Basler.Communication
{
    /// <summary>
    /// State belongs to one discovery round: Multicast closes the socket that Initialize created,
    /// so every further round needs Initialize again.
    /// </summary>
    internal class Multicaster
    {
        private static readonly Basler.TracerX.Logger log = Logger.GetLogger("Basler.Communication.BinaryProtocol.Multicaster");

        private IPAddress _localAddr = IPAddress.Any; 
        private IPAddress _remoteAddr = IPAddress.Parse("0.0.0.0");

        /// <summary>
        /// Static and mutable; ParseResponse copies its text into LocalAddress of every parsed
        /// reply, whatever the reply itself contains.
        /// </summary>
        public static IPAddress REMOTEADDRESS = IPAddress.Parse("224.0.6.232");
        /// <summary>
        /// Default window length in seconds; Initialize multiplies it by PERIODS_PER_SECOND to get
        /// the tick limit.
        /// </summary>
        public const int TIMEOUT_SEC = 5;
        public const int PORT = 7021;
        public const int TTL = 50;

        public const string MULTICAST_MESSAGE = "BASLER_DEVICE_DISCOVERY";
        /// <summary>
        /// A reply must have this token as both its first and its last comma-separated field, or
        /// ParseResponse drops it.
        /// </summary>
        public const string MULTICAST_RESPONSE = "BASLER_DEVICE_REPLY";

        // Response Parts of GigE Response
        private enum ResponseInfoParts
        {
            /// <summary>
            /// Zero-based positions of the comma-separated reply fields; positions from IDName
            /// onward are shifted by the number of extra parts the ID name occupies (see
            /// findVersions).
            /// </summary>
            Header = 0,
            SerialNumber,
            MacAddress,
            IpAddress,
            Port,
            IDName,
            AppVer,
            BootVer,
            ModelNum,
            StyleNum,
            NetworkOptions,
            Gateway,
            Subnet,
            DeviceSpecial,
            CanConfigure,
            LocalAddress,
            Footer
        }

        /// <summary>
        /// Timer ticks per second: the timer interval becomes 1000 / 4 = 250 ms, and a 5 s timeout
        /// becomes 20 ticks.
        /// </summary>
        private const int PERIODS_PER_SECOND = 4;

        /// <summary>
        /// When set, ParseResponse keeps the version fields exactly as received.
        /// </summary>
        private bool _isTestMode;
        private Socket _client;
        private int _port;
        private int _timeToLive;
        private IPEndPoint _endPt;
        /// <summary>
        /// The setter moves the Elapsed subscription from the old timer to the new one, so repeated
        /// Initialize calls leave only one handler attached to the current timer.
        /// </summary>
        private System.Timers.Timer multiCastTimer
        {
            get
            {
                return _multiCastTimer;
            }
            set
            {
                if (_multiCastTimer != null)
                {
                    _multiCastTimer.Elapsed -= new ElapsedEventHandler(_multiCastTimer_Elapsed);
                }

                _multiCastTimer = value;

                if (_multiCastTimer != null)
                {
                    _multiCastTimer.Elapsed += new ElapsedEventHandler(_multiCastTimer_Elapsed);
                }
            }
        }
        private System.Timers.Timer _multiCastTimer;

        private Thread _sendThread;
        /// <summary>
        /// Set by the timer thread when the window ends; Multicast polls it to know when to stop
        /// waiting.
        /// </summary>
        private bool _isFinished;
        private object _finishedLock = new object();
        /// <summary>
        /// Tick limit and tick counter for the current window; _currentTime is reset at the start
        /// of every Multicast.
        /// </summary>
        private int _timeOutPeriods;
        private int _currentTime;
        /// <summary>
        /// Guards _responses and _recievedBytes, which the Send thread fills while Multicast may
        /// read them.
        /// </summary>
        private object _responsesLock = new object();
        private string _message = "BASLER_DISCOVERY";
        private byte[] _sendBytes;
        private List<string> _responses;
        /// <summary>
        /// Raw datagrams in arrival order, parallel to _responses.
        /// </summary>
        private ArrayList _recievedBytes;


        public IPAddress LocalAddress
        {
            get { return _localAddr; }
            set { _localAddr = value; }
        }
        public IPAddress RemoteAddress
        {
            get { return _remoteAddr; }
            set { _remoteAddr = value; }
        }
        public int Port
        {
            get { return _port; }
            set { _port = value; }
        }
        public int TimeToLive
        {
            get { return _timeToLive; }
            set { _timeToLive = value; }
        }

        /// <summary>
        /// Must precede Multicast. Any failure is logged and swallowed, leaving the later fields
        /// unset. Examples are a bind error on a port already in use, or a TTL outside Int16 range
        /// in Convert.ToInt16.
        /// </summary>
        public void Initialize(IPAddress localAddress, IPAddress remoteAddress, int port, int timeOutSec = Multicaster.TIMEOUT_SEC, int timeToLive = Multicaster.TTL, bool isTestMode = false)
        {
            try
            {
                // The receiving socket is bound to every local interface on the same port the
                // datagram is sent to.
                IPEndPoint clientSender = new IPEndPoint(IPAddress.Any, port);

                _localAddr = localAddress;
                _isTestMode = isTestMode;
                _remoteAddr = remoteAddress;
                _port = port;

                _endPt = new IPEndPoint(_remoteAddr, _port);

                // One tick every 250 ms; for example, timeOutSec 5 gives _timeOutPeriods 20.
                multiCastTimer = new System.Timers.Timer((1.0 / PERIODS_PER_SECOND) * 1000.0);
                _timeOutPeriods = timeOutSec * PERIODS_PER_SECOND;
                _timeToLive = timeToLive;

                _client = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
                _client.Bind(clientSender);
                _client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);
                _client.Ttl = Convert.ToInt16(_timeToLive);
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }

        /// <summary>
        /// Sends the text encoded as UTF-8, blocks for the whole window, then returns only the
        /// replies that parse. On any exception the result is an empty array, because responses is
        /// still the empty list created here.
        /// </summary>
        public EthernetDiscoveryResponseInfo[] Multicast(string message = MULTICAST_MESSAGE)
        {
            List<string> responses = new List<string>();

            try
            {
                _responses = new List<string>();
                _recievedBytes = new ArrayList();
                _message = message;

                _sendBytes = AsciiToByteArray(_message);

                _responses.Clear();
                // Send runs in the background so that its blocking Receive can be ended by the
                // timer aborting the thread.
                _sendThread = new Thread(Send);
                _sendThread.IsBackground = true;
                _sendThread.Start(); // Send in seperate thread so can time it out (UDP is infinite timeout)
                // These counters are reset after the thread starts; Send never reads them, only
                // the timer handler does.
                _currentTime = 0;
                _isFinished = false;
                multiCastTimer.Start();
                do // Loop until the timer expires in a different thread and this method notices _isFinished is true
                {
                    // Polls once per tick (250 ms), so the call returns up to one tick after the
                    // timer sets _isFinished.
                    Thread.Sleep(Convert.ToInt32(multiCastTimer.Interval));
                }
                while (_isFinished == false);


                _message = "";
                lock (_responsesLock)
                {
                    // Takes a reference to the shared list rather than a copy.
                    responses = _responses;
                }
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
            finally
            {
                // Closing the socket here means this instance cannot multicast again without a new
                // Initialize.
                _client.Close();
            }

            return ParseResponse(responses, _isTestMode);
        }

        /// <summary>
        /// Each reply is processed on its own: any exception, such as an index past the end of a
        /// short reply, only drops that reply. The result array is sized to the input, filled in
        /// order with successful parses, then shrunk; for example, 3 replies with 1 malformed yield
        /// an array of 2.
        /// </summary>
        public static EthernetDiscoveryResponseInfo[] ParseResponse(List<string> responses, bool isTestMode)
        {
            EthernetDiscoveryResponseInfo[] discoveries = new EthernetDiscoveryResponseInfo[responses.Count];
            int responseIndex = 0;

            foreach (string response in responses)
            {
                EthernetDiscoveryResponseInfo responseInfo = new EthernetDiscoveryResponseInfo();
                int optionalPartOffset = 0;
                bool hasProduced = false;

                try
                {
                    // Splits on every comma, so a comma inside the ID name produces extra parts,
                    // which are handled through optionalPartOffset.
                    string[] respParts = response.Split(new char[] { ',' });
                    hasProduced = false;

                    if ((respParts[(int)ResponseInfoParts.Header] == MULTICAST_RESPONSE)
                        && (respParts[respParts.Length - 1] == MULTICAST_RESPONSE))
                    {
                        // The offset is how many extra parts the ID name occupies; -1 means no
                        // valid version pair was found, and the reply is dropped.
                        optionalPartOffset = findVersions(respParts);

                        if (optionalPartOffset != -1)
                        {
                            responseInfo.SerialNumber = respParts[(int)ResponseInfoParts.SerialNumber].Trim();
                            responseInfo.MacAddress = respParts[(int)ResponseInfoParts.MacAddress].Trim();
                            responseInfo.IpAddress = respParts[(int)ResponseInfoParts.IpAddress].Trim();
                            responseInfo.Port = respParts[(int)ResponseInfoParts.Port].Trim();
                            if (optionalPartOffset == 0)
                            {
                                responseInfo.IDName = respParts[(int)ResponseInfoParts.IDName].Trim();
                            }
                            else
                            {
                                // Rejoins the ID name: parts " Cam" and "One " with offset 1 give
                                // "Cam,One", from TrimStart on the first part and TrimEnd on the
                                // result; inner parts keep their spaces.
                                for (int k = 0; k <= optionalPartOffset; k++)
                                {
                                    if (k > 0)
                                    {
                                        responseInfo.IDName += ",";
                                        responseInfo.IDName += respParts[(int)ResponseInfoParts.IDName + k];
                                    }
                                    else
                                    {
                                        responseInfo.IDName += respParts[(int)ResponseInfoParts.IDName + k].TrimStart();
                                    }
                                }
                                responseInfo.IDName = responseInfo.IDName.TrimEnd();
                            }
                            // Test mode keeps the full, untrimmed version text; otherwise only the
                            // first three dot-separated parts are kept.
                            if (isTestMode)
                            {
                                responseInfo.AppVer = respParts[(int)ResponseInfoParts.AppVer + optionalPartOffset];
                                responseInfo.BootVer = respParts[(int)ResponseInfoParts.BootVer + optionalPartOffset];
                            }
                            else
                            {
                                responseInfo.AppVer = FormatVerForBasler(respParts[(int)ResponseInfoParts.AppVer + optionalPartOffset]);
                                responseInfo.BootVer = FormatVerForBasler(respParts[(int)ResponseInfoParts.BootVer + optionalPartOffset]);
                            }
                            responseInfo.ModelNum = respParts[(int)ResponseInfoParts.ModelNum + optionalPartOffset].Trim();
                            responseInfo.StyleNum = respParts[(int)ResponseInfoParts.StyleNum + optionalPartOffset].Trim();
                            responseInfo.NetworkOptions = respParts[(int)ResponseInfoParts.NetworkOptions + optionalPartOffset].Trim();
                            // The optional network fields are read only when at least one part
                            // follows the Gateway position, the footer included. For example, with
                            // offset 0 a 12-part reply fails 11 + 0 + 1 < 12 and gets the fixed
                            // defaults below.
                            if ((int)ResponseInfoParts.Gateway + optionalPartOffset + 1 < respParts.Length)
                            {
                                responseInfo.Gateway = respParts[(int)ResponseInfoParts.Gateway + optionalPartOffset].Trim();
                                responseInfo.Subnet = respParts[(int)ResponseInfoParts.Subnet + optionalPartOffset].Trim();
                                responseInfo.DeviceSpecial = respParts[(int)ResponseInfoParts.DeviceSpecial + optionalPartOffset].Trim();
                                responseInfo.CanConfigure = respParts[(int)ResponseInfoParts.CanConfigure + optionalPartOffset].Trim();
                            }
                            else
                            {
                                responseInfo.Gateway = "10.1.1.1";
                                responseInfo.Subnet = "255.255.255.0";
                                responseInfo.DeviceSpecial = "";
                                responseInfo.CanConfigure = "FALSE";
                            }
                            // Filled from the static REMOTEADDRESS, not from the reply.
                            responseInfo.LocalAddress = Multicaster.REMOTEADDRESS.ToString();
                            hasProduced = true;
                        }
                    }
                }
                catch (Exception ex)
                {
                    log.Error(ex);
                }

                if (hasProduced)
                {
                    log.VerboseFormat("Device Discovered: {0},{1}:{2}", responseInfo.ModelNum, responseInfo.IpAddress, responseInfo.Port);
                    discoveries[responseIndex] = responseInfo;
                    responseIndex++;
                }
            }
            // Drops the unused slots left by rejected replies.
            Array.Resize(ref discoveries, responseIndex);
            return discoveries;
        }

        /// <summary>
        /// Returns the first three dot-separated parts, so "1.23.45.67.89" becomes "1.23.45". With
        /// fewer than three parts string.Join throws, which is logged, and an empty string is
        /// returned.
        /// </summary>
        private static string FormatVerForBasler(string fullVersion, bool showFullVersion = false)
        {
            string version = "";
            try
            {
                if (showFullVersion)
                {
                    version = fullVersion;
                }
                else
                {
                    string[] verParts = fullVersion.Split('.');
                    version = string.Join(".", verParts, 0, 3);
                }
            }
            catch (Exception ex)
            {
                log.Warn(ex);
            }
            return version;
        }

        /// <summary>
        /// Slides right one part at a time from the AppVer/BootVer positions until both fields
        /// match the full version pattern. Returns the shift, for example 1 when the ID name
        /// contained one comma. Returns -1 once the BootVer position runs past the end of the
        /// array.
        /// </summary>
        private static int findVersions(string[] responseParts)
        {
            int optionalPartOffset = 0;
            bool isVersionFound = false;

            try
            {
                do
                {
                    if ((int)ResponseInfoParts.BootVer + optionalPartOffset >= responseParts.Length)
                    {
                        return -1;
                    }
                    if (IsValidVersion(responseParts[(int)ResponseInfoParts.AppVer + optionalPartOffset], true)
                        && IsValidVersion(responseParts[(int)ResponseInfoParts.BootVer + optionalPartOffset], true))
                    {
                        isVersionFound = true;
                    }
                    else
                    {
                        optionalPartOffset++;
                    }

                } while (isVersionFound == false);
            }
            catch (Exception ex)
            {
                optionalPartOffset = -1;
                log.Warn(ex);
            }
            return optionalPartOffset;
        }

        private static bool IsValidVersion(string version, bool isFullVersion)
        {
            if (isFullVersion)
            {
                // IsMatch is unanchored, so a field that merely contains a d.dd.dd.dd.dd sequence
                // also counts as valid.
                return System.Text.RegularExpressions.Regex.IsMatch(version, "\\d\\.\\d{2}\\.\\d{2}\\.\\d{2}\\.\\d{2}");
            }
            else
            {
                return System.Text.RegularExpressions.Regex.IsMatch(version, "\\d\\.\\d{2}\\.\\d{2}");
            }
        }

        /// <summary>
        /// Encodes with UTF-8, which gives the same bytes as ASCII for ASCII-only text.
        /// </summary>
        private byte[] AsciiToByteArray(string value)
        {
            return Encoding.UTF8.GetBytes(value);
        }


        /// <summary>
        /// Runs the same send-and-wait round as the text overload, but sends raw bytes and returns
        /// every received datagram unparsed as a byte[]. The returned ArrayList is the shared
        /// _recievedBytes itself.
        /// </summary>
        public ArrayList Multicast(byte[] message)
        {
            ArrayList responses = new ArrayList();

            try
            {
                _responses = new List<string>();
                _recievedBytes = new ArrayList();
                _message = "";
                _sendBytes = message;

                _responses.Clear();
                _sendThread = new Thread(Send);
                _sendThread.IsBackground = true;
                _sendThread.Start(); // Send in seperate thread so can time it out (UDP is infinite timeout)
                _currentTime = 0;
                _isFinished = false;
                multiCastTimer.Start();
                do // Loop until the timer expires in a different thread and this method notices _isFinished is true
                {
                    Thread.Sleep(Convert.ToInt32(multiCastTimer.Interval));
                }
                while (_isFinished == false);


                _message = "";

                lock (_responsesLock)
                {
                    responses = _recievedBytes;
                }
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
            finally
            {
                _client.Close();
            }

            return responses;
        }

        /// <summary>
        /// Runs on the background thread: sends the datagram, then receives until the thread is
        /// aborted or a socket error ends the loop. Every exception is logged here and none reaches
        /// the caller.
        /// </summary>
        private void Send()
        {
            try
            {

                // With no specific local address, the datagram is sent once per IPv4 address of
                // the host. Before each send the socket joins the group and makes that address the
                // outgoing multicast interface.
                if (_localAddr.Equals(IPAddress.Any))
                {
                    string myHost = Dns.GetHostName();
                    IPHostEntry hostInfo1 = Dns.GetHostEntry(myHost);
                    IPAddress[] addresses = hostInfo1.AddressList;

                    foreach (IPAddress addr in addresses)
                    {
                        if (addr.AddressFamily == AddressFamily.InterNetwork)
                        {
                            //Add MulticastOption and enable multicast for our IP
                            MulticastOption mo = new MulticastOption(_remoteAddr, addr);
                            _client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.AddMembership, mo);
                            _client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastInterface, addr.GetAddressBytes());
                            _client.SendTo(_sendBytes, 0, _sendBytes.Length, SocketFlags.None, _endPt);
                        }
                    }
                }
                else if (_localAddr.AddressFamily == AddressFamily.InterNetwork)
                {
                    //Add MulticastOption and enable multicast for our IP
                    MulticastOption mo = new MulticastOption(_remoteAddr, _localAddr);
                    // A specific IPv4 local address gets a single send through that interface. A
                    // local address of any other family sends nothing but still enters the receive
                    // loop.
                    _client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.AddMembership, mo);
                    _client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastInterface, _localAddr.GetAddressBytes());

                    _client.SendTo(_sendBytes, 0, _sendBytes.Length, SocketFlags.None, _endPt);
                }

                do
                {
                    try
                    {
                        // The buffer is one byte larger than the socket's receive buffer size, and
                        // only the received length is copied out.
                        byte[] Recvbytes = new byte[_client.ReceiveBufferSize + 1];

                        int nLength = _client.Receive(Recvbytes);
                        byte[] recvbytes = new byte[nLength];
                        Array.Copy(Recvbytes, recvbytes, nLength);

                        // Each datagram is stored both decoded and raw under the lock, so the text
                        // and byte overloads see the same datagrams.
                        string response = ByteArrayToAscii(recvbytes);
                        lock (_responsesLock)
                        {
                            _recievedBytes.Add(recvbytes);
                            _responses.Add(response);
                        }
                    }
                    catch (SocketException se) //KLUDGE ALERT!!! Discard here ... Windows bug -- http://support.microsoft.com/default.aspx?kbid=263823)
                    {
                        // Socket errors with ErrorCode 10054 are discarded and receiving
                        // continues; any other socket error leaves the loop through the outer
                        // handler.
                        if (se.ErrorCode != 10054)
                            throw;
                    }
                }
                while (true);
            }
            catch (SocketException se)
            {
                log.ErrorFormat("Error Code: {0}", se.ErrorCode.ToString());
                log.Error(se);
            }
            catch (ThreadAbortException tae)
            {
                // The abort from the timer handler ends the receive loop here and is logged only
                // at verbose level.
                log.VerboseFormat("{0}{1}", tae.Message, tae.StackTrace);
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }

        /// <summary>
        /// Decodes with UTF-8.
        /// </summary>
        private string ByteArrayToAscii(byte[] bytes)
        {
            return Encoding.UTF8.GetString(bytes); 
        }

        /// <summary>
        /// Runs every 250 ms on a timer thread and counts ticks until _timeOutPeriods is reached.
        /// With 20 periods the stop comes on the 21st tick, about 5.25 s after Start. It then
        /// disables the timer, aborts the send thread and sets _isFinished.
        /// </summary>
        private void _multiCastTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            try
            {
                if (_currentTime >= _timeOutPeriods)
                {
                    multiCastTimer.Enabled = false;
                    _sendThread.Abort();
                    lock (_finishedLock)
                    {
                        _isFinished = true;
                    }
                }
                else
                {
                    _currentTime++;
                }
            }
            catch (ThreadAbortException tae)
            {
                log.Warn(tae);
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }
    }
}
