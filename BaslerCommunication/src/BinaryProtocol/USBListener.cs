using System.Collections.Generic;
using System.Linq;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// The list of the maker's USB devices attached (through the USBIO driver or LibUsbDotNet), each with
    /// its model and serial number as the device reports them, and whether a connection may be made to it.
    /// </summary>
    public static class USBListener
    {
        private static readonly object sync = new object();
        private static List<UsbDeviceIndentifier> devices = new List<UsbDeviceIndentifier>();

        public static UsbDeviceIndentifier[] USBDevices { get { lock (sync) return devices.ToArray(); } }

        /// <summary>Enumerates the devices again, asking each for its model and serial number.</summary>
        public static void UpdateConnectedUSB()
        {
            List<UsbDeviceIndentifier> found = new List<UsbDeviceIndentifier>();
            int usbioCount = new UsbIO(0).Discover();
            for (int i = 0; i < usbioCount; i++)
                Identify(found, USB_CONNECTIONS.USBIO, UsbIO.GetUSBDeviceName(i), i, c => c.ConnectUsbIO(i));
            List<LibUsbDotNet.Main.UsbRegistry> libUsb = LibUsb.QueryUsb();
            for (int i = 0; i < libUsb.Count; i++)
            {
                string name = LibUsb.GetUSBDeviceName(libUsb[i]);
                Identify(found, USB_CONNECTIONS.LIBUSB, name, i, c => c.ConnectLibUsb(name, false));
            }
            lock (sync) devices = found;
        }

        private static void Identify(List<UsbDeviceIndentifier> found, USB_CONNECTIONS conn, string name, int index, System.Action<BinaryProtocolConnection> connect)
        {
            BinaryProtocolConnection c = new BinaryProtocolConnection();
            try
            {
                connect(c);
                if (!c.IsConnected) return;
                UsbDeviceIndentifier d = new UsbDeviceIndentifier { USBDeviceName = name, conn = conn, Index = index, Discoverd = true, CanConnect = true };
                d.ModelName = c.ModelName();
                d.SerialNumber = c.SerialNumber();
                UsbDeviceIndentifier old;
                if (USBDevice(d.ModelName, d.SerialNumber, out old)) d.CanConnect = old.CanConnect;
                found.Add(d);
            }
            finally { c.Disconnect(true); }
        }

        /// <summary>Finds the device of this model and serial number in the list.</summary>
        public static bool USBDevice(string modelName, string serialNumber, out UsbDeviceIndentifier device)
        {
            lock (sync)
            {
                int i = devices.FindIndex(d => d.ModelName == modelName && d.SerialNumber == serialNumber);
                device = i >= 0 ? devices[i] : default(UsbDeviceIndentifier);
                return i >= 0;
            }
        }

        public static void SetCanConnect(string modelName, string serialNumber, bool canConnect)
        {
            lock (sync)
            {
                int i = devices.FindIndex(d => d.ModelName == modelName && d.SerialNumber == serialNumber);
                if (i < 0) return;
                UsbDeviceIndentifier d = devices[i];
                d.CanConnect = canConnect;
                devices[i] = d;
            }
        }
    }
}
