/*
 * Adapts a USB device controller to the IConnection interface. Connect discovers devices, opens
 * the one at the given index, and retries after a port cycle or re-initialisation if the device is
 * unresponsive or reports a configuration error. For the CP2102 serial bridge it then configures
 * the line and sends model probes. Discover, Connected, Connect, Read and Write share CommandLock,
 * so one request/response never interleaves with another. Close detaches the handlers, disconnects
 * and drops the controller, and a later Connect builds a new one.
 */
using System;
using System.Diagnostics;
using System.Threading;
using System.Runtime.InteropServices;
using System.IO.Ports;
using Basler.TracerX;
using Basler.Generic.Utilities;


namespace Basler.Communication
{
    partial class UsbIO : IConnection
    {
        private const string BASLER_VENDOR_ID = "0x17CD";
        private const string BE1_11_PRODUCT_ID = "0x0001";
        private const string SERIAL_CP2102_PRODUCT_ID = "0x0002";
        private const string KINETIS_MQX_PRODUCT_ID = "0x0003";
        /// <summary>
        /// The setup probe keeps reading until at least this many bytes have arrived in one attempt
        /// or the timeout passes.
        /// </summary>
        private const int SERIAL_MODEL_REPLY = 14;             //value provided by F/W
        /// <summary>
        /// Used both as the per-attempt read limit in SetupSerialConnection and as the pause before
        /// each rediscovery in Connect.
        /// </summary>
        private const int SERIAL_SETUP_TIMEOUT = 1000;         //in milliseconds
        private const int DEFAULT_BAUD = 300;

        #region Instance variables & properties
        protected static readonly Logger log = Logger.GetLogger( "Basler.Communication.BinaryProtocol.UsbIO" );

        int _deviceIndex;
        /// <summary>
        /// Set only after Connect opens the device; Close checks it before the BE1-11 port-cycle
        /// step and then clears it.
        /// </summary>
        bool openedConnection = false;
        private UsbDeviceController _usbController;
        /// <summary>
        /// In milliseconds; Read passes it to ReadUntilSize as the limit for collecting the full
        /// requested size.
        /// </summary>
        private int timeout = 5000;

        /// <summary>
        /// This lock guards a single USB request/response, so two DoCommand() calls can't mingle their data for one device.
        /// </summary>
        private object CommandLock = new object();

        public int DeviceIndex
        {
            get
            {
                return _deviceIndex;
            }
        }

        public override int Timeout
        {
            get
            {
                return timeout;
            }
            set
            {
                timeout = value;
            }
        }

        #endregion


        #region IConnection methods

        /// <summary>
        /// Attaches the handlers but does not open anything; Connect must run before Read or Write
        /// return data.
        /// </summary>
        public UsbIO(int deviceIndex)
        {
            _usbController = new UsbDeviceController();
            AddHandlers();

            _deviceIndex = deviceIndex;
        }

        public static string GetUSBDeviceName(int index)
        {
            // For example, index 2 gives "USBIODevice:2".
            return string.Format("USBIODevice:{0}", index);
        }
        public int Discover()
        {
            lock (CommandLock)
            {

                // Returns 0 both when discovery fails and when no device is found.
                _usbController.InitializeForDiscovery();
                int deviceCount = 0;
                if (_usbController.Discover(ref deviceCount))
                {
                    return deviceCount;
                }
                else
                    return 0;
           }
        }
				

        public override bool Connected
        {
            get
            {
                lock (CommandLock)
                {
                    if (_usbController != null)
                        return _usbController.IsOpen;
                    else
                        return false;
                }
            }
        }

        public string ModelName()
        {
            return _usbController.ModelName;
        }

        public void Connect()
        {
            this.Connect(DEFAULT_BAUD, true);
        }

        public void Connect(int baudrate, bool handshaking)
        {
            lock (CommandLock)
            {
              // Close sets the controller to null, so this rebuilds it and reattaches the
              // handlers, letting the same instance reconnect.
              if(_usbController == null)
               {
                  _usbController = new UsbDeviceController();
                  AddHandlers();
               }
                _usbController.Initialize(true);
                
                int deviceCount = 0;

                if (_usbController.Discover(ref deviceCount))
                {
                    // The device may still be enumerating. For example, with index 1 and only one
                    // device found, it waits one second and discovers again.
                    if (deviceCount <= _deviceIndex)
                    {
                        Thread.Sleep(SERIAL_SETUP_TIMEOUT);
                        _usbController.Discover(ref deviceCount);
                    }

                    // If too few devices are still present, Connect returns without opening or
                    // throwing, and Connected stays false.
                    if (deviceCount > _deviceIndex)
                    {
                        _usbController.Connect(_deviceIndex);
                        if (_usbController.DeviceNotResponding)
                        {
                            _usbController.CyclePort(_deviceIndex);
                        }

                        // This may mean the USB connection is hung, which can happen if we exited a prior power
                        // supply process abnormally.  Unplug and replug the device.
                        if (_usbController.SetConfigError || _usbController.DeviceNotResponding)
                        {
                            Thread.Sleep(SERIAL_SETUP_TIMEOUT);
                            _usbController.Initialize(true);
                            deviceCount = 0;
                            // The second attempt connects only if rediscovery again finds the
                            // index.
                            if (_usbController.Discover(ref deviceCount) && deviceCount > _deviceIndex)
                            {
                                _usbController.Connect(_deviceIndex);
                            }
                        }

                        // If the device is still not open here, openedConnection stays false and
                        // no serial setup runs.
                        if (_usbController.IsOpen)
                        {
                            if ( (_usbController.IdVendor == BASLER_VENDOR_ID) && (_usbController.IdProduct == KINETIS_MQX_PRODUCT_ID))                             
                            {
                                _usbController.SendExtraEmptyPacket = true;
                            }
                            SetupSerialConnection(baudrate, handshaking);
                            openedConnection = true;
                        }

                    }
                }
            }
        }
        /// <summary>
        /// Acts only on the CP2102 vendor/product pair; for any other device it returns without
        /// doing anything.
        /// </summary>
        public void SetupSerialConnection(int baudrate, bool handshaing)
        {
            // BE1-11 uses a CP2102
            if (_usbController.IdVendor == BASLER_VENDOR_ID && _usbController.IdProduct == SERIAL_CP2102_PRODUCT_ID)
            {
                // Configures 8 data bits, no parity and one stop bit at the requested baud rate.
                _usbController.SetupSerialConnectionCP2102(baudrate, Parity.None, 8, StopBits.One, handshaing);

                _usbController.DeviceReader.ResetPipe();
                _usbController.DeviceWriter.ResetPipe();

                // Is the machine warmed up, and does it understand [model] requests?
                Stopwatch watch = new Stopwatch();
                byte[] command = { 0, 0, 0, 7, 0, 0, 0, 8 };   // [model]
                byte[] reply = new byte[_usbController.DeviceReader.MaxBulkReadSize];
                int read = 0;
                // There is no early exit, so all three probes are always sent. Each one waits up
                // to one second for SERIAL_MODEL_REPLY bytes.
                for (int i = 0; i < 3; ++i) // Try up to 3 times
                {
                    watch.Reset();
                    read = 0;
                    // Byte 5 starts at 0, so the three attempts carry 1, 2 and 3.
                    command[5] += 1;    // Increment Sequence number
                    _usbController.Write(ref command, 0, command.Length);
                    watch.Start();
                    while (read < SERIAL_MODEL_REPLY && watch.ElapsedMilliseconds < SERIAL_SETUP_TIMEOUT)
                    {
                        Thread.Sleep(100);
                        // Each read lands at the start of reply and overwrites earlier bytes; only
                        // the byte count is used.
                        read += _usbController.ReadUntilSize(ref reply, 0, _usbController.Available, TimeSpan.FromMilliseconds(SERIAL_SETUP_TIMEOUT));
                    }
                }
                Thread.Sleep(200);  // Give it time to settle
                // Drains leftover replies until a read returns nothing. If the last attempt read
                // nothing, no flush happens.
                while (read > 0)    // Flush the buffer
                {
                    read = _usbController.ReadUntilSize(ref reply, 0, _usbController.Available, TimeSpan.FromMilliseconds(SERIAL_SETUP_TIMEOUT));
                }
            }
        }


        public override void Close()
        {
            try
            {
                   if (_usbController != null)
                    {
                        // Handlers are removed before Disconnect so the controller's events no
                        // longer reach this instance.
                        RemoveHandlers();
                        _usbController.Disconnect();
                        // Workaround for hang that occurs disconnecting BE1-11 if nothing's been done
                        // this session.  Under the covers, ResetDevice() runs fine, but UsbPortDisable
                        // hangs at the API level.
                        if (_usbController.IdProduct == BE1_11_PRODUCT_ID && openedConnection)
                        {
                            // Model name might be empty, so just do it.
                            if (ModelName() == "BE1-11" || string.IsNullOrWhiteSpace(ModelName()))
                                _usbController.CyclePort(DeviceIndex);
                        }
                        _usbController = null;
                        openedConnection = false;
                    }
                
            }
            catch (Exception)
            {
                // Whatever throws, the controller ends up null, and a later Connect starts from
                // scratch.
                if (_usbController != null)
                {
                    _usbController = null;
                }
            }
        }

 
        /// <summary>
        /// This method won't return unless it reads the requested size.
        /// </summary>
        public override int Read(byte[] buffer, int offset, int size)
        {
            int bytesReceived = 0;
            lock (CommandLock)
            {

                    // This read can block up to the timeout, and can return short if the device isn't responding.
                    if (_usbController == null || _usbController.IsOpen == false)
                    {
                        // -1 signals "not open" rather than a timeout, unlike a short read.
                        return -1;
                    }
                    else
                    {
                        // bytesReceived is still 0 here, so this is one call for the whole size at
                        // the given offset.
                        bytesReceived = _usbController.ReadUntilSize(ref buffer, bytesReceived + offset, size - bytesReceived, TimeSpan.FromMilliseconds(Timeout));
                     }
                
            }
            // Checked outside the lock. Any read that returns less than the requested size,
            // including a device that stops responding, becomes a TimeoutException.
            if (bytesReceived < size)
            {
                throw new TimeoutException( "Timeout In UsbIO Read" );
            }
            return bytesReceived;
        }

        public override bool Write(byte[] buffer, int offset, int size)
        {
            lock (CommandLock)
            {
                // Reports success when any byte was written, not necessarily the full size.
                return _usbController.WriteUntilSize(ref buffer, offset, size) > 0;
            
            }
        }

        #endregion
 
   
      
        #region Event Handlers
        private void AddHandlers()
        {
            _usbController.Message += new UsbDeviceController.DelMessage(MessageHandler);
            _usbController.Error += new UsbDeviceController.DelMessage(ErrorHandler);

        }

        private void RemoveHandlers()
        {
            // Removal works with new delegate instances because delegates compare equal by target
            // and method.
            _usbController.Message -= new UsbDeviceController.DelMessage(MessageHandler);
            _usbController.Error -= new UsbDeviceController.DelMessage(ErrorHandler);

        }

        #endregion
        


        public override bool LowLevelWrite(byte[] buffer, int offset, int size)
        {
            // Forwards to Write, so it takes the same lock and has the same success rule.
            return Write( buffer, offset, size );
        }

        public override int LowLevelRead(byte[] buffer, int offset, int size)
        {
            // Forwards to Read, so it has the same timeout, the same -1 result when closed, and
            // the same TimeoutException on a short read.
            return Read( buffer, offset, size );
        }

    }
}
