using System;

namespace Basler.Communication.BinaryProtocol
{
    public enum USB_CONNECTIONS
    {
        USBIO,
        LIBUSB
    }

    public struct UsbDeviceIndentifier
    {
        public string USBDeviceName;        // DAC Name to identify on UI
        public string ModelName;            // stores model name of the device to be connect eg HNINSR54512
        public string SerialNumber;         // serial number to identify device
        public USB_CONNECTIONS conn;        // connection type for usb eg usbio or libusb
        public int Index;                   // index of device connection
        public bool CanConnect;             // bool to decide whether to connect to DAC or not
        /// <summary>
        /// Internal, so only this assembly can set it. Being a struct, a copy's flag is independent
        /// of the original's.
        /// </summary>
        internal bool Discoverd;            // bool to show the device is discovered. used to hide non discovered devices from PAS connect list
    }
}
