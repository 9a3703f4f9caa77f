using System;
using System.Collections.Generic;
using System.Threading;
using System.Net;
using System.IO.Ports;
using System.Security.Cryptography.X509Certificates;
using System.Text;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// An extension to the BinaryProtocolConnection. This 
    /// class introduces more human readable functions 
    /// to read, write, and connect to a device. 
    /// It also provides asynchronous versions of the basic 
    /// read and write methods.
    /// </summary>
    public class ExtendedBinaryProtocolConnection : BinaryProtocolConnection
    {
        #region Members
        private IPAddress _ipAddress;
        private int _tcpPort;
        private ConnType _connectionType;
        private bool _useFrame;
        private string _comPort;
        private int _comBaud;
        private Parity _comParity;
        private int _comDataBits;
        private StopBits _comStopBits;
        private bool _comHandShake;
        private bool _comFrameReset;
        private bool _comIsModem;
        private Handshake _comHandShakeType;
        private string _comPhoneNumber;
        private string _comModemInitStr;

        private int _usbDeviceIndex = -1;
        #endregion

        #region Properties

        /// <summary>
        /// Enable or Disable Framing on the device
        /// </summary>
        public bool UseFrame
        {
            get { return _useFrame; }
            set { _useFrame = value; }
        }

        /// <summary>
        /// Returns the type of the current connection
        /// </summary>
        public ConnType ConnectionsType { get { return _connectionType; } }

        /// <summary>
        /// Gets the IP Address of the device
        /// </summary>
        public IPAddress IPAddress
        {
            get
            {
                return _ipAddress;
            }
        }

        /// <summary>
        /// Gets the TCP port of the device from the current connection
        /// </summary>
        public int TCPPort
        {
            get { return _tcpPort; }
        }

        #endregion

        #region Constructors
        /// <summary>
        /// Default constructor. Instantiates the class
        /// </summary>
        public ExtendedBinaryProtocolConnection()
        {
        }

        /// <summary>
        /// Instantiates the class with a maximum value on the size of the data being transmitted. 
        /// </summary>
        /// <param name="max_transmit_size">the max size of the data to be transmitted over the
        /// network in a single packet</param>
        public ExtendedBinaryProtocolConnection(ushort max_transmit_size)
            : base(max_transmit_size)
        {
        }
        #endregion

        #region Asynchronous API
        /// <summary>
        /// Begins an asynchronous read operation. This method will call a method within its body
        /// to begin the read. This method will return event if there is still data coming back from
        /// the device.
        /// </summary>
        /// <param name="Keys">The keys to be read</param>
        /// <param name="CallBack"></param>
        /// <param name="timeout">The read timeout</param>
        /// <returns>the asynch result from this read request</returns>
        public BPAsyncResult ReadAsyncBegin(uint[] Keys, BPAsyncResult.AsyncCallBack CallBack, TimeSpan? timeout = null)
        {
            // One result object carries the keys, callback, timeout and outcome between the
            // caller, the worker thread and ReadAsyncEnd; each call starts its own new thread.
            var ret = new BPAsyncResult();
            ret.CallBack = CallBack;
            // Values start as null and are replaced with whatever base Read returns, so a caller
            // must not treat these entries as the read data before the operation completes.
            ret.KVPs = new List<KeyValuePair>(Keys.Length);
            foreach (uint key in Keys)
            {
                ret.KVPs.Add(new KeyValuePair(key, null));
            }

            ret.Timeout = timeout;
            // A plain foreground thread is used, so a read that is still pending keeps the process
            // alive until it finishes or times out.
            var t = new Thread(ReadKeysThread);
            t.Start(ret);
            
            return ret;
        }

        ///<summary>
        ///Method to be invoked by ReadAsyncBegin to read
        ///</summary>
        ///<param name="data">BPAsyncResult about a read to perform</param>
        private void ReadKeysThread(Object data)
        {
            // The exact type is compared, so a subclass of BPAsyncResult is rejected here and no
            // completion is ever signalled for it.
            if (data.GetType() != typeof(BPAsyncResult))
            {
                log.ErrorCall("ReadKeysThread");
                return;
            }

            var ret = (BPAsyncResult)data;
            try
            {
                ret.KVPs = Read(ret.KVPs, ret.Timeout);
            }
            catch (Exception ex)
            {
                // The exception is stored rather than thrown, because nothing would catch it on
                // this thread; the End methods rethrow it on the caller's thread.
                ret.ex = ex;
            }
            finally
            {
                // The wait handle is signalled before the callback runs, so a callback may call
                // an End method on the same result.
                ret.IsCompleted = true;
                ((EventWaitHandle)ret.AsyncWaitHandle).Set();
                if (ret.CallBack != null)
                    ret.CallBack(ret);
            }
        }

        /// <summary>
        /// Returns the read result of an asynchronous read operation. 
        /// Waits for the asynchronous operation to complete 
        /// before returning.
        /// </summary>
        /// <param name="result">the asynch result to be returned</param>
        /// <param name="Types"></param>
        /// <returns>the result from the asynch read</returns>
        public string[] ReadAsyncEnd(BPAsyncResult result, BEType[] Types)
        {
            // The array is sized from the key list before the wait; base Read replaces KVPs, so a
            // reply holding fewer pairs than were requested makes the loop below run past the end
            // of this array.
            var keyValues = new string[result.KVPs.Count];
            result.AsyncWaitHandle.WaitOne();
            if (result.ex != null)
            {
                // Rethrowing the stored exception replaces its original stack trace with this
                // line.
                throw result.ex;
            }

            for (int i = 0; i < result.KVPs.Count; i++)
            {
                // Types is matched to results by index and needs at least as many entries as KVPs,
                // otherwise this throws IndexOutOfRangeException.
                keyValues[i] = ConvertBP.GetValueAsString(Types[i], result.KVPs[i].Value);
            }

            return keyValues;
        }

        /// <summary>
        /// Returns the read result of an asynchronous read operation. 
        /// Waits for the asynchronous operation to complete 
        /// before returning.
        /// </summary>
        /// <param name="result">the asynch result to be returned</param>
        /// <returns></returns>
        public List<KeyValuePair> ReadAsyncEnd(BPAsyncResult result)
        {
            result.AsyncWaitHandle.WaitOne();
            if (result.ex != null)
            {
                throw result.ex;
            }
            // After the wait IsCompleted is always true, because the worker sets it before
            // signalling, so the empty list below is only a fallback.
            if (result.IsCompleted)
                return result.KVPs;

            return new List<KeyValuePair>(result.KVPs.Count);
        }

        /// <summary>
        /// Begins an asynchronous write operation. This method will wait for all keys to be 
        /// written before finishing the asynchronous response.
        /// </summary>
        /// <param name="Keys">The keys to be written to</param>
        /// <param name="Data">The data to send with those keys</param>
        /// <param name="CallBack"></param>
        /// <param name="timeout">the length of time for the write to be allowed on</param>
        /// <returns>The result from the asynch operation</returns>
        public BPAsyncResult WriteAsyncBegin(uint[] Keys, byte[][] Data, BPAsyncResult.AsyncCallBack CallBack = null, TimeSpan? timeout = null)
        {
            var ret = new BPAsyncResult();
            ret.CallBack = CallBack;
            ret.KVPs = new List<KeyValuePair>(Keys.Length);
            for (int i = 0; i < Keys.Length; i++)
            {
                // Data must have at least Keys.Length entries; there is no length check on this
                // overload.
                ret.KVPs.Add(new KeyValuePair(Keys[i], Data[i]));
            }

            ret.Timeout = timeout;
            var t = new Thread(WriteThread);
            t.Start(ret);
            return ret;
        }

        /// <summary>
        /// Begins an asynchronous write operation. This method will wait for the key to be written 
        /// before finishing the asynchronous response.
        /// </summary>
        /// <param name="Key">The key to be written to</param>
        /// <param name="Data">The data to send with the key</param>
        /// <param name="Types"></param>
        /// <param name="CallBack"></param>
        /// <param name="timeout">the length of time for the write to take</param>
        /// <returns>The asynchronous result from the asynch operation</returns>
        public BPAsyncResult WriteAsyncBegin(uint Key, string Data, BEType Types, BPAsyncResult.AsyncCallBack CallBack = null, TimeSpan? timeout = null)
        {
            return WriteAsyncBegin(new uint[] { Key }, new string[] { Data }, new BEType[] { Types }, CallBack, timeout);
        }

        /// <summary>
        /// Begins an asynchronous write operation. This method will wait for all Keys to be written 
        /// before finishing the asynchronous response.
        /// </summary>
        /// <param name="Keys">The keys to be written to</param>
        /// <param name="Data">The data to send with the keys</param>
        /// <param name="Types"></param>
        /// <param name="CallBack"></param>
        /// <param name="timeout">the length of time for the write to be allowed to take</param>
        /// <returns>The asynchronous result from the asynch operation</returns>
        public BPAsyncResult WriteAsyncBegin(uint[] Keys, string[] Data, BEType[] Types, BPAsyncResult.AsyncCallBack CallBack = null,
            TimeSpan? timeout = null)
        {
            // Rejects an empty key list and any case where a key has no matching data string or
            // type. Extra data or types are allowed and ignored, e.g. 2 keys with 3 data strings
            // and 3 types passes.
            if (Keys.Length < 1 || Keys.Length > Data.Length || Data.Length > Types.Length)
            {
                log.Error("Keys and Data Mismatch");
                throw new ArgumentException("Keys/Data length mismatch");
            }

            var temp = new byte[Keys.Length][];
            for (int i = 0; i < Keys.Length; i++)
            {
                // Strings are converted to bytes on the caller's thread, so a bad value throws
                // here, before any thread is started.
                temp[i] = ConvertBP.ConvertValue(Data[i], Types[i]);
            }
            return WriteAsyncBegin(Keys, temp, CallBack, timeout);
        }

        private void WriteThread(object data)
        {
            if (data.GetType() != typeof(BPAsyncResult))
            {
                log.ErrorCall("WriteThread");
                return;
            }

            var ret = (BPAsyncResult)data;
            try
            {
                Write(ret.KVPs, ret.Timeout);
            }
            catch (Exception ex)
            {
                ret.ex = ex;
            }
            finally
            {
                ret.IsCompleted = true;
                ((EventWaitHandle)ret.AsyncWaitHandle).Set();
                if (ret.CallBack != null)
                    ret.CallBack(ret);
            }
        }

        /// <summary>
        /// Recevies the result from an asynchronous write. This method will wait for all Keys to
        /// finish writing before returning.
        /// </summary>
        /// <param name="result">the asynch result to be returned</param>
        public void WriteAsyncEnd(BPAsyncResult result)
        {
            try
            {
                // The catch only logs and rethrows a failure of the wait itself; a failure of the
                // write is reported through result.ex below.
                result.AsyncWaitHandle.WaitOne();
            }
            catch (Exception ex)
            {
                log.Error(ex);
                throw;
            }
            if (result.ex != null)
            {
                throw result.ex;
            }
        }
        #endregion

        #region Connect
        /// <summary>
        /// Allows a connection through the USB interface using the given device index. Device Index is a Zero-Relative number which refers to a specific USB device 
        /// </summary>
        /// <param name="UsbDeviceIndex">The specific USB device you wish to connect to</param>
        public void Connect(int UsbDeviceIndex)
        {
            try
            {
                // Connection type and index are stored only after ConnectUsbIO succeeds, so
                // Reconnect keeps using the previous connection's settings when this fails.
                ConnectUsbIO(UsbDeviceIndex);
                _connectionType = ConnType.USB_CONN;
                _usbDeviceIndex = UsbDeviceIndex;
            }
            catch (Exception ex)
            {
                // A USB connect failure is logged and passed on to the caller.
                log.Error(ex);
                throw;
            }
        }

        /// <summary>
        /// This method attempts to make a connection to the device through the Ethernet connection. This method does NOT wait until the system has the ability to
        /// start sending data before returning. This method will throw a connection exception if the systen fails to connect to the device.
        /// </summary>
        /// <param name="Address">The ip address of the device you wish to connect to</param>
        /// <param name="Port">The tcp port you wish to connect to</param>
        /// <param name="timeout">How long you wish to allow the connection to proceed for</param>
        /// <param name="UseFrame">Whether you wish to enable framing to the device or not</param>
        public void Connect(IPAddress Address, int Port, TimeSpan? timeout = null, bool UseFrame = false)
        {
            try
            {
                // State is recorded only after the base connect returns, so a failed attempt
                // leaves the previous address, port and type for Reconnect.
                base.Connect(Address, Port, timeout, UseFrame);
                _connectionType = ConnType.ETH_CONN;
                _ipAddress = Address;
                _tcpPort = Port;
                this._useFrame = UseFrame;
            }
            catch (Exception ex)
            {
                // Protocol-level connection exceptions pass through unchanged; anything else is
                // logged and wrapped in an IOException with the original kept as the inner
                // exception.
                if (ex is ConnectionException || ex is CommunicationErrorException)
                    throw;

                log.Error(ex);
                throw new System.IO.IOException("Connection failed", ex);
            }
        }

        /// <summary>
        /// attempts to connect to a device through the serial port of the computer. 
        /// This method will throw a connection exception if it fails to connect to the device.
        /// </summary>
        /// <param name="portName">The serial port on the computer to connect to.</param>
        /// <param name="baudRate">The baud rate you wish to connect to the device with</param>
        /// <param name="parity">What parity style to use while communicating with the device.</param>
        /// <param name="dataBits">How many data bits to use while communicating with the device</param>
        /// <param name="stopBits">The size of the stop bits to use while communicating with the device.</param>
        /// <param name="handShaking">Whether to use handshaking or not.</param>
        /// <param name="useFraming">Whether to use framing or not</param>
        /// <param name="framingReset">Only used if I am using the serial connection. True - Will send another segment in its own package.
        /// False - Will append the last segment to the end of the previous packet.</param>
        /// <param name="isModem">if yes, the serial line will become a "modem" line, which allows you to use remote dialing to the device.</param>
        /// <param name="handShakeType"></param>
        /// <param name="phoneNumber">The phone number, which is dialed if "IsModem" is yes.</param>
        /// <param name="modemInitializationString">What the computer's modem wants as new commands any time this application starts.</param>
        public void Connect(string portName, int baudRate, Parity parity, int dataBits, StopBits stopBits, bool handShaking,
            bool useFraming, bool framingReset = true, bool isModem = false, Handshake handShakeType = Handshake.RequestToSend, string phoneNumber = "", string modemInitializationString = "")
        {
            try
            {
                // Unlike the Ethernet overload, the serial settings are stored before connecting,
                // so Reconnect retries with these settings even if this first attempt failed.
                _connectionType = ConnType.SERIAL_CONN;
                _comPort = portName;
                _comBaud = baudRate;
                _comParity = parity;
                _comDataBits = dataBits;
                _comStopBits = stopBits;
                _comHandShake = handShaking;
                _useFrame = useFraming;
                this._comFrameReset = framingReset;
                _comIsModem = isModem;
                _comHandShakeType = handShakeType;
                _comPhoneNumber = phoneNumber;
                _comModemInitStr = modemInitializationString;

                base.Connect(_comPort, _comBaud, _comParity, _comDataBits, _comStopBits, _comHandShake, _useFrame, _comFrameReset, _comIsModem,
                    _comHandShakeType, _comPhoneNumber, _comModemInitStr);
            }
            catch (Exception ex)
            {
                // TimeoutException also passes through unchanged here, which the Ethernet overload
                // does not do; all other failures are wrapped in an IOException.
                if (ex is ConnectionException || ex is CommunicationErrorException || ex is TimeoutException)
                    throw;

                log.Error(ex);
                throw new System.IO.IOException("Connection failed", ex);
            }
        }

        /// <summary>
        /// Whether the system will handle hte event or not
        /// </summary>
        public bool HandleSerialDataReceivedEvent
        {
            get
            {
                // The cast assumes the current client is a Framing instance; with any other client
                // type this getter and the setter throw InvalidCastException.
                return ((Framing)this._client).HandleSerialDataReceivedEvent;
            }
            set
            {
                ((Framing)this._client).HandleSerialDataReceivedEvent = value;
            }
        }

        /// <summary>
        /// Terminates the connection with the device.
        /// </summary>
        public new void Disconnect()
        {
            try
            {
                // Disconnect failures are logged and not rethrown, so calling this on a connection
                // that is already closed does not throw.
                base.Disconnect();
            }
            catch (Exception ex)
            {
                log.Error(ex);
            }
        }

        /// <summary>
        /// Issues a reconnect command to the system
        /// </summary>
        public void Reconnect()
        {
            // Replays whichever connect type last recorded its settings; with NO_CONN nothing
            // happens. The Ethernet path uses ConnectAndWait rather than the Connect overload used
            // above, and no path here catches or wraps exceptions.
            if (_connectionType == ConnType.ETH_CONN)
                ConnectAndWait(_ipAddress, _tcpPort, _useFrame);
            else if (_connectionType == ConnType.USB_CONN)
                ConnectUsbIO(_usbDeviceIndex);
            else if (_connectionType == ConnType.SERIAL_CONN)
                base.Connect(_comPort, _comBaud, _comParity, _comDataBits, _comStopBits, _comHandShake, _useFrame,
                     _comFrameReset, _comIsModem, _comHandShakeType, _comPhoneNumber, _comModemInitStr);
        }

        /// <summary>
        /// Attempts to connect to a device through a proxy. The proxy can be on any port that is available.
        /// </summary>
        /// <param name="proxyIp">The ip of the proxy server that is running on a computer</param>
        /// <param name="proxyPort">The port of the proxy server that is running on a computer</param>
        /// <param name="fwdConn">The ip address of the device that you wish to forward to</param>
        /// <param name="fwdPort">The port of the device that you wish to forward to</param>
        /// <param name="user">The username (if any) that you need to login with</param>
        /// <param name="pass">The password (if any) that you need to login with</param>
        /// <returns>Whether the proxy connection was successful</returns>
        public bool Reconnect(IPAddress proxyIp, int proxyPort, IPAddress fwdConn, int fwdPort, string user, string pass)
        {
            // Works only when the current connection is Ethernet; otherwise it returns false
            // without connecting.
            if (_connectionType == ConnType.ETH_CONN)
            {
                // Connect here replaces the recorded address and port with the proxy's, so a later
                // Reconnect() goes to the proxy and not to the forwarded device.
                Connect(proxyIp, proxyPort);
                X509Certificate certificate = null;
                // Returns false only when the secure step reports NotSupported. Otherwise both
                // login and forwarding must return 0 to succeed, and forwarding is skipped when
                // login fails.
                if (GoSecure("a", true, out certificate).HasFlag(SecurityState.NotSupported))
                    return false;
                else
                    if (Login(user, pass) == 0 && (int)ForwardConnection(fwdConn, (ushort)fwdPort) == 0)
                    return true;
            }
            return false;
        }
        #endregion

        #region High Level API

        /// <summary>
        /// Reads all known settings as reported by the Device Tree
        /// </summary>
        /// <returns>a list of the key value pairs from the read</returns>
        public List<KeyValuePair> ReadAllSettings()
        {
            return ReadAllSettings(null);
        }

        /// <summary>
        /// Reads all of the meter data
        /// </summary>
        /// <returns>a list of the key value pairs from the read</returns>
        public List<KeyValuePair> ReadAllMeterData()
        {
            return ReadAllMeterData(null);
        }

        /// <summary>
        /// Reads all of the data in a specified meter group only.
        /// </summary>
        /// <param name="MeteringCommand">The meter to read from. The only valid values are 
        /// MeteringACS7K, MeteringCelerus, and MeteringEdge.</param>
        /// <returns>a list of the key value pairs from the read</returns>
        public List<KeyValuePair> ReadMetering(Commands MeteringCommand)
        {
            return ReadMetering(MeteringCommand, null);
        }

        /// <summary>
        /// Remote discovers for and then parses an ethernet device. This will only work
        /// on Base Ethernet Devices
        /// </summary>
        /// <param name="discoveryTime">How long to look for before timing out.</param>
        /// <param name="inTestMode">True for debugging information, False for operational mode discovery</param>
        /// <param name="timeout">The timeout to use for the calls to send and receive on the current connection.</param>
        /// <returns></returns>
        public EthernetDiscoveryResponseInfo[] RemoteDiscoveryAndParse(int discoveryTime, bool inTestMode, TimeSpan? timeout = null)
        {
            // An unsuccessful discovery gives an empty array, not null, so callers can loop over
            // the result without a null check.
            if (RemoteDiscover(out var responses, discoveryTime, timeout))
            {
                return Multicaster.ParseResponse(responses, inTestMode);
            }
            else
                return new EthernetDiscoveryResponseInfo[0] { };
        }
        #endregion

        #region Converted API
        /// <summary>
        /// Converts a devices Key and Type into a string that can be printed.
        /// </summary>
        /// <param name="Key">The Key in which to read from</param>
        /// <param name="Type">The Type of the given key</param>
        /// <returns>A string containing a representation of the data that was read</returns>
        public string Read(uint Key, BEType Type)
        {
            string[] strings = this.Read(new []{Key}, new []{Type});
            if (strings.Length > 0)
                return strings[0];
            else
                return "";
        }

        /// <summary>
        /// Converts a devices Keys and Types into string(s) that can be printed.
        /// </summary>
        /// <param name="Keys">The Keys in which to read from</param>
        /// <param name="Types">The Types of the given key</param>
        /// <returns>A collection of strings containing a representation of the data. Order is maintained</returns>
        public string[] Read(uint[] Keys, BEType[] Types)
        {
            var ret = new string[Keys.Length];
            var sb = new StringBuilder();
            // The reply is matched to Types by index, so it must hold at least Keys.Length pairs
            // in request order; a shorter reply throws ArgumentOutOfRangeException.
            List<KeyValuePair> data = this.Read(Keys);
            for (var i = 0; i < Keys.Length; ++i)
            {
                ret[i] = ConvertBP.GetValueAsString(Types[i], data[i].Value);
            }
            sb.Append("READ ");
            // ret always has Keys.Length entries, so size is always Keys.Length.
            int size = Keys.Length < ret.Length ? Keys.Length : ret.Length;
            for (int i = 0; i < size; ++i)
            {
                sb.AppendLine(string.Format("{0}({1})", Keys[i], ret[i]));
            }
            log.Verbose(sb.ToString());
            return ret;
        }

        /// <summary>
        /// Reads the value of the devices key in a type of byte[] (no timeout)
        /// </summary>
        /// <param name="Key">The key to read from the device to the console</param>
        /// <returns>byte[] containing the key's value</returns>
        public byte[] ReadBytes(uint Key)
        {
            return ReadBytes(Key, null);
        }

        /// <summary>
        /// Reads the value of hte devices key in a type of byte[] (no timeout)
        /// </summary>
        /// <param name="Key">The key to read from the device to the console</param>
        /// <returns>KeyValuePair containing the key and the key's value</returns>
        public KeyValuePair Read(uint Key)
        {
            return Read(Key, null);
        }

        /// <summary>
        /// Reads the value of hte devices key in a type of byte[] with a defined timeout
        /// </summary>
        /// <param name="Key">The key to read from the device to the console</param>
        /// <param name="timeout">The Timeout to utilize for this read request</param>
        /// <returns>byte[] containing the key's value</returns>
        public byte[] ReadBytes(uint Key, TimeSpan? timeout)
        {
            return Read(Key, timeout).Value;
        }

        /// <summary>
        /// Reads the value of hte devices key in a type of byte[] with a defined timeout
        /// </summary>
        /// <param name="Key">The key to read from the device to the console</param>
        /// <param name="timeout">The Timeout to utilize for this read request</param>
        /// <returns>KeyValuePair containing the key and the key's value</returns>
        public KeyValuePair Read(uint Key, TimeSpan? timeout)
        {
            List<KeyValuePair> ret = Read(new uint[] { Key }, timeout);
            // Gives null for an empty reply or a null first entry, so the ReadBytes overload that
            // calls this throws NullReferenceException in that case.
            if (ret.Count > 0 && ret[0] != null)
                return ret[0];
            return null;
        }

        /// <summary>
        /// Reads the values of the devices keys in a type of byte[][] (no timeout)
        /// </summary>
        /// <param name="Keys">The keys to read from the device to the console</param>
        /// <returns>byte[][] containing the keys' values</returns>
        public byte[][] ReadBytes(uint[] Keys)
        {
            return ReadBytes(Keys, null);
        }

        /// <summary>
        /// Reads the values of the devices keys in a type of KeyValuePair[]
        /// </summary>
        /// <param name="Keys">The keys to read from the device to the console</param>
        /// <returns>List of KeyValuePairs containing the keys' values</returns>
        public List<KeyValuePair> Read(uint[] Keys)
        {
            return Read(Keys, (TimeSpan?)null);
        }

        /// <summary>
        /// Reads the values of the devices keys in a type of byte[][] with a defined timeout
        /// </summary>
        /// <param name="Keys">The keys to read from the device to the console</param>
        /// <param name="timeout">The Timeout to utilize for this read request</param>
        /// <returns>byte[][] containing the keys' values</returns>
        public byte[][] ReadBytes(uint[] Keys, TimeSpan? timeout)
        {
            List<KeyValuePair> result = Read(Keys, timeout);
            // An empty reply gives an empty array, not null.
            if (result.Count <= 0) return new byte[0][];
            var ret = new byte[result.Count][];
            for (int i = 0; i < result.Count; i++)
            {
                ret[i] = result[i].Value;
            }
            return ret;
        }

        /// <summary>
        /// Reads the values of the devices keys in a type of KeyValuePair[]
        /// </summary>
        /// <param name="Keys">The keys to read from the device to the console</param>
        /// <param name="timeout">The Timeout to utilize for this read request</param>
        /// <returns>List of KeyValuePairs containing the keys' values</returns>
        public List<KeyValuePair> Read(uint[] Keys, TimeSpan? timeout)
        {
            // Each key is sent with a null value; base Read fills the values in.
            var kvpsToRead = new List<KeyValuePair>(Keys.Length);

            for (int i = 0; i < Keys.Length; i++)
            {
                kvpsToRead.Add(new KeyValuePair(Keys[i], null));
            }
            return base.Read(kvpsToRead, timeout);
        }

        /// <summary>
        /// Sends the data with the given key
        /// </summary>
        /// <param name="Key">The key to send the data to</param>
        /// <param name="Data">The data to send along with the key message</param>
        /// <param name="Types"></param>
        /// <param name="timeout">the length of time for the write to be allowed</param>
        public void Write(uint Key, string Data, BEType Types, TimeSpan? timeout = null)
        {
            this.Write(new uint[] { Key }, new string[] { Data }, new BEType[] { Types }, timeout);
        }

        /// <summary>
        /// Sends the data with the given keys
        /// </summary>
        /// <param name="Keys">The keys to send the data to</param>
        /// <param name="Data">The data to send along with the key message</param>
        /// <param name="Types"></param>
        /// <param name="timeout">the length of time for the write to be allowed</param>
        public void Write(uint[] Keys, string[] Data, BEType[] Types, TimeSpan? timeout = null)
        {
            var dataToWrite = new byte[Keys.Length][];
            try
            {
                var sb = new StringBuilder();
                // Length checks and conversion run before any data is sent, so a bad string fails
                // the whole batch and nothing is written. Extra data or types are ignored.
                if (Keys.Length < 1 || Keys.Length > Data.Length || Data.Length > Types.Length)
                {
                    log.Error("Keys & Data Mismatch");
                    throw new ArgumentException("Key/Data length mismatch");
                }

                for (int i = 0; i < Keys.Length; i++)
                {
                    dataToWrite[i] = ConvertBP.ConvertValue(Data[i], Types[i]);
                }

                sb.Append("WRITE ");
                for (int i = 0; i < Keys.Length; i++)
                {
                    sb.AppendLine(string.Format("{0}({1})", Keys[i], Data[i]));
                }
                log.Verbose(sb.ToString());
            }
            catch (Exception e)
            {
                log.Error(e);
                throw;
            }
            // This is outside the try, so failures from the actual write are not logged here.
            Write(Keys, dataToWrite, timeout);
        }

        /// <summary>
        /// Sends the data with the given key
        /// </summary>
        /// <param name="Key">The key to send the data to</param>
        /// <param name="Data">The data to send along with the key message</param>
        /// <returns>The unparsable repsonse from the device</returns>
        public List<KeyValuePair> Write(uint Key, byte[] Data)
        {
            return this.Write(new uint[] { Key }, new byte[][] { Data }, null);
        }

        /// <summary>
        /// Sends the data with the given key with a timeout
        /// </summary>
        /// <param name="Key">The key to send the data to</param>
        /// <param name="Data">The data to send along with the key message</param>
        /// <param name="timeout">How long to wait for before Timing-Out</param>
        /// <returns>The unparsable repsonse from the device</returns>
        public List<KeyValuePair> Write(uint Key, byte[] Data, TimeSpan? timeout)
        {
            return this.Write(new uint[] { Key }, new byte[][] { Data }, timeout);
        }

        /// <summary>
        /// Sends the data with the given key
        /// </summary>
        /// <param name="Keys">The key to send the data to</param>
        /// <param name="Data">The data to send along with the key message</param>
        /// <returns>The unparsable responses from the device</returns>
        public List<KeyValuePair> Write(uint[] Keys, byte[][] Data)
        {
            return this.Write(Keys, Data, null);
        }

        /// <summary>
        /// Sends the data with the given key with a timeout
        /// </summary>
        /// <param name="Keys">The key to send the data to</param>
        /// <param name="Data">The data to send along with the key message</param>
        /// <param name="timeout">How long to wait for before timing-out</param>
        /// <returns>The unparsable repsonse from the device</returns>
        public List<KeyValuePair> Write(uint[] Keys, byte[][] Data, TimeSpan? timeout)
        {
            var WriteKeys = new List<KeyValuePair>(Keys.Length);
            for (int i = 0; i < Keys.Length; i++)
            {
                // Data must have at least Keys.Length entries; there is no length check on this
                // overload.
                WriteKeys.Add(new KeyValuePair(Keys[i], Data[i]));
            }

            return base.Write(WriteKeys, timeout);
        }
        #endregion

        #region Security Information
        /// <summary>
        /// Sends a login attempt to the device
        /// </summary>
        /// <param name="Username">the username of the login request</param>
        /// <param name="Password">the password of the login request</param>
        /// <returns>the error code from the login returned by the device</returns>
        public int Login(string Username, string Password)
        {
            // Sends the Username and Password keys as STRING values, plus the Login key with
            // an empty value, in one Security request.
            if (!RemoteCommandSupported(Commands.Security))
                throw new CommandNotSupportedException("The device does not support Security commands");
            List<KeyValuePair> Keys = new List<KeyValuePair>();
            Keys.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.Username,
                ConvertBP.ConvertValue(Username, BEType.STRING)));
            Keys.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.Password,
              ConvertBP.ConvertValue(Password, BEType.STRING)));
            Keys.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.Login, new byte[0]));

            BinaryPacket result = SendData(Commands.Security, CommandHeader.RequestFlags.None, Keys, NextTransactionID);

            // Gives -1 when there is no reply. When the error flag is set, gives the first nonzero
            // error code in the reply, or int.MinValue if no pair carries one; gives 0 on success.
            if (result == null)
                return -1;

            if (result.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
            {
                for (int i = 0; i < result.KVPcount; i++)
                {
                    if (result.KVPs[i].ErrorCode != 0)
                        return result.KVPs[i].ErrorCode;
                }
                return int.MinValue;
            }
            else
                return 0;
        }

        /// <summary>
        /// Sends a logout command to the device
        /// </summary>
        /// <returns>the error code returned by the device</returns>
        public int Logout()
        {
            return SendSecurityAction(Basler.Communication.BinaryProtocol.SecurityKeys.Logout);
        }

        /// <summary>
        /// Gets the Current access level of the user on the device
        /// </summary>
        public uint CurrentAccessLevel
        {
            get
            {
                if (!RemoteCommandSupported(Commands.Security))
                    throw new CommandNotSupportedException("The device does not support Security commands");
                List<KeyValuePair> Keys = new List<KeyValuePair>();
                Keys.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.CurrentAccess, new byte[0]));
                var result = SendData(Commands.Security, CommandHeader.RequestFlags.None, Keys, NextTransactionID);
                // Unlike Login, a null reply is not checked here and leads to
                // NullReferenceException.
                if (result.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
                {
                    if (result.KVPcount <= 0)
                        throw new CommunicationErrorException(-1, new KeyValuePair(0, new byte[0]));

                    var errorCodes = new int[result.KVPcount];
                    for (int i = 0; i < result.KVPcount; ++i)
                    {
                        errorCodes[i] = result.KVPs[i].ErrorCode;
                    }
                    throw new CommunicationErrorException(errorCodes, result.KVPs);
                }
                else
                    return (result.KVPcount >= 1) ? (uint)ConvertBP.GetValue
                        (BEType.UINT32,
                        result.KVPs.Find(x => x.Key == (uint)Basler.Communication.BinaryProtocol.SecurityKeys.CurrentAccess).Value)
                        : 0;
            }
        }

        /// <summary>
        /// Sends a save request to the device
        /// </summary>
        /// <returns>the error code the device returned</returns>
        public int Save()
        {
            return SendSecurityAction(Basler.Communication.BinaryProtocol.SecurityKeys.Save);
        }

        /// <summary>
        /// Restores the originally loaded settings returned by the device  ("Power On Settings")
        /// </summary>
        /// <returns>the error code the device returned</returns>
        public int Restore()
        {
            return SendSecurityAction(Basler.Communication.BinaryProtocol.SecurityKeys.Restore);
        }

        /// <summary>
        /// Sends an Activate command to the device
        /// </summary>
        /// <returns>the error code the device returned</returns>
        public int Activate()
        {
            return SendSecurityAction(Basler.Communication.BinaryProtocol.SecurityKeys.Activate);
        }

        /// <summary>
        /// Sends a LoadDefaults command to teh device
        /// </summary>
        /// <returns>the error code the device returned</returns>
        public int LoadDefaults()
        {
            return SendSecurityAction(Basler.Communication.BinaryProtocol.SecurityKeys.LoadDefaults);
        }

        /// <summary>
        /// Returns whether the device has the passed in settings as "activated" or not.
        /// </summary>
        /// <returns></returns>
        public bool AreSettingsActivated()
        {
            if (!RemoteCommandSupported(Commands.Security))
                throw new CommandNotSupportedException("The device does not support Security commands");
            List<KeyValuePair> Keys = new List<KeyValuePair>();
            Keys.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.AreSettingsActivated, new byte[0]));

            var result = SendData(Commands.Security, CommandHeader.RequestFlags.None, Keys, NextTransactionID);
            // A reply with the error flag set throws, unlike the RangeCheck getter, which returns
            // false for the same case.
            if (result.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
            {
                if (result.KVPcount <= 0)
                    throw new CommunicationErrorException(-1, new KeyValuePair(0, new byte[0]));

                var errorCodes = new int[result.KVPcount];
                for (int i = 0; i < result.KVPcount; ++i)
                {
                    errorCodes[i] = result.KVPs[i].ErrorCode;
                }
                throw new CommunicationErrorException(errorCodes, result.KVPs);
            }
            else
                return (result.KVPcount >= 1) ? ((uint)ConvertBP.GetValue
                        (BEType.UINT32,
                        result.KVPs.Find(x => x.Key == (uint)Basler.Communication.BinaryProtocol.SecurityKeys.AreSettingsActivated).Value) == 0 ? false : true)
                        : false;
        }

        ///<summary>
        ///Sets whether to check the entered value's range or not
        ///</summary>
        public bool RangeCheck
        {
            get
            {
                if (!RemoteCommandSupported(Commands.Security))
                    throw new CommandNotSupportedException("The device does not support Security commands");
                List<KeyValuePair> Keys = new List<KeyValuePair>();
                Keys.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.RangeCheck, new byte[0]));
                var result = SendData(Commands.Security, CommandHeader.RequestFlags.None, Keys, NextTransactionID);
                // Errors are hidden and reported as false, so a false result does not prove range
                // checking is switched off.
                if (result.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
                    return false;
                else
                    return (result.KVPcount >= 1) ? ((uint)ConvertBP.GetValue
                        (BEType.UINT32,
                        result.KVPs.Find(x => x.Key == (uint)Basler.Communication.BinaryProtocol.SecurityKeys.RangeCheck).Value) == 0 ? false : true)
                        : false;
            }
            set
            {
                if (!RemoteCommandSupported(Commands.Security))
                    throw new CommandNotSupportedException("The device does not support Security commands");
                List<KeyValuePair> Keys = new List<KeyValuePair>();
                Keys.Add(new KeyValuePair((uint)Basler.Communication.BinaryProtocol.SecurityKeys.RangeCheck,
                    ConvertBP.ConvertValue(value == true ? "1" : "0", BEType.UINT32)));
                var result = SendData(Commands.Security, CommandHeader.RequestFlags.None, Keys, NextTransactionID);
                if (result.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
                {
                    if (result.KVPcount <= 0)
                        throw new CommunicationErrorException(-1, new KeyValuePair(0, new byte[0]));

                    var errorCodes = new int[result.KVPcount];
                    for (int i = 0; i < result.KVPcount; ++i)
                    {
                        errorCodes[i] = result.KVPs[i].ErrorCode;
                    }
                    throw new CommunicationErrorException(errorCodes, result.KVPs);
                }
            }
        }
        #endregion

        #region Helper Functions

        /// <summary>
        /// Sends the Security Action as dictated by the current communications spec
        /// </summary>
        /// <param name="Key">the key you wish to send</param>
        /// <returns>the error code </returns>
        private int SendSecurityAction(SecurityKeys Key)
        {
            if (!RemoteCommandSupported(Commands.Security))
                throw new CommandNotSupportedException("The device does not support Security commands");
            List<KeyValuePair> Keys = new List<KeyValuePair>();
            Keys.Add(new KeyValuePair((uint)Key, new byte[0]));

            BinaryPacket result = SendData(Commands.Security, CommandHeader.RequestFlags.None, Keys, NextTransactionID);

            // Gives -1 when there is no reply.
            if (result == null)
                return -1;

            if (result.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
            {
                // Assumes an error reply holds at least one pair and takes only the first pair's
                // error code; an empty error reply throws ArgumentOutOfRangeException.
                return result.KVPs[0].ErrorCode;
            }
            else
                return 0;
        }

        /// <summary>
        /// Creates a list of KVPs based off of the keys and data 
        /// provided
        /// </summary>
        /// <param name="Keys">list of keys to add to the list</param>
        /// <param name="Data">list of data to add to the list</param>
        /// <param name="options"></param>
        /// <returns>a list of KVPs</returns>
        private List<KeyValuePair> BuildKVPList(uint[] Keys, byte[][] Data, KvpOptions options)
        {
            if (Keys == null) return new List<KeyValuePair>(0);

            List<KeyValuePair> ret = new List<KeyValuePair>();
            for (int i = 0; i < Keys.Length; i++)
            {
                var tempKvp = new KeyValuePair();
                tempKvp.Key = Keys[i];
                // Keys without matching data get an empty value, so Data may be shorter than Keys
                // or null.
                if (Data != null && Data.Length > i)
                    tempKvp.Value = Data[i];
                else
                    tempKvp.Value = new byte[0];

                if(options != null)
                    tempKvp.Options = options;
                ret.Add(tempKvp);
            }

            return ret;
        }

        public enum ConnType
        {
            NO_CONN =     0,
            USB_CONN =    1,
            ETH_CONN =    2,
            SERIAL_CONN = 3,
        }
        #endregion
    }
}
