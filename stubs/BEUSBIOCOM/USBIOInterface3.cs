// Stands in for the USBIO driver's COM server (the object behind USBIOCOMInterOp's USBIOInterface3Class). There is no
// COM and no USBIO driver here: it enumerates no device, and every call on a device reports that none is open.
namespace System.Com.BaslerElectric.BEUSBIOCOM
{
    public class USBIOInterface3
    {
        /// <summary>Status codes as USBIOCOMInterOp's USBIOCOM_ERR_CODES numbers them.</summary>
        public const int Success = 0, DeviceNotFound = 1, DeviceNotOpen = 2;

        private bool open;

        public int DeviceRequestTimeout { get; set; } = 1000;
        /// <summary>
        /// The FIFO size is fixed at 64 and high speed at 0 in this stub. The real server reports
        /// both for the device that is actually open.
        /// </summary>
        public int EndpointFifoSize => 64;
        public int IsOperatingAtHighSpeed => 0;

        public void EnumerateDevices(string GUIDDriverInterface, out int NumberOfDevices) => NumberOfDevices = 0;
        public void OpenDevice(int DeviceNumber, out int Status) => Status = DeviceNotFound;
        public void CloseDevice() => open = false;
        public void EnablePnPNotification(string Guid, out int Status) => Status = Success;

        private int NotOpen => open ? Success : DeviceNotOpen;
        public void AddInterface(int InterfaceIndex, int AlternateSettingIndex, int MaximumTransferSize, out int Status) => Status = NotOpen;
        public void SetConfiguration(int ConfigurationIndex, out int Status) => Status = NotOpen;
        public void GetConfiguration(out byte ConfigurationValue, out int Status) { ConfigurationValue = 0; Status = NotOpen; }
        public void GetStatus(out int StatusValue, int Recipient, int Index, out int Status) { StatusValue = 0; Status = NotOpen; }
        public void GetDeviceDescriptor(ref byte[] DeviceDescriptor, ref int DescSize, out int Status) { DescSize = 0; Status = NotOpen; }
        public void GetConfigurationDescriptor(ref byte[] ConfigDescriptor, ref int DescSize, byte Index, out int Status) { DescSize = 0; Status = NotOpen; }
        public void GetDescriptor(ref byte[] Descriptor, ref int DescSize, int Recipient, int DescriptorType, int DescriptorIndex, int LanguageId, out int Status) { DescSize = 0; Status = NotOpen; }
        public void GetStringDescriptor(ref byte[] StringDescriptor, ref int DescSize, byte Index, int LanguageId, out int Status) { DescSize = 0; Status = NotOpen; }
        public void Bind(byte EndpointAddress, out int Status) => Status = NotOpen;
        public void Unbind(out int Status) => Status = NotOpen;
        public void AbortPipe(out int Status) => Status = NotOpen;
        public void ResetPipe(out int Status) => Status = NotOpen;
        public void ResetDevice(out int Status) => Status = NotOpen;
        public void CyclePort(out int Status) => Status = NotOpen;
        public void ClassOrVendorOutRequest(ref byte[] Buffer, int Flags, int Type, int Recipient, int RequestTypeReservedBits, int Request, int Value, int Index, out int Status) => Status = NotOpen;
        public void StartReading(int SizeOfBuffer_IsoFramesInBuffer, int NumberOfBuffers, int MaxErrorCount, out int Status) => Status = NotOpen;
        public void StartWriting(int SizeOfBuffer_IsoFramesInBuffer, int NumberOfBuffers, int MaxErrorCount, int WriteStatus, out int Status) => Status = NotOpen;
        public void StopReading() { }
        public void StopWriting() { }
        public void ReadData(ref byte[] Buffer, out int ByteCount, out int Status) { ByteCount = 0; Status = NotOpen; }
        public void WriteData(ref byte[] Buffer, int UserId, out int Status) => Status = NotOpen;
    }
}
