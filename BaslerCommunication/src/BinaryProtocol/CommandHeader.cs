using System;
using System.Collections.Generic;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// The 8-byte packet header: request flag, response flag, command, transaction ID and total length
    /// (header plus every KVP), as BinaryProtocolParser packs it.
    /// </summary>
    public class CommandHeader
    {
        /// <summary>Flags set by the requester. Key: the packet carries keys; FinalPacket: the last packet of the request.</summary>
        [Flags]
        public enum RequestFlags : byte { None = 0, Key = 0x01, FinalPacket = 0x02, KvpOptions = 0x04 }

        /// <summary>Flags set by the device. FinalPacket: the last packet of the reply.</summary>
        [Flags]
        public enum ResponseFlags : byte { None = 0, ErrorFlag = 0x01, FinalPacket = 0x02, KvpOptions = 0x04 }

        public RequestFlags RequestFlag;
        public ResponseFlags ResponseFlag;
        public Commands Command;
        public ushort TransactionID;
        public ushort TotalLength;

        /// <summary>Sets TotalLength to the header plus the packed size of the KVPs and returns it.</summary>
        public uint CalculateLength(List<KeyValuePair> kvps)
        {
            uint total = BinaryProtocolParser.PACKET_HEADER_SIZE;
            if (kvps != null)
                foreach (KeyValuePair kvp in kvps) total += kvp.Length;
            TotalLength = (ushort)total;
            return total;
        }
    }
}
