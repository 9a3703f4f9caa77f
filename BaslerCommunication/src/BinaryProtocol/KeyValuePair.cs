using System;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// The Options of a Key
    /// </summary>
    public class KvpOptions
    {
        /// <summary>
        /// Current Flags
        /// </summary>
        public KvpOptionsFlags Flag;

        /// <summary>
        /// The value of the Options
        /// </summary>
        public byte[] Value;

        /// <summary>
        /// Creates the Options for a KVP
        /// </summary>
        public KvpOptions()
        {
            Flag = KvpOptionsFlags.None;
            Value = new byte[0];
        }

        /// <summary>
        /// Packed Size of the Options
        /// </summary>
        public uint Length { get { return (uint)(4  /*Size */+ Value.Length); }
        }
    }

    /// <summary>
    /// Binary Protocol representation of a Key Value Pair
    /// </summary>
    public class KeyValuePair
    {
        public uint Key;
        public byte[] Value;
        public int ErrorCode;
        public KvpOptions Options;

        /// <summary>
        /// The Packed Size of the KVP
        /// </summary>
        public uint Length
        {
            get
            {
                uint total = 2 + 4; // Size + Key;
                if (Value != null) total +=  (uint)Value.Length;
                // int.MinValue and 0 both mean no error; any other code adds 6 bytes. Example: key
                // with a 4-byte value and error 5 packs to 2+4+4+6 = 16 bytes.
                if (ErrorCode != int.MinValue && ErrorCode != 0) total += 2 + 4; // Flag & Value (Flag is counted in the value)
                if (Options != null) total += Options.Length;
                return total;
            }
        }

        /// <summary>
        /// Creates an empty KeyValue pair
        /// </summary>
        public KeyValuePair()
        {
            Key = 0x00000000;
            Value = new byte[0];
            Options = null;
            // int.MinValue marks that no error code is present and is left out of Length.
            ErrorCode = int.MinValue;
        }

        /// <summary>
        /// Creates a KVP based off of a key, value, and/or optoins
        /// </summary>
        /// <param name="Key">The key for the KVP</param>
        /// <param name="Value">The value for the KVP</param>
        /// <param name="Options"></param>
        /// <param name="ErrorCode"></param>
        public KeyValuePair(uint Key, byte[] Value = null, KvpOptions Options = null, int ErrorCode = int.MinValue)
        {
            this.Key = Key;
            this.Value = Value;
            this.Options = Options;
            this.ErrorCode = ErrorCode;
        }

        /// <summary>
        /// Reads the value from this KVP, starting at the offset provided for the length requested.
        /// </summary>
        /// <param name="offset">The read start offset within the value.</param>
        /// <param name="length">The length to read in bytes.</param>
        /// <returns>The portion of the value that was read</returns>
        public byte[] GetPartialValue(int offset, int length)
        {
            if (Value == null)
                return new byte[0];
            // Length is clipped to what remains after offset, e.g. offset 6, length 10 on an
            // 8-byte value gives 2 bytes. An offset past the end gives a negative length and
            // throws.
            var lenToRead = Math.Min(length, Value.Length - offset);
            var partialValue = new byte[lenToRead];
            Array.Copy(this.Value, offset, partialValue, 0, lenToRead);
            return partialValue;
        }
    }
}
