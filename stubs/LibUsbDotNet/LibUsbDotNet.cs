// Stands in for LibUsbDotNet (USB access through libusb/WinUSB; not served by NuGet here). There is no USB
// here: the device list is empty, so nothing can be opened, and the device notifier never fires.
using System;
using System.Collections.Generic;
using LibUsbDotNet.Info;
using LibUsbDotNet.Main;

namespace LibUsbDotNet
{
    public abstract class UsbDevice
    {
        /// <summary>Every USB device the host knows of (none here).</summary>
        public static List<UsbRegistry> AllDevices => new List<UsbRegistry>();
        public abstract UsbDeviceInfo Info { get; }
        public abstract bool IsOpen { get; }
        public abstract bool Close();
        public abstract UsbEndpointReader OpenEndpointReader(ReadEndpointID readEndpointID);
        public abstract UsbEndpointWriter OpenEndpointWriter(WriteEndpointID writeEndpointID);
    }

    public class EndpointDataEventArgs : EventArgs
    {
        public EndpointDataEventArgs(byte[] buffer, int count) { Buffer = buffer; Count = count; }
        public byte[] Buffer { get; }
        public int Count { get; }
    }

    public abstract class UsbEndpointReader
    {
        public event EventHandler<EndpointDataEventArgs> DataReceived;
        public bool DataReceivedEnabled { get; set; }
        protected void OnDataReceived(byte[] buffer, int count) => DataReceived?.Invoke(this, new EndpointDataEventArgs(buffer, count));
    }

    public abstract class UsbEndpointWriter
    {
        public abstract ErrorCode Write(byte[] buffer, int offset, int count, int timeout, out int transferLength);
    }
}

namespace LibUsbDotNet.Main
{
    public enum ErrorCode { None = 0, Error = -1, DeviceNotFound = -5, IoTimedOut = -7 }
    public enum ReadEndpointID : byte { Ep01 = 0x81 }
    public enum WriteEndpointID : byte { Ep01 = 0x01 }

    public abstract class UsbRegistry
    {
        public abstract int Vid { get; }
        public abstract int Pid { get; }
        public abstract string SymbolicName { get; }
        public abstract bool Open(out UsbDevice usbDevice);
    }
}

namespace LibUsbDotNet.Info
{
    public class UsbDeviceInfo
    {
        public UsbDeviceInfo(string productString, string serialString) { ProductString = productString; SerialString = serialString; }
        public string ProductString { get; }
        public string SerialString { get; }
    }
}

namespace LibUsbDotNet.WinUsb
{
    /// <summary>A device opened through WinUSB (none here).</summary>
    public abstract class WinUsbDevice : UsbDevice { }
}

namespace LibUsbDotNet.DeviceNotify
{
    public class DeviceNotifyEventArgs : EventArgs { }

    public interface IDeviceNotifier
    {
        bool Enabled { get; set; }
        event EventHandler<DeviceNotifyEventArgs> OnDeviceNotify;
    }

    public static class DeviceNotifier
    {
        /// <summary>A notifier of plug and unplug events; with no USB here none comes.</summary>
        public static IDeviceNotifier OpenDeviceNotifier() => new Notifier();

        private sealed class Notifier : IDeviceNotifier
        {
            public bool Enabled { get; set; } = true;
            public event EventHandler<DeviceNotifyEventArgs> OnDeviceNotify { add { } remove { } }
        }
    }
}
