// Stands in for BinaryUtils of the maker's Basler.Utilities library: byte arrays to and from text and numbers.
using System;
using System.Text;

namespace Basler.Utilities
{
    public static class BinaryUtils
    {
        /// <summary>"0A1B" for {0x0A, 0x1B}; "0A 1B" with spaced.</summary>
        public static string ByteArrayToHex(byte[] data, bool spaced)
        {
            if (data == null) return string.Empty;
            string hex = BitConverter.ToString(data);
            return hex.Replace("-", spaced ? " " : "");
        }

        public static byte[] AsciiToByteArray(string text)
        {
            return Encoding.ASCII.GetBytes(text ?? string.Empty);
        }

        /// <summary>The first four bytes, least significant first: {1, 0, 0, 0} gives 1.</summary>
        public static uint ByteArrayToUInt32(byte[] data)
        {
            return (uint)(data[0] | data[1] << 8 | data[2] << 16 | data[3] << 24);
        }
    }
}
