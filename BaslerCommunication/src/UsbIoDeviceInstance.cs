using System;
using USBIOCOMInterOp;

namespace Basler.Communication
{
    /// <summary>
    /// Wraps one USBIO COM device object. Methods return the driver's error code cast to
    /// USBIOCOM_ERR_CODES and leave the handling to the caller. Only a few methods catch
    /// exceptions.
    /// </summary>
    internal class UsbIoDeviceInstance : IDisposable {

        #region Constants, Fields, Events and Types

        // Descriptor buffers size
        public const int DEVICE_DESC_SIZE = 18;
        public const int CONFIG_DESC_SIZE = 9;
        public const int ENDPOINT_DESC_SIZE = 7;
        public const int STR_DESC_MANUFACTURER_SIZE = 100;
        public const int STR_DESC_PRODUCT_SIZE = 100;
        public const int STR_DESC_CONFIGURATION_SIZE = 100;
        public const int STR_DESC_TRANS_TYPE_SIZE = 100;
        public const int STR_DESC_SERIAL_NUM_SIZE = 50;

        // Buffers to be assigned to one pipe transfer;
        public const int NUM_OF_TRANSFER_BUFFERS_FULL = 32;
        // Buffers to be assigned to one pipe transfer;
        public const int NUM_OF_TRANSFER_BUFFERS_HIGH = 32;

        // Tell USBIO.DLL to retry USB transaction if error occurs.
        // Maximum number of retries;
        public const int MAX_TRANSFER_ERROR_COUNT = 20;

        // Maximal FIFO size for full speed
        public const int MAX_FIFO_FULL_SPEED = 64;

        /// <summary>
        /// Passed to the driver as the maximum transfer size for every interface added by
        /// AddInterfaces. The same value is exposed by MaxTransferSize.
        /// </summary>
        private const int _maxTransferSize = 4096;

        private void ReadComplete_Handler(object Obj)
        {
            // Read completions are forwarded only when the instance was built with handleReadEvent
            // set. Otherwise subscribers to ReadComplete are never called.
            if (_handleReadComplete && ReadComplete != null) {
                ReadComplete();
            }
        }
        private void WriteComplete_Handler(object Obj)
        {
            if (WriteComplete != null) {
                WriteComplete();
            }
        }

        private void WriteStatusAvailable_Handler(object Obj)
        {
            if (WriteStatusAvailable != null) {
                WriteStatusAvailable();
            }
        }

        private void PnPAddNotification_Handler(object Obj)
        {
            if (PnPAddNotification != null) {
                PnPAddNotification();
            }
        }

        private void PnPRemoveNotification_Handler(object Obj)
        {
            if (PnPRemoveNotification != null) {
                PnPRemoveNotification();
            }
        }

        /// <summary>
        /// Set to null by Dispose. Any later call that uses the device will then throw
        /// NullReferenceException.
        /// </summary>
        private USBIOCOMInterOp.USBIOInterface3Class _device;
        private readonly bool _handleReadComplete;
        /// <summary>
        /// These counters are updated by ReadData and WriteData only. They are never reset during
        /// the life of the instance.
        /// </summary>
        private long _readCount = 0;
        private long _writeCount = 0;
        private long _bytesRead = 0;
        private long _bytesWritten = 0;
        /// <summary>
        /// Stays 0 until StartReading runs, and likewise for the write size until StartWriting
        /// runs.
        /// </summary>
        private int _maxBulkReadSize = 0;
        private bool _handlePNPEvent = false;
        private int _maxBulkWriteSize = 0;

        // Public Event Declarations
        public event ReadCompleteEventHandler ReadComplete;
        public event WriteCompleteEventHandler WriteComplete;
        public event WriteStatusAvailableEventHandler WriteStatusAvailable;
        public event PnPAddNotificationEventHandler PnPAddNotification;
        public event PnPRemoveNotificationEventHandler PnPRemoveNotification;

        public delegate void ReadCompleteEventHandler();
        public delegate void WriteCompleteEventHandler();
        public delegate void WriteStatusAvailableEventHandler();
        public delegate void PnPAddNotificationEventHandler();
        public delegate void PnPRemoveNotificationEventHandler();

        // Descriptor type
        public enum StringDescriptorTypes
        {
            // All language ids
            AllLanguageIds,
            // Manufacturer name
            Manufacturer,
            // Product name
            Product,
            // Configuration
            Configuration,
            // Transfer type
            TransferType,
            // Serial number
            SerialNumber
        }

        // Device Endpoint indices
        // Default control pipe;
        // Read data pipe;
        // Write data pipe;
        public enum EndPointIndices
        {
            /// <summary>
            /// These values are passed as the descriptor index in GetEndpointDescriptor, so 1 and 2
            /// select the read and write endpoints.
            /// </summary>
            Default = 0,
            Read = 1,
            Write = 2
        }

        // Endpoint sync types
        // No synchronization;
        // Source and sink sync clocks are independent;
        // Source sync clock is derived from sink clock;
        // Use explicit feedback EPs the source rate;
        public enum EndpointSyncTypes
        {
            NoSync = 0,
            Asynchronous = 1,
            Adaptive = 2,
            Synchronous = 3
        }

        // Endpoint usage types
        // Isochronous: data write/read EP;
        // Isochronous: feedback EP;
        // Isochronous: associated explicit feedback EP;
        // Reserved for future use;
        public enum EndpointUsageTypes
        {
            Data = 0,
            Feedback = 1,
            ExplicitFeedbackData = 2,
            Reserved = 3
        }

        // Endpoint transfer types
        // Control Type;
        // Isochronous Type;
        // Bulk Type;
        // Interrupt Type;
        public enum EndpointTransferTypes
        {
            Control = 0,
            Isochronous = 1,
            Bulk = 2,
            Interrupt = 3
        }

        // Configuration attributes
        // Reserved, don't use
        [Flags()]
        public enum ConfigurationAttributes
        {
            Reserved1 = 1,
            Reserved2 = 2,
            Reserved3 = 4,
            Reserved4 = 8,
            Reserved5 = 16,
            //  Device can wake up from suspend;
            RemoteWakeUp = 32,
            //  Device remains powered during suspend;
            SelfPowered = 64,
            //  Device wakes up host;
            BusPowered = 128
        }
        #endregion

        #region Constructor and Device Methods

        /// <summary>
        /// Both flags are fixed at construction. The read flag is readonly and decides for the life
        /// of the object whether ReadComplete is raised.
        /// </summary>
        public UsbIoDeviceInstance(bool handleReadEvent=false, bool handlePNPEvent=false)
        {
            _handlePNPEvent = handlePNPEvent;
            _device = new USBIOInterface3Class();
            _handleReadComplete = handleReadEvent;
            _device.ReadComplete += ReadComplete_Handler;
            _device.WriteComplete += WriteComplete_Handler;
            _device.WriteStatusAvailable += WriteStatusAvailable_Handler;
            if (_handlePNPEvent) {
                _device.PnPAddNotification += PnPAddNotification_Handler;
                _device.PnPRemoveNotification += PnPRemoveNotification_Handler;
            }
        }

        public int EnumerateDevices(string SymbolicName)
        {
            int NumberOfDevices;
            _device.EnumerateDevices(SymbolicName, out NumberOfDevices);
            return NumberOfDevices;
        }


        public USBIOCOM_ERR_CODES OpenDevice(int index)
        {
            int ErrorCode;

            _device.OpenDevice(index, out ErrorCode);
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public void CloseDevice()
        {
            _device.CloseDevice();
        }

        public USBIOCOM_ERR_CODES AddInterfaces(int count)
        {
            int ErrorCode = 0;

            // Interfaces are added in order from 0. The loop stops at the first non-zero error, so
            // interfaces added before the failure stay added. A count of 0 or less returns success
            // without any call.
            for (int i = 0; ((i < count) && (ErrorCode == 0)); i++) {
                _device.AddInterface(i, 0, _maxTransferSize, out ErrorCode);
            }
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES SetConfiguration()
        {
            int ErrorCode;

            _device.SetConfiguration(0, out ErrorCode);
            // A BADSTATE result gets exactly one retry, and the second result is returned whatever
            // it is. Any other error is returned at once.
            if (ErrorCode == (int)USBIOCOM_ERR_CODES.USBIOERR_BADSTATE) {
                _device.SetConfiguration(0, out ErrorCode);
            }
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES GetConfiguration(out byte configValue)
        {
            int ErrorCode;
            _device.GetConfiguration(out configValue, out ErrorCode);
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES GetStatus(ref int statusValue,
                                            USBIOCOM_REQUEST_RECIPIENT recepient,
                                            int index)
        {
            // Preset so that an exception thrown by the COM call is reported as DEVICEINUSE
            // instead of propagating.
            int ErrorCode = (int)USBIOCOM_ERR_CODES.USBIOERR_DEVICEINUSE;
            try
            {
                _device.GetStatus(out statusValue, (int)recepient, index, out ErrorCode);
            }
            catch (Exception e) { }
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public bool GetHighSpeedOperationStatus()
        {
            return Convert.ToBoolean(_device.IsOperatingAtHighSpeed);
        }

        public USBIOCOM_ERR_CODES GetDeviceDescriptor(out byte[] descriptor, ref int size)
        {
            int ErrorCode;
            // The caller's size sets the buffer length. The driver may update size, so callers
            // should read the returned size rather than the array length.
            byte[] descriptorData = new byte[size];
            _device.GetDeviceDescriptor(ref descriptorData, ref size, out ErrorCode);
            descriptor = descriptorData;
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES GetConfigurationDescriptor(out byte[] descriptor, ref int size)
        {
            int ErrorCode;
            byte[] descriptorData = new byte[size];
            _device.GetConfigurationDescriptor(ref descriptorData, ref size, 0, out ErrorCode);
            descriptor = descriptorData;
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES GetEndpointDescriptor(out byte[] descriptor, ref int size,
                                                        EndPointIndices index, int langID = 0x409)
        {
            int ErrorCode;
            byte[] descriptorData = new byte[size];
            // assuming that we have a second interface '0'
            _device.GetDescriptor(ref descriptorData, ref size, 2, (int)USBIOCOM_DESCRIPTOR_TYPE.USBIO_DEVICE_TYPE_ENDPOINT, (int)index, langID, out ErrorCode);
            descriptor = descriptorData;
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES GetStringDescriptor(out byte[] descriptor, ref int size,
                                                      StringDescriptorTypes index, int langID=0x409)
        {
            int ErrorCode;
            // The enum's ordinal is used directly as the descriptor index: AllLanguageIds is 0,
            // Manufacturer 1, up to SerialNumber 5. Reordering the enum changes which string is
            // requested.
            byte descIndex = Convert.ToByte(index);
            byte[] descriptorData = new byte[size];
            _device.GetStringDescriptor(ref descriptorData, ref size, descIndex, langID, out ErrorCode);
            descriptor = descriptorData;
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES Bind(byte Address)
        {
            int ErrorCode;
            _device.Bind(Address, out ErrorCode);
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES Unbind()
        {
            int ErrorCode;
            _device.Unbind(out ErrorCode);
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES AbortPipe()
        {
            int ErrorCode;
            _device.AbortPipe(out ErrorCode);
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES StartReading(int maxErrorCount=MAX_TRANSFER_ERROR_COUNT)
        {
            int ErrorCode;

            // This queries the speed through EndPointFifoSize, and the branch below queries it
            // again. At full speed this gives 64 bytes and 32 buffers.
            int transferSize = EndPointFifoSize;
            int numOfTransferBuffers;
            if (GetHighSpeedOperationStatus()) {
                numOfTransferBuffers = NUM_OF_TRANSFER_BUFFERS_HIGH;
            } else {
                numOfTransferBuffers = NUM_OF_TRANSFER_BUFFERS_FULL;
            }
            _device.StartReading(transferSize, numOfTransferBuffers,
                maxErrorCount, out ErrorCode);
            // For example, 64 * 32 = 2048 bytes at full speed. At high speed the driver's FIFO
            // size times 32 is used.
            _maxBulkReadSize = EndPointFifoSize * numOfTransferBuffers;

            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES StartWriting(int maxErrorCount=MAX_TRANSFER_ERROR_COUNT,
                                               bool handleWriteStatus=false)
        {
            int ErrorCode;

            int transferSize = EndPointFifoSize;
            int numOfTransferBuffers;
            if (GetHighSpeedOperationStatus()) {
                numOfTransferBuffers = NUM_OF_TRANSFER_BUFFERS_HIGH;
            } else {
                numOfTransferBuffers = NUM_OF_TRANSFER_BUFFERS_FULL;
            }

            int WriteStatusFlag;
            if (handleWriteStatus) { // to notify application for abort pipe
                // Bit 0 asks the driver to report status for each write. That status is what
                // WriteStatusAvailable is raised for.
                WriteStatusFlag = 0x01; //USBIO_ASYNC_REPORT_STATUS_MASK
            } else {
                WriteStatusFlag = 0x00;//USBIO_ASYNC_NO_REPORT_MASK
            }
            _device.StartWriting(transferSize, numOfTransferBuffers,
                maxErrorCount, WriteStatusFlag, out ErrorCode);
            // Computed as in StartReading. It is only valid after StartWriting has been called.
            _maxBulkWriteSize = EndPointFifoSize * numOfTransferBuffers;
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES ReadData(ref byte[] buffer, ref int byteCount)
        {
            // Preset so that a thrown exception returns DEVICEINUSE. The counters are then left
            // unchanged.
            int ErrorCode = (int)USBIOCOM_ERR_CODES.USBIOERR_DEVICEINUSE;
            try
            {
                // The timeout is set to 1000 before every read. Any value set elsewhere through
                // Device is overwritten.
                _device.DeviceRequestTimeout = 1000;
                _device.ReadData(ref buffer, out byteCount, out ErrorCode);
                _readCount++;
                // The byte count reported by the driver is added, not the buffer length. This
                // differs from WriteData.
                _bytesRead += byteCount;
            }
            catch (Exception e) { }
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        public USBIOCOM_ERR_CODES WriteData(ref byte[] buffer, int userID)
        {
            int ErrorCode;
            _device.WriteData(ref buffer, userID, out ErrorCode);
            _writeCount++;
            // The full buffer length is counted whether or not the write succeeded.
            _bytesWritten += buffer.Length;
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }
        
        /// <summary>
        /// This function will run a device reset which will fail if the device is in a bad state
        /// </summary>
        /// <returns></returns>
        public USBIOCOM_ERR_CODES ResetDevice()
        {
            int ErrorCode;
            _device.ResetDevice(out ErrorCode);
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        /// <summary>
        /// This function will ensure the read pipe is reset. It can be safely invoked
        /// </summary>
        /// <remarks></remarks>
        public USBIOCOM_ERR_CODES ResetPipe()
        {
            // Preset so that an exception from the COM call is reported as DEVICEINUSE rather than
            // thrown.
            int ErrorCode = (int)USBIOCOM_ERR_CODES.USBIOERR_DEVICEINUSE;
            try
            {
                _device.ResetPipe(out ErrorCode);
            }
            catch (Exception ex) { }
            return (USBIOCOM_ERR_CODES)ErrorCode;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the reference to the USBIO device object.
        /// </summary>
        /// <value></value>
        /// <returns>Reference to an USBIO device instance.</returns>
        public USBIOInterface3Class Device
        {
            get { return _device; }
        }

        /// <summary>
        /// Gets whether the class was initialized to handle read events.
        /// </summary>
        /// <value></value>
        /// <returns>True if read event was set to be handled, false otherwise.</returns>
        public bool HandleReadComplete
        {
            get { return _handleReadComplete; }
        }

        /// <summary>
        /// Gets the class fifo size according to the final device operational data speed.
        /// </summary>
        /// <value></value>
        /// <returns>Class fiofo size.</returns>
        public int EndPointFifoSize
        {
            get
            {
                // Only at high speed is the driver's endpoint FIFO size used. At full speed the
                // size is fixed at 64.
                if (GetHighSpeedOperationStatus()) {
                    return Device.EndpointFifoSize;
                }
                return MAX_FIFO_FULL_SPEED;
            }
        }

        /// <summary>
        /// Gets the original maximum transfer size expected to be
        /// used by pipes. This is conveyed to the device driver when the
        /// interfaces are added.
        /// </summary>
        public int MaxTransferSize
        {
            get { return _maxTransferSize; }
        }

        /// <summary>
        /// Gets the maximum possible size of a single bulk read.
        /// </summary>
        public int MaxBulkReadSize
        {
            get { return _maxBulkReadSize; }
        }

        /// <summary>
        /// Gets the maximum possible size of a single bulk write.
        /// </summary>
        public int MaxBulkWriteSize
        {
            get { return _maxBulkWriteSize; }
        }

        /// <summary>
        /// Gets the total amount of reads performed by the class.
        /// </summary>
        /// <value></value>
        /// <returns>Number of USB read operation done.</returns>
        public long ReadCount
        {
            get { return _readCount; }
        }

        /// <summary>
        /// Gets the total amount of writes performed by the class.
        /// </summary>
        /// <value></value>
        /// <returns>Number of USB write operation done.</returns>
        public long WriteCount
        {
            get { return _writeCount; }
        }

        /// <summary>
        /// Gets the total amount of bytes received by the class.
        /// </summary>
        /// <value></value>
        /// <returns>Number of bytes read from USB device.</returns>
        public long BytesRead
        {
            get { return _bytesRead; }
        }

        /// <summary>
        /// Gets the total amount of bytes sent by the class.
        /// </summary>
        /// <value></value>
        /// <returns>Number of bytes written to USB device.</returns>
        public long BytesWritten
        {
            get { return _bytesWritten; }
        }
        #endregion

        public void Dispose()
        {
            // Transfers are stopped and the device closed before the COM object is let go.
            _device?.StopReading();
            _device?.StopWriting();
            _device?.CloseDevice();
            _device = null;
        }
    }
}
