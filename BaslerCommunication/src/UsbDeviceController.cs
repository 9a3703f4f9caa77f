/*
 * Drives one USB device through the USBIO interop. Initialize must run first, since Discover,
 * Connect, CyclePort and the CP2102 requests all use the control instance it creates. Connect
 * reads the vendor and product IDs, sets the configuration, reads the product name, and then opens
 * two further instances on the same device index: one bound to the IN endpoint and one to the OUT
 * endpoint. Available pulls one read from the device into a locked byte queue, and ReadUntilSize
 * polls it until enough bytes have come. Disconnect closes the pipes and empties the queue, so no
 * bytes carry over into the next connection.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Text;
using System.Threading;
using Basler.Communication;
using USBIOCOMInterOp;

namespace Basler.Generic.Utilities
{
    /// <summary>
    /// One USB device through the USBIO driver: a control instance (discovery, descriptors, configuration),
    /// a reader bound to the bulk IN endpoint and a writer bound to the bulk OUT endpoint. Read bytes queue up
    /// until asked for.
    /// </summary>
    internal class UsbDeviceController
    {
        /// <summary>USBIO's default device interface GUID.</summary>
        private const string DRIVER_GUID = "{325ddf96-938c-11d3-9e34-0080c82727f4}";
        /// <summary>
        /// These are the USB bmRequestType fields for the vendor requests: type 2 is vendor and
        /// recipient 1 is interface.
        /// </summary>
        private const int VENDOR_REQUEST = 2, RECIPIENT_INTERFACE = 1;

        public delegate void DelMessage(string message);
        public event DelMessage Message;
        public event DelMessage Error;

        private UsbIoDeviceInstance control;
        /// <summary>
        /// Fill fills this queue and ReadUntilSize and Disconnect drain it, each under a lock on
        /// the queue itself.
        /// </summary>
        private readonly Queue<byte> received = new Queue<byte>();

        public UsbIoDeviceInstance DeviceReader { get; private set; }
        public UsbIoDeviceInstance DeviceWriter { get; private set; }
        public bool IsOpen { get; private set; }
        public bool DeviceNotResponding { get; private set; }
        public bool SetConfigError { get; private set; }
        public string ModelName { get; private set; } = string.Empty;
        public string IdVendor { get; private set; } = string.Empty;
        public string IdProduct { get; private set; } = string.Empty;
        public bool SendExtraEmptyPacket { get; set; }

        /// <summary>
        /// Disconnect runs before the control instance is replaced, so the reader and writer of an
        /// earlier connection are closed first.
        /// </summary>
        public void Initialize(bool handlePnPEvents)
        {
            Disconnect();
            control = new UsbIoDeviceInstance(false, handlePnPEvents);
        }

        public void InitializeForDiscovery() => Initialize(false);

        /// <summary>
        /// If enumeration throws, deviceCount keeps its incoming value and the error is only raised
        /// as an event.
        /// </summary>
        public bool Discover(ref int deviceCount)
        {
            try
            {
                deviceCount = control.EnumerateDevices(DRIVER_GUID);
                return true;
            }
            catch (Exception x)
            {
                Error?.Invoke("USB discovery failed: " + x.Message);
                return false;
            }
        }

        private bool Check(USBIOCOM_ERR_CODES code, string what)
        {
            if (code == USBIOCOM_ERR_CODES.USBIOERR_SUCCESS) return true;
            Error?.Invoke(what + " failed: " + code);
            return false;
        }

        public void Connect(int index)
        {
            // Both flags are cleared so that they describe only this attempt.
            DeviceNotResponding = SetConfigError = false;
            if (!Check(control.OpenDevice(index), "Open device")) return;
            int size = UsbIoDeviceInstance.DEVICE_DESC_SIZE;
            // Bytes 8 to 11 are read below, so fewer than 12 bytes is treated as no answer.
            if (!Check(control.GetDeviceDescriptor(out byte[] desc, ref size), "Device descriptor") || size < 12)
            {
                DeviceNotResponding = true;
                return;
            }
            // The USB device descriptor stores idVendor and idProduct little-endian. For example,
            // desc[8]=0x10 and desc[9]=0xC4 give "0xC410".
            IdVendor = "0x" + (desc[9] << 8 | desc[8]).ToString("X4");
            IdProduct = "0x" + (desc[11] << 8 | desc[10]).ToString("X4");
            // The non-short-circuit | makes both calls run and report their errors even when the
            // first one fails.
            SetConfigError = !Check(control.AddInterfaces(1), "Add interface") | !Check(control.SetConfiguration(), "Set configuration");
            if (SetConfigError) return;
            size = UsbIoDeviceInstance.STR_DESC_PRODUCT_SIZE;
            // A string descriptor starts with a length byte and a type byte, followed by UTF-16LE
            // text. A size of 10 therefore yields 8 bytes, which is 4 characters.
            if (control.GetStringDescriptor(out byte[] product, ref size, UsbIoDeviceInstance.StringDescriptorTypes.Product) == USBIOCOM_ERR_CODES.USBIOERR_SUCCESS && size > 2)
                ModelName = Encoding.Unicode.GetString(product, 2, size - 2);
            DeviceReader = OpenPipe(index, UsbIoDeviceInstance.EndPointIndices.Read);
            DeviceWriter = OpenPipe(index, UsbIoDeviceInstance.EndPointIndices.Write);
            // The && chain tries StartWriting only after StartReading succeeds. Pipes that opened
            // stay assigned even when IsOpen ends up false, and Disconnect closes them.
            IsOpen = DeviceReader != null && DeviceWriter != null
                && Check(DeviceReader.StartReading(), "Start reading") && Check(DeviceWriter.StartWriting(), "Start writing");
            if (IsOpen) Message?.Invoke("USB device " + index + " open: " + ModelName);
        }

        private UsbIoDeviceInstance OpenPipe(int index, UsbIoDeviceInstance.EndPointIndices endpoint)
        {
            int size = UsbIoDeviceInstance.ENDPOINT_DESC_SIZE;
            // In the USB endpoint descriptor, byte 2 is bEndpointAddress, which Bind takes below.
            if (!Check(control.GetEndpointDescriptor(out byte[] desc, ref size, endpoint), "Endpoint descriptor")) return null;
            UsbIoDeviceInstance pipe = new UsbIoDeviceInstance();
            if (Check(pipe.OpenDevice(index), "Open pipe") && Check(pipe.Bind(desc[2]), "Bind endpoint")) return pipe;
            DeviceNotResponding = true;
            return null;
        }

        public void Disconnect()
        {
            // The reader and writer are torn down the same way, and a pipe that never opened is
            // skipped.
            foreach (UsbIoDeviceInstance pipe in new[] { DeviceReader, DeviceWriter })
            {
                if (pipe == null) continue;
                pipe.AbortPipe();
                pipe.Unbind();
                pipe.CloseDevice();
            }
            DeviceReader = DeviceWriter = null;
            control?.CloseDevice();
            IsOpen = false;
            lock (received) received.Clear();
        }

        /// <summary>Makes the hub power the port off and on, as if the device were unplugged and plugged in.</summary>
        public void CyclePort(int index)
        {
            // The controller's own pipes are closed first, and the control instance is opened only
            // for the duration of the cycle request.
            Disconnect();
            if (!Check(control.OpenDevice(index), "Open device")) return;
            control.Device.CyclePort(out int status);
            Check((USBIOCOM_ERR_CODES)status, "Cycle port");
            control.CloseDevice();
        }

        /// <summary>Sets up the CP2102 USB-to-serial bridge with its vendor requests: enable, baud rate, line and flow control.</summary>
        public void SetupSerialConnectionCP2102(int baudRate, Parity parity, int dataBits, StopBits stopBits, bool handshaking)
        {
            byte[] none = new byte[0];
            byte[] baud = BitConverter.GetBytes(baudRate);
            // The stop-bit code is 0 for one, 1 for one and a half, and 2 for two.
            int stop = stopBits == StopBits.Two ? 2 : stopBits == StopBits.OnePointFive ? 1 : 0;
            CP2102Request(0x00, 1, none);                                            // IFC_ENABLE
            CP2102Request(0x1E, 0, baud);                                            // SET_BAUDRATE
            // The line value packs stop bits into bits 0-3, Parity's enum value into bits 4-7 and
            // data bits into bits 8-15. For example, 8 data bits, no parity and one stop bit give
            // 0x0800.
            CP2102Request(0x03, stop | (int)parity << 4 | dataBits << 8, none);      // SET_LINE_CTL
            CP2102Request(0x07, handshaking ? 0x0202 : 0x0303, none);                // SET_MHS: RTS under flow control, else DTR and RTS on
        }

        private void CP2102Request(int request, int value, byte[] data)
        {
            // A failed request is reported but does not stop the requests that follow it.
            control.Device.ClassOrVendorOutRequest(ref data, 0, VENDOR_REQUEST, RECIPIENT_INTERFACE, 0, request, value, 0, out int status);
            Check((USBIOCOM_ERR_CODES)status, "CP2102 request " + request);
        }

        /// <summary>Bytes received so far (after one read from the device).</summary>
        public int Available
        {
            get
            {
                Fill();
                lock (received) return received.Count;
            }
        }

        private void Fill()
        {
            if (!IsOpen) return;
            // One read is made per call. ReadData lowers count to the number of bytes that
            // arrived, and a failed read leaves the queue unchanged.
            byte[] buffer = new byte[Math.Max(DeviceReader.MaxBulkReadSize, UsbIoDeviceInstance.MAX_FIFO_FULL_SPEED)];
            int count = buffer.Length;
            if (DeviceReader.ReadData(ref buffer, ref count) != USBIOCOM_ERR_CODES.USBIOERR_SUCCESS) return;
            lock (received)
                for (int i = 0; i < count; i++) received.Enqueue(buffer[i]);
        }

        /// <summary>Reads until size bytes have come or the timeout has passed; returns the number read.</summary>
        public int ReadUntilSize(ref byte[] buffer, int offset, int size, TimeSpan timeout)
        {
            // Every poll goes through Available and so makes a device read. If size is 10 and only
            // 4 bytes have come when the timeout passes, 4 bytes are copied and 4 is returned.
            DateTime end = DateTime.Now + timeout;
            while (Available < size && DateTime.Now < end) Thread.Sleep(1);
            lock (received)
            {
                int n = Math.Min(size, received.Count);
                for (int i = 0; i < n; i++) buffer[offset + i] = received.Dequeue();
                return n;
            }
        }

        public int Write(ref byte[] buffer, int offset, int size) => WriteUntilSize(ref buffer, offset, size);

        /// <summary>Writes in bulk transfers; 0 when a transfer fails.</summary>
        public int WriteUntilSize(ref byte[] buffer, int offset, int size)
        {
            if (!IsOpen) return 0;
            // Each chunk is a separate bulk write, and its user id is its start offset. For
            // example, with size 150 and chunk 64 the parts are 64, 64 and 22 bytes. A failed
            // chunk returns 0 even if earlier chunks went out.
            int chunk = Math.Max(DeviceWriter.MaxBulkWriteSize, UsbIoDeviceInstance.MAX_FIFO_FULL_SPEED);
            for (int done = 0; done < size; done += chunk)
            {
                byte[] part = new byte[Math.Min(chunk, size - done)];
                Array.Copy(buffer, offset + done, part, 0, part.Length);
                if (!Check(DeviceWriter.WriteData(ref part, done), "Write")) return 0;
            }
            // A transfer that fills its last packet exactly needs an empty packet to end it.
            if (SendExtraEmptyPacket && size % UsbIoDeviceInstance.MAX_FIFO_FULL_SPEED == 0)
            {
                byte[] empty = new byte[0];
                DeviceWriter.WriteData(ref empty, size);
            }
            return size;
        }
    }
}
