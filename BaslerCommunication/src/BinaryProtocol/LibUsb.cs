/*
 * Connects to one of the maker's USB devices through LibUsbDotNet and turns the endpoint's
 * event-driven reads into a blocking byte stream. OnData, the reader's callback, adds the incoming
 * bytes to the shared queue under its lock and wakes any waiting reader. Read waits on that same
 * lock until enough bytes are queued or Timeout passes, while ReadByte takes one byte without
 * waiting. Connect must open a device before Write or Read can do anything, and Close unhooks the
 * reader, closes the device and discards any queued bytes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using LibUsbDotNet;
using LibUsbDotNet.Main;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// USB link through LibUsbDotNet to a device of the maker's vendor ID (0x17CD): bulk endpoint 1 in and
    /// out. Received bytes queue up; DataReceived tells of new ones.
    /// </summary>
    internal class LibUsb : IConnection
    {
        private const int BASLER_VID = 0x17CD;
        private UsbDevice device;
        private UsbEndpointReader reader;
        private UsbEndpointWriter writer;
        /// <summary>
        /// Callers and the LibUsbDotNet reader thread share this queue. Every access holds its
        /// lock, and it is also the monitor that Read waits on.
        /// </summary>
        private readonly Queue<byte> received = new Queue<byte>();

        public delegate void DataReceivedHandler();
        public event DataReceivedHandler DataReceived;

        /// <summary>The maker's USB devices that LibUsbDotNet sees.</summary>
        public static List<UsbRegistry> QueryUsb() => UsbDevice.AllDevices.Where(r => r.Vid == BASLER_VID).ToList();

        public static string GetUSBDeviceName(UsbRegistry registry) => registry.SymbolicName;

        public override int Timeout { get; set; } = 5000;
        public override bool Connected => device != null && device.IsOpen;
        public bool DataAvailable { get { lock (received) return received.Count > 0; } }

        /// <summary>
        /// Opens the first device whose symbolic name is nameOrVid (exactName) or contains it (e.g. "17cd");
        /// waitForDevice waits up to Timeout for it to appear. A device that can't be opened throws only
        /// when mustOwn.
        /// </summary>
        public void Connect(string nameOrVid, bool exactName, bool waitForDevice, bool mustOwn)
        {
            Close();
            // Without waitForDevice the deadline is the current time, so the loop below queries
            // the devices once.
            DateTime end = DateTime.Now.AddMilliseconds(waitForDevice ? Timeout : 0);
            UsbRegistry registry;
            while ((registry = QueryUsb().FirstOrDefault(r => exactName ? r.SymbolicName == nameOrVid
                       : r.SymbolicName.IndexOf(nameOrVid, StringComparison.OrdinalIgnoreCase) >= 0)) == null && DateTime.Now < end)
                Thread.Sleep(100);
            // When no device matches, Connect returns without an error and Connected stays false,
            // so callers must check Connected.
            if (registry == null)
                return;
            // Setting device back to null on failure keeps Connected false.
            if (!registry.Open(out device))
            {
                device = null;
                if (mustOwn) throw new ConnectionException(ConnectionException.Reason.ConnectionInUse, "USB device in use: " + nameOrVid);
                return;
            }
            writer = device.OpenEndpointWriter(WriteEndpointID.Ep01);
            reader = device.OpenEndpointReader(ReadEndpointID.Ep01);
            // The handler is attached before DataReceivedEnabled starts delivery, so the first
            // data that arrives reaches OnData.
            reader.DataReceived += OnData;
            reader.DataReceivedEnabled = true;
        }

        private void OnData(object sender, EndpointDataEventArgs e)
        {
            lock (received)
            {
                for (int i = 0; i < e.Count; i++) received.Enqueue(e.Buffer[i]);
                // PulseAll wakes a Read that is waiting for bytes. The event is raised after the
                // lock is released, so handlers never run while the queue is locked.
                Monitor.PulseAll(received);
            }
            DataReceived?.Invoke();
        }

        public int ReadByte()
        {
            lock (received) return received.Count > 0 ? received.Dequeue() : -1;
        }

        public override void Close()
        {
            if (reader != null)
            {
                reader.DataReceivedEnabled = false;
                reader.DataReceived -= OnData;
            }
            device?.Close();
            device = null;
            reader = null;
            writer = null;
            // Clearing the queue keeps stale bytes from reaching the next connection.
            lock (received) received.Clear();
        }

        public override bool Write(byte[] buffer, int offset, int size)
        {
            // The write counts as done only when every byte is sent within Timeout.
            return writer != null && writer.Write(buffer, offset, size, Timeout, out int sent) == ErrorCode.None && sent == size;
        }

        /// <summary>Waits up to Timeout for size bytes; fewer is a timeout.</summary>
        public override int Read(byte[] buffer, int offset, int size)
        {
            if (!Connected) return -1;
            DateTime end = DateTime.Now.AddMilliseconds(Timeout);
            lock (received)
            {
                // Waiting in 50 ms slices checks the deadline even when no pulse comes. For
                // example, with Timeout 5000, size 8 and 5 bytes queued, Read waits for 3 more
                // bytes or about 5 s, then throws, and the 5 bytes stay in the queue.
                while (received.Count < size && DateTime.Now < end)
                    Monitor.Wait(received, TimeSpan.FromMilliseconds(50));
                if (received.Count < size) throw new TimeoutException("Timeout in LibUsb Read");
                // Bytes are taken from the queue only once all size bytes are there, so Read never
                // returns part of a request.
                for (int i = 0; i < size; i++) buffer[offset + i] = received.Dequeue();
            }
            return size;
        }

        public override bool LowLevelWrite(byte[] buffer, int offset, int size) => Write(buffer, offset, size);
        public override int LowLevelRead(byte[] buffer, int offset, int size) => Read(buffer, offset, size);
    }
}
