/*
 * Converts setting values between text and the device's byte form: ConvertValue parses a string by
 * BEType into bytes, GetValue decodes bytes back into a typed object, and GetValueAsString formats
 * GetValue's result as text so it can be passed to ConvertValue again. Numbers are parsed and
 * printed with the invariant culture, so "1.5" means the same on every machine whatever its
 * locale.
 */
using System;
using System.Globalization;
using System.Net;
using System.Text;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// Values as the device holds them: numbers big-endian (network order, as NetPortable packs them),
    /// strings ASCII (read up to a NUL, if any), IP addresses as 4 bytes, MAC addresses as 6; every other type is raw
    /// bytes, written as text in hex ("0x0A1B").
    /// </summary>
    public static class ConvertBP
    {
        private static readonly CultureInfo inv = CultureInfo.InvariantCulture;

        /// <summary>
        /// Text that does not fit the type throws from the Parse call, e.g. "300" for UINT8 gives
        /// an OverflowException, and "abc" gives a FormatException.
        /// </summary>
        public static byte[] ConvertValue(string value, BEType type)
        {
            switch (type)
            {
                case BEType.FLOAT: return NetPortable.htonf(float.Parse(value, inv));
                case BEType.DOUBLE: return NetPortable.htond(double.Parse(value, inv));
                // Parsing as sbyte and then casting keeps the two's-complement byte, so "-1"
                // becomes 0xFF.
                case BEType.INT8: return new[] { (byte)sbyte.Parse(value, inv) };
                case BEType.UINT8: return new[] { byte.Parse(value, inv) };
                case BEType.INT16: return NetPortable.htons(short.Parse(value, inv));
                case BEType.UINT16: return NetPortable.htons(ushort.Parse(value, inv));
                case BEType.INT32: return NetPortable.htonl(int.Parse(value, inv));
                case BEType.UINT32:
                case BEType.REG32: return NetPortable.htonl(uint.Parse(value, inv));
                case BEType.INT64: return NetPortable.FixByteOrder(BitConverter.GetBytes(long.Parse(value, inv)));
                case BEType.UINT64: return NetPortable.FixByteOrder(BitConverter.GetBytes(ulong.Parse(value, inv)));
                case BEType.STRING: return Encoding.ASCII.GetBytes(value);
                case BEType.IP_ADDRESS: return IPAddress.Parse(value).GetAddressBytes();
                // Dashes and colons are removed first, so "00-1A-2B-3C-4D-5E" and
                // "00:1A:2B:3C:4D:5E" both become "001A2B3C4D5E" before conversion.
                case BEType.MAC_ADDRESS: return NetPortable.StringToByteArray(value.Replace("-", "").Replace(":", ""));
                // Only a lower-case "0x" prefix is stripped, so "0x0A1B" and "0A1B" give the same
                // bytes, but "0X0A1B" keeps its prefix.
                default: return NetPortable.StringToByteArray(value.StartsWith("0x") ? value.Substring(2) : value);
            }
        }

        /// <summary>The value as a number of its type, a string, or (raw types) the bytes themselves.</summary>
        public static object GetValue(BEType type, byte[] value)
        {
            switch (type)
            {
                case BEType.FLOAT: return NetPortable.ntohf(value);
                case BEType.DOUBLE: return NetPortable.ntohd(value);
                // The one-byte types read only value[0], so any further bytes are ignored, and an
                // empty array throws IndexOutOfRangeException.
                case BEType.INT8: return (sbyte)value[0];
                case BEType.UINT8: return value[0];
                case BEType.INT16: return NetPortable.ntohs(value);
                case BEType.UINT16: return NetPortable.ntohus(value);
                case BEType.INT32: return NetPortable.ntohl(value);
                case BEType.UINT32:
                case BEType.REG32: return NetPortable.ntohul(value);
                case BEType.INT64: return BitConverter.ToInt64(NetPortable.FixByteOrder(value), 0);
                case BEType.UINT64: return BitConverter.ToUInt64(NetPortable.FixByteOrder(value), 0);
                case BEType.STRING:
                    string s = Encoding.ASCII.GetString(value);
                    int nul = s.IndexOf('\0');
                    // The text is cut at the first NUL, so bytes "AB\0\0" give "AB"; with no NUL
                    // the whole text is returned.
                    return nul < 0 ? s : s.Substring(0, nul);
                case BEType.IP_ADDRESS: return new IPAddress(value).ToString();
                // BitConverter writes upper-case pairs joined by dashes, e.g. "00-1A-2B-3C-4D-5E",
                // a form ConvertValue accepts back.
                case BEType.MAC_ADDRESS: return BitConverter.ToString(value);
                default: return value;
            }
        }

        public static string GetValueAsString(BEType type, byte[] value)
        {
            object v = GetValue(type, value);
            if (v is byte[] bytes) return NetPortable.GetByteHex(bytes);
            // The "R" format prints enough digits for the text to parse back to the same float.
            if (v is float f) return f.ToString("R", inv);
            if (v is double d) return d.ToString("R", inv);
            return Convert.ToString(v, inv);
        }
    }
}
