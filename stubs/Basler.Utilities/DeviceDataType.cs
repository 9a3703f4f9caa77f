// Stands in for DeviceDataType of the maker's Basler.Utilities library: the type of a device setting's
// value. Float is 4 and Double 5 (Comm.vb tests those two for floating point values).
// IpAddress is UInt32: the program keeps an address as the decimal text of a 32-bit number
// (FormatIPtoDeviceAddress), and UNSIGNED8 is Uint8.
namespace Basler.Utilities
{
    public enum DeviceDataType
    {
        Boolean = 0,
        Int16 = 1,
        Uint8 = 2,
        UInt32 = 3,
        Float = 4,
        Double = 5,
        String = 6,
        Byte = 7,
        SoftwareREV = 8,
        Int24 = 9,
        IntegerWithEnums = 10,
        HEX2 = 11,
        CHECKBOX = 12,
        COMBO_BOX = 13,
        UNSIGNED8 = Uint8,
        IpAddress = UInt32,
    }
}
