/*
 * Declares the managed side of a COM USB driver interface: enums for descriptor types, device
 * option flags, power states, status codes and request recipients, the dual interface
 * IUSBIOInterface3, an IDispatch event interface with matching delegates, a co-class that adds
 * five events to its base class, and a sink helper that forwards incoming event calls to delegate
 * fields. Interface methods report their outcome through a trailing out int Status rather than by
 * throwing, so callers compare it with USBIOCOM_ERR_CODES. Nothing in the file keeps shared state
 * apart from the sink helper's public fields.
 */
namespace USBIOCOMInterOp
{
    using System;
    using System.Runtime.InteropServices;

    #region Enums from USBIOCOM.idl
    /// <summary>
    /// Values 1 to 5 follow the USB standard descriptor type numbers, and 0x21 is the HID class
    /// descriptor type; callers pass them as the int DescriptorType of GetDescriptor and
    /// SetDescriptor.
    /// </summary>
    public enum USBIOCOM_DESCRIPTOR_TYPE
    {
        USB_DeviceDescriptorType = 1,
        USB_ConfigurationDescriptorType = 2,
        USB_StringDescriptorType = 3,
        USB_InterfaceDescriptorType = 4,
        USB_EndpointDescriptorType = 5,
        /// <summary>
        /// This name aliases 5, so both names convert to the same number, and Enum.ToString on 5
        /// may return either name.
        /// </summary>
        USBIO_DEVICE_TYPE_ENDPOINT = USB_EndpointDescriptorType,
        USB_HID_DescriptorType = 0x21
    }

    /// <summary>
    /// Each value is a single bit, so options combine with bitwise OR, e.g. reset plus unconfigure
    /// gives 1 | 2 = 3; without a Flags attribute, ToString on 3 prints the number rather than the
    /// two names.
    /// </summary>
    public enum USBIOCOM_DEVICE_OPTION_FLAGS
    {
        USBIOCOM_RESET_DEVICE_ON_CLOSE = 0x00000001,
        USBIOCOM_UNCONFIGURE_ON_CLOSE = 0x00000002,
        USBIOCOM_ENABLE_REMOTE_WAKEUP = 0x00000004
    }
    /// <summary>
    /// D0 to D3 number the device power states from fully on (D0) to lowest power (D3);
    /// GetDevicePowerState and SetDevicePowerState take and return them as plain int, so a cast is
    /// needed each way.
    /// </summary>
    public enum USBIOCOM_DEVICE_POWER_STATE
    {
        USBIOCOM_DevicePowerStateD0 = 0,
        USBIOCOM_DevicePowerStateD1 = 1,
        USBIOCOM_DevicePowerStateD2 = 2,
        USBIOCOM_DevicePowerStateD3 = 3
    }
    /// <summary>
    /// Status codes of the driver's calls; the numbers are those of the stand-in server in stubs/BEUSBIOCOM.
    /// </summary>
    public enum USBIOCOM_ERR_CODES
    {
        /// <summary>
        /// Zero alone means success; any nonzero Status can be turned into a message with
        /// ErrorText.
        /// </summary>
        USBIOERR_SUCCESS = 0,
        USBIOERR_DEVICENOTFOUND = 1,
        USBIOERR_DEVICENOTOPEN = 2,
        USBIOERR_DEVICEINUSE = 3,
        USBIOERR_BADSTATE = 4
    }

    /// <summary>
    /// The recipient of a standard request, as the USB setup packet numbers it.
    /// </summary>
    public enum USBIOCOM_REQUEST_RECIPIENT
    {
        USBIOCOM_RecipientDevice = 0,
        USBIOCOM_RecipientInterface = 1,
        USBIOCOM_RecipientEndpoint = 2,
        USBIOCOM_RecipientOther = 3
    }
    #endregion Enums from USBIOCOM.idl

    #region Interfaces & co-classes

    /// <summary>
    /// For a vtable-bound COM interface the runtime assigns slots in declaration order, so
    /// reordering, inserting or removing methods changes which server method each call reaches; the
    /// DispId values, which skip several numbers, must match the server's for late-bound calls.
    /// </summary>
    [ComImport]
    [Guid("775938FE-790A-476E-BA6D-20BE61EFE5BC")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IUSBIOInterface3
    {
        [DispId(1)]
        void EnumerateDevices([In, MarshalAs(UnmanagedType.BStr)] string GUIDDriverInterface, out int NumberOfDevices);

        [DispId(2)]
        void OpenDevice([In] int DeviceNumber, out int Status);

        [DispId(3)]
        void CloseDevice();

        [DispId(5)]
        void GetDriverInfo(out int APIVersion, out int DriverVersion, out int DriverBuildNumber, out int Flags, out int Status);

        /// <summary>
        /// Arrays in a COM interface marshal as SAFEARRAY by default; passing by ref lets the
        /// server hand back a different array and adjust DescSize.
        /// </summary>
        [DispId(12)]
        void GetDescriptor([In, Out] ref byte[] Descriptor, [In, Out] ref int DescSize, [In] int Recipient, [In] int DescriptorType, [In] int DescriptorIndex, [In] int LanguageId, out int Status);

        [DispId(13)]
        void GetDeviceDescriptor([In, Out] ref byte[] DeviceDescriptor, [In, Out] ref int DescSize, out int Status);

        [DispId(14)]
        void GetConfigurationDescriptor([In, Out] ref byte[] ConfigDescriptor, [In, Out] ref int DescSize, [In] byte Index, out int Status);

        [DispId(15)]
        void GetStringDescriptor([In, Out] ref byte[] StringDescriptor, [In, Out] ref int DescSize, [In] byte Index, [In] int LanguageId, out int Status);

        [DispId(16)]
        void SetDescriptor([In, Out] ref byte[] Descriptor, [In] int Recipient, [In] int DescriptorType, [In] int DescriptorIndex, [In] int LanguageId, out int Status);

        [DispId(17)]
        void AddInterface([In] int InterfaceIndex, [In] int AlternateSettingIndex, [In] int MaximumTransferSize, out int Status);

        [DispId(18)]
        void DeleteInterfaces();

        [DispId(19)]
        void SetConfiguration([In] int ConfigurationIndex, out int Status);

        [DispId(20)]
        void GetConfiguration(out byte ConfigurationValue, out int Status);

        [DispId(21)]
        void UnconfigureDevice(out int Status);

        [DispId(22)]
        void SetInterface([In] int InterfaceIndex, [In] int AlternateSettingIndex, [In] int MaximumTransferSize, out int Status);

        [DispId(23)]
        void GetInterface(out byte AlternateSetting, [In] int InterfaceIndex, out int Status);

        /// <summary>
        /// Recipient can take a USBIOCOM_REQUEST_RECIPIENT value cast to int; ByteCount is in-out,
        /// while the Out request below takes no count and sends the array as given.
        /// </summary>
        [DispId(24)]
        void ClassOrVendorInRequest([In, Out] ref byte[] Buffer, [In, Out] ref int ByteCount, [In] int Flags, [In] int Type, [In] int Recipient, [In] int RequestTypeReservedBits, [In] int Request, [In] int Value, [In] int Index, out int Status);

        [DispId(25)]
        void ClassOrVendorOutRequest([In, Out] ref byte[] Buffer, [In] int Flags, [In] int Type, [In] int Recipient, [In] int RequestTypeReservedBits, [In] int Request, [In] int Value, [In] int Index, out int Status);

        [DispId(26)]
        void SetFeature([In] int Recipient, [In] int FeatureSelector, [In] int Index, out int Status);

        [DispId(27)]
        void ClearFeature([In] int Recipient, [In] int FeatureSelector, [In] int Index, out int Status);

        [DispId(28)]
        void GetDevicePowerState(out int DevicePowerState, out int Status);

        [DispId(29)]
        void SetDevicePowerState([In] int DevicePowerState, out int Status);

        [DispId(30)]
        void ResetDevice(out int Status);

        [DispId(31)]
        void CyclePort( out int Status);

        [DispId(32)]
        void GetStatus(out int StatusValue, [In] int Recipient, [In] int Index, out int Status);

        [DispId(33)]
        void GetCurrentFrameNumber(out int FrameNumber, out int Status);

        /// <summary>
        /// ErrorText returns its text directly as a BSTR-marshaled string instead of through a
        /// Status out parameter.
        /// </summary>
        [DispId(34)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ErrorText([In] int Status);

        [DispId(35)]
        void Bind([In] byte EndpointAddress, out int Status);

        [DispId(36)]
        void Unbind(out int Status);

        [DispId(37)]
        void StartReading([In] int SizeOfBuffer_IsoFramesInBuffer, [In] int NumberOfBuffers, [In] int MaxErrorCount, out int Status);

        [DispId(38)]
        void ReadData([In, Out] ref byte[] Buffer, out int ByteCount, out int Status);

        /// <summary>
        /// The per-sub-buffer int array is passed by ref in the same way as the data buffer, so the
        /// server can replace both.
        /// </summary>
        [DispId(39)]
        void ReadIsoData([In, Out] ref byte[] Buffer, out int ByteCount, [In, Out] ref int[] SubBufferLength_ErrorCode, out int Status);

        [DispId(40)]
        void StopReading();

        [DispId(41)]
        void StartWriting([In] int SizeOfBuffer_IsoFramesInBuffer, [In] int NumberOfBuffers, [In] int MaxErrorCount, [In] int WriteStatus, out int Status);

        [DispId(42)]
        void WriteData([In, Out] ref byte[] Buffer, [In] int UserId, out int Status);

        [DispId(43)]
        void GetWriteStatus(out int UserId, out int Status);

        [DispId(44)]
        void WriteIsoData([In, Out] ref byte[] Buffer, [In, Out] ref int[] SubBufferLength, [In] int UserId, out int Status);

        [DispId(45)]
        void GetIsoWriteStatus(out int UserId, [In, Out] ref int[] StatusArray, out int FrameCount, out int Status);

        [DispId(46)]
        void StopWriting();

        [DispId(47)]
        void ResetPipe(out int Status);

        [DispId(48)]
        void AbortPipe(out int Status);

        [DispId(52)]
        void EnablePnPNotification([In, MarshalAs(UnmanagedType.BStr)] string Guid, out int Status);

        [DispId(53)]
        void DisablePnPNotification([In, MarshalAs(UnmanagedType.BStr)] string Guid, out int Status);

        [DispId(54)]
        void GetBandwidthInfo(out int TotalBandwidth, out int ConsumedBandwidth, out int Status);

        [DispId(56)]
        void SetupPipeStatistics([In] int AveragingInterval, out int Status);

        /// <summary>
        /// The byte total arrives as two 32-bit halves; combine them as
        /// ((long)(uint)BytesTransferred_H &lt;&lt; 32) | (uint)BytesTransferred_L, so H = 1 and L
        /// = 0 give 4294967296.
        /// </summary>
        [DispId(57)]
        void QueryPipeStatistics(out int ActualAveragingInterval, out int AverageRate, out int BytesTransferred_L, out int BytesTransferred_H, out int RequestsSucceeded, out int RequestsFailed, [In] int Flags, out int Status);

        [DispId(58)]
        void AcquireDevice(out int Status);

        [DispId(59)]
        void ReleaseDevice(out int Status);

    }

    /// <summary>
    /// Each delegate takes the single object argument of the matching _IUSBIOInterfaceEvents3
    /// method, so the sink helper can pass it through unchanged.
    /// </summary>
    public delegate void _IUSBIOInterfaceEvents3_ReadCompleteEventHandler(object Obj);
    public delegate void _IUSBIOInterfaceEvents3_WriteCompleteEventHandler(object Obj);
    public delegate void _IUSBIOInterfaceEvents3_WriteStatusAvailableEventHandler(object Obj);
    public delegate void _IUSBIOInterfaceEvents3_PnPAddNotificationEventHandler(object Obj);
    public delegate void _IUSBIOInterfaceEvents3_PnPRemoveNotificationEventHandler(object Obj);

    /// <summary>
    /// The driver's events (source interface of the co-class); its type library GUID is not in the code.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _IUSBIOInterfaceEvents3
    {
        /// <summary>
        /// Being dispatch-only, incoming event calls are matched by DispId, so 1 to 5 must agree
        /// with the source's numbering, not with member order.
        /// </summary>
        [DispId(1)] void ReadComplete(object Obj);
        [DispId(2)] void WriteComplete(object Obj);
        [DispId(3)] void WriteStatusAvailable(object Obj);
        [DispId(4)] void PnPAddNotification(object Obj);
        [DispId(5)] void PnPRemoveNotification(object Obj);
    }

    /// <summary>
    /// The driver's co-class. Created as its COM server; with no COM here the stand-in server
    /// (stubs/BEUSBIOCOM) serves it. Its events are the driver's; the stand-in finds no device, so
    /// none is raised.
    /// </summary>
    public class USBIOInterface3Class : System.Com.BaslerElectric.BEUSBIOCOM.USBIOInterface3
    {
        #pragma warning disable 67
        public event _IUSBIOInterfaceEvents3_ReadCompleteEventHandler ReadComplete;
        public event _IUSBIOInterfaceEvents3_WriteCompleteEventHandler WriteComplete;
        public event _IUSBIOInterfaceEvents3_WriteStatusAvailableEventHandler WriteStatusAvailable;
        public event _IUSBIOInterfaceEvents3_PnPAddNotificationEventHandler PnPAddNotification;
        public event _IUSBIOInterfaceEvents3_PnPRemoveNotificationEventHandler PnPRemoveNotification;
        #pragma warning restore 67
    }

    /// <summary>
    /// ClassInterfaceType.None stops the runtime from generating a class interface, so COM sees
    /// this object only through _IUSBIOInterfaceEvents3; FHidden keeps it out of type-library
    /// browsers, and the internal constructor limits creation to this assembly.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class _IUSBIOInterfaceEvents3_SinkHelper : _IUSBIOInterfaceEvents3 {
            #pragma warning disable 67
        /// <summary>
        /// One public delegate per event; null means that event is dropped, and adding a handler
        /// means combining a delegate into the matching field.
        /// </summary>
        public _IUSBIOInterfaceEvents3_ReadCompleteEventHandler m_ReadCompleteDelegate;
        public _IUSBIOInterfaceEvents3_WriteCompleteEventHandler m_WriteCompleteDelegate;
        public _IUSBIOInterfaceEvents3_WriteStatusAvailableEventHandler m_WriteStatusAvailableDelegate;
        public _IUSBIOInterfaceEvents3_PnPAddNotificationEventHandler m_PnPAddNotificationDelegate;
        public _IUSBIOInterfaceEvents3_PnPRemoveNotificationEventHandler m_PnPRemoveNotificationDelegate;
        /// <summary>
        /// Starts at 0; it is an int slot kept alongside the delegates and has no other use inside
        /// this class.
        /// </summary>
        public int m_dwCookie = 0;
        #pragma warning restore 67

        internal _IUSBIOInterfaceEvents3_SinkHelper() {
            m_ReadCompleteDelegate = null;
            m_WriteCompleteDelegate = null;
            m_WriteStatusAvailableDelegate = null;
            m_PnPAddNotificationDelegate = null;
            m_PnPRemoveNotificationDelegate = null;
        }

        /// <summary>
        /// With a null delegate the call returns doing nothing; otherwise every handler in a
        /// multicast delegate runs in order, and an exception from one skips the rest and
        /// propagates back to the caller of this method.
        /// </summary>
        public void ReadComplete(object a) {
            if (m_ReadCompleteDelegate != null) {
                m_ReadCompleteDelegate(a);
                return;
            }
        }

        /// <summary>
        /// Same pattern as ReadComplete, using the WriteComplete delegate.
        /// </summary>
        public void WriteComplete(object a) {
            if (m_WriteCompleteDelegate != null) {
                m_WriteCompleteDelegate(a);
                return;
            }
        }

        /// <summary>
        /// Same pattern, forwarding to the WriteStatusAvailable delegate.
        /// </summary>
        public void WriteStatusAvailable(object a) {
            if (m_WriteStatusAvailableDelegate != null) {
                m_WriteStatusAvailableDelegate(a);
                return;
            }
        }

        /// <summary>
        /// Same pattern, forwarding to the PnPAddNotification delegate.
        /// </summary>
        public void PnPAddNotification(object a) {
            if (m_PnPAddNotificationDelegate != null) {
                m_PnPAddNotificationDelegate(a);
                return;
            }
        }

        /// <summary>
        /// Same pattern, forwarding to the PnPRemoveNotification delegate.
        /// </summary>
        public void PnPRemoveNotification(object a) {
            if (m_PnPRemoveNotificationDelegate != null) {
                m_PnPRemoveNotificationDelegate(a);
                return;
            }
        }
    }

    #endregion Interfaces & co-classes

}
