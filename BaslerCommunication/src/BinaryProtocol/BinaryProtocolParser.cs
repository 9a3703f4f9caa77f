/*
 * Converts Binary Protocol packets between their object form and the big-endian byte layout used
 * on the wire. PackData writes an 8-byte header (request flag, response flag, 16-bit command,
 * transaction ID and total length) followed by each key-value pair. UnpackHeader reads those 8
 * bytes back, and UnpackData calls it before walking the pairs. Pairs have two layouts: in error
 * responses each holds a 4-byte error code and a second, inner length before the key; otherwise
 * the key follows the length directly, and an options block may follow the key. Length fields
 * count their own bytes, so the parser shrinks the remaining pair length by each field it consumes
 * as the cursor moves forward.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// Provides methods for extracting and packing BP packets.
    /// </summary>
    class BinaryProtocolParser
    {
        /// <summary>
        /// Size of the packet header, including the Total Length field.
        /// </summary>
        public const int PACKET_HEADER_SIZE = 8;

        /// <summary>
        /// Size of the regular KVP header (not including options)
        /// </summary>
        public const int PACKET_KVP_INFO_SIZE = 6;

        /// <summary>
        /// Size of the options header, including the options KVP flag
        /// </summary>
        public const int PACKET_KVP_OPTIONS_SIZE = 4;

        /// <summary>
        /// Size of the header for a KVP with options (this includes both the options and non-options (length, key) sections
        /// </summary>
        public const int PACKET_KVP_INFO_W_OPTIONS_SIZE = 10;

        /// <summary>
        /// Characters of an invalid KVP
        /// </summary>
        public const ushort INVALID_LENGTH = 0xffff;

        /// <summary>
        /// Characters of an invalid KVP
        /// </summary>
        public const uint INVALID_KEY = 0xffffffff;

        /// <summary>
        /// Characters of an invalid KVP
        /// </summary>
        public const ushort INVALID_PACKET_ID = 0xffff;

        /// <summary>
        /// Packs the given packet into a byte array for raw transmission.
        /// </summary>
        /// <param name="Packet">Packet to pack.</param>
        /// <returns>Byte array containing the packed packet.</returns>
        public static byte[] PackData(BinaryPacket Packet)
        {
            // The buffer is sized from Packet.Length alone, so that value must equal the header
            // plus every byte the loop below writes; otherwise the writes run past the end or
            // leave trailing zero bytes.
            byte[] data = new byte[Packet.Length];

            data[0] = (byte)Packet.Header.RequestFlag;
            data[1] = (byte)Packet.Header.ResponseFlag;
            // Multi-byte fields are written most significant byte first; for example, command
            // 0x0102 gives data[2] = 0x01 and data[3] = 0x02.
            data[2] = (byte)(((ushort)Packet.Header.Command >> 8) & 0xFF);
            data[3] = (byte)(((ushort)Packet.Header.Command >> 0) & 0xFF);
            data[4] = (byte)((Packet.Header.TransactionID >> 8) & 0xFF);
            data[5] = (byte)((Packet.Header.TransactionID >> 0) & 0xFF);
            data[6] = (byte)((Packet.Header.TotalLength >> 8) & 0xFF);
            data[7] = (byte)(Packet.Header.TotalLength & 0xFF);

            int total_bytes = PACKET_HEADER_SIZE;

            // Pairs are written in KVPs order, for the first KVPcount entries.
            for (int iCurrentKVP = 0; iCurrentKVP < Packet.KVPcount; iCurrentKVP++)
            {
                // The pair's Length goes first and, as UnpackData reads it, counts the whole pair
                // including these two bytes.
                data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Length >> 8) & 0xFF);
                data[total_bytes++] = (byte)(Packet.KVPs[iCurrentKVP].Length & 0xFF);
                // In error responses an error code and an inner length follow. The inner length is
                // Length - 6, the bytes left after the outer length and error code; for example,
                // Length 12 gives an inner length of 6: two bytes for itself and four for the key.
                if (Packet.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.ErrorFlag))
                {
                    data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].ErrorCode >> (8 * 3)) & 0xFF);
                    data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].ErrorCode >> (8 * 2)) & 0xFF);
                    data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].ErrorCode >> (8 * 1)) & 0xFF);
                    data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].ErrorCode >> (8 * 0)) & 0xFF);
                    data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Length - 6 >> 8) & 0xFF);
                    data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Length - 6 >> 0) & 0xFF);
                }
                // The 32-bit key is always written, big-endian, whether or not the packet is an
                // error response.
                data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Key >> (8 * 3)) & 0xFF);
                data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Key >> (8 * 2)) & 0xFF);
                data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Key >> (8 * 1)) & 0xFF);
                data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Key >> (8 * 0)) & 0xFF);

                // An options block is emitted only when the request flags include KvpOptions and
                // the pair has an Options object, so Length must count the block only in that
                // case.
                if (Packet.Header.RequestFlag.HasFlag(CommandHeader.RequestFlags.KvpOptions) && Packet.KVPs[iCurrentKVP].Options != null)
                {
                    // Options.Length is copied as-is; UnpackData treats it as counting its own two
                    // bytes, the two flag bytes and the option value.
                    data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Options.Length >> 8) & 0xFF);
                    data[total_bytes++] = (byte)((Packet.KVPs[iCurrentKVP].Options.Length >> 0) & 0xFF);
                    data[total_bytes++] = (byte)(((ushort)Packet.KVPs[iCurrentKVP].Options.Flag >> 8) & 0xFF);
                    data[total_bytes++] = (byte)(((ushort)Packet.KVPs[iCurrentKVP].Options.Flag >> 0) & 0xFF);

                    if (Packet.KVPs[iCurrentKVP].Options.Value != null)
                    {
                        Array.Copy(Packet.KVPs[iCurrentKVP].Options.Value, 0, data, total_bytes, Packet.KVPs[iCurrentKVP].Options.Value.Length);
                        total_bytes += Packet.KVPs[iCurrentKVP].Options.Value.Length;
                    }
                }

                // A null Value contributes no bytes, so Length must then cover only the header
                // fields.
                if (Packet.KVPs[iCurrentKVP].Value != null)
                {
                    Array.Copy(Packet.KVPs[iCurrentKVP].Value, 0, data, total_bytes, Packet.KVPs[iCurrentKVP].Value.Length);
                    total_bytes += Packet.KVPs[iCurrentKVP].Value.Length;
                }
            }

            return data;
        }

        /// <summary>
        /// Unpacks only the Binary Protocol packet header from the given data.
        /// </summary>
        /// <param name="data">Byte array containing the packed packet header</param>
        /// <param name="offset">offset into the data to the start of the header</param>
        /// <returns>Binary packet header</returns>
        public static CommandHeader UnpackHeader(byte[] data, int offset)
        {
            // No bounds check is made, so the caller must supply at least 8 bytes from offset, or
            // the array access throws IndexOutOfRangeException.
            return new CommandHeader
                {
                    RequestFlag = (CommandHeader.RequestFlags)data[offset],
                    ResponseFlag = (CommandHeader.ResponseFlags)data[1 + offset],
                    Command = (Commands)((data[2 + offset] << 8) | data[3 + offset]),
                    TransactionID = (ushort)((data[4 + offset] << 8) | data[5 + offset]),
                    TotalLength = (ushort)((data[6 + offset] << 8) | data[7 + offset])
                };
        }

        /// <summary>
        /// Unpacks the given byte data into a Binary Protocol packet.
        /// </summary>
        /// <param name="data">Byte array containing the packed packet.</param>
        /// <param name="size">Actual bytes containing valid data, or -1 if unknown </param>
        /// <returns>Unpacked Binary Protocol packet.</returns>
        public static BinaryPacket UnpackData(byte[] data, int size = -1)
        {
            BinaryPacket packet = new BinaryPacket();

            // Only the header size is checked here; each pair is bounds-checked as it is read.
            if (data.Length < PACKET_HEADER_SIZE)
            {
                throw new IOException(string.Format("Packet header requires {0} bytes, but data is {1}",
                                                    PACKET_HEADER_SIZE, data.Length));
            }

            // unpack the header first
            packet.Header = UnpackHeader(data, 0);

            // A size of -1 means the whole array is valid; size limits only the error-response
            // loop.
            if (size == -1)
                size = data.Length;

            // The header's TotalLength, not data.Length, decides where pair parsing stops, so
            // bytes beyond it are ignored.
            ushort total_bytes = packet.Header.TotalLength;

            // parse the KVP into the packet
            if ((packet.Header.ResponseFlag & CommandHeader.ResponseFlags.ErrorFlag) == CommandHeader.ResponseFlags.ErrorFlag)
            {
                // error packets are handled uniquely
                int current_index = PACKET_HEADER_SIZE;

                // Error pairs stop at whichever comes first, TotalLength or size.
                while (current_index < total_bytes && current_index < size)
                {
                    KeyValuePair kvp = new KeyValuePair();

                    if (data.Length < current_index + 2)
                    {
                        throw new IOException(string.Format("Key Value Pair header exceeds remaining data of {0}",
                                                            data.Length - current_index));
                    }

                    int kvp_length = (ushort)((data[current_index + 0] << 8) | data[current_index + 1]);
                    // A length of 0xFFFF marks the key as invalid, and that pair's value is left
                    // empty below.
                    bool keyInvalid = kvp_length == INVALID_LENGTH;

                    // Both the declared pair length and the six bytes of length and error code
                    // must fit in data, or an IOException is thrown.
                    if (data.Length < current_index + kvp_length || data.Length < current_index + PACKET_KVP_INFO_SIZE)
                    {
                        throw new IOException(string.Format("Key Value Pair length is {0}, but remaining data is {1}",
                                                            kvp_length, data.Length - current_index));
                    }

                    //pull away the length bytes
                    current_index += 2;
                    // From here kvp_length holds the bytes of this pair not yet consumed.
                    kvp_length -= 2;

                    // The 32-bit error code is read big-endian; Math.Abs stores a code with the
                    // top bit set as its magnitude.
                    kvp.ErrorCode = Math.Abs((data[current_index + 0] << 24) | (data[current_index + 1] << 16) |
                                             (data[current_index + 2] << 8) |
                                             (data[current_index + 3]));

                    //pull away the error code bytes
                    current_index += 4;
                    kvp_length -= 4;

                    //no data
                    if (kvp_length == 0)
                    {
                        // A pair of exactly six bytes carries only an error code, so it gets
                        // INVALID_KEY and an empty value, and the cursor already sits on the next
                        // pair.
                        kvp.Key = INVALID_KEY;
                        kvp.Value = new byte[0];
                        packet.AddKVP(kvp);
                        continue;
                    }

                    //the data
                    UInt16 kvp_length_again = 0;

                    //may be invalid key flag
                    if (data.Length > (current_index + 1))
                    {
                        kvp_length_again = (UInt16)((data[current_index + 0] << 8) | data[current_index + 1]);
                    }
                    else
                    {
                        // With fewer than two bytes left in data the sentinel is used, so the
                        // check below fails unless the remaining length is also 0xFFFF.
                        kvp_length_again = INVALID_LENGTH;
                    }

                    // The inner length must equal the bytes left in the pair; for example, outer
                    // length 14 leaves 14 - 2 - 4 = 8, so the inner length must be 8: two for
                    // itself, four for the key and two of value.
                    if (kvp_length != kvp_length_again)
                    {
                        throw new IOException(string.Format("Key Value Pair length is {0}, but remaining data is {1}",
                                                            kvp_length, kvp_length_again));
                    }

                    //pull away the length bytes
                    current_index += 2;
                    kvp_length -= 2;

                    if (data.Length > (current_index + 3))
                    {
                        kvp.Key = ((uint)(data[current_index + 0]) << 24) | ((uint)(data[current_index + 1]) << 16) |
                                  ((uint)(data[current_index + 2]) << 8) | (data[current_index + 3]);
                    }
                    else
                    {
                        // If fewer than four bytes remain, the key becomes INVALID_KEY, but the
                        // cursor and length still advance by four.
                        kvp.Key = INVALID_KEY;
                    }

                    current_index += 4;
                    kvp_length -= 4;

                    kvp.Value = new byte[0];

                    if (kvp_length < 0)
                    {
                        // This path throws a plain Exception carrying ErrorCode -5 in Data rather
                        // than an IOException, so callers must handle both kinds.
                        throw new Exception { Data = { { "ErrorCode", -5 } } };
                    }

                    // For an invalid key the value stays empty and the cursor moves past the
                    // header fields only.
                    if (!keyInvalid)
                    {
                        kvp.Value = new byte[kvp_length];
                        Array.Copy(data, current_index, kvp.Value, 0, kvp.Value.Length);
                    }
                    current_index += kvp.Value.Length;

                    packet.AddKVP(kvp);
                }
            }
            else
            {
                // valid responses
                int current_index = PACKET_HEADER_SIZE;

                // Normal pairs are bounded by TotalLength alone; size is not consulted in this
                // loop.
                while (current_index < total_bytes)
                {
                    KeyValuePair kvp = new KeyValuePair();
                    kvp.ErrorCode = 0;

                    // The two length bytes and four key bytes must be present before anything is
                    // read.
                    if (data.Length < current_index + PACKET_KVP_INFO_SIZE)
                    {
                        throw new Exception { Data = { { "ErrorCode", -5 } } };
                    }

                    int kvp_length = (ushort)((data[current_index + 0] << 8) | data[current_index + 1]);
                    bool keyInvalid = kvp_length == INVALID_LENGTH;

                    // The whole declared pair must lie within data.
                    if (data.Length < current_index + kvp_length)
                    {
                        throw new Exception { Data = { { "ErrorCode", -5 } } };
                    }

                    //pull away the length bytes
                    current_index += 2;
                    kvp_length -= 2;

                    kvp.Key = ((uint)data[current_index + 0] << 24) | ((uint)data[current_index + 1] << 16) |
                              (uint)(data[current_index + 2] << 8) | data[current_index + 3];

                    current_index += 4;
                    kvp_length -= 4;

                    // Every pair carries an options block when either the response or the request
                    // flags include KvpOptions.
                    if (packet.Header.ResponseFlag.HasFlag(CommandHeader.ResponseFlags.KvpOptions) ||
                        packet.Header.RequestFlag.HasFlag(CommandHeader.RequestFlags.KvpOptions))
                    {
                        if (data.Length < current_index + PACKET_KVP_OPTIONS_SIZE)
                        {
                            throw new Exception { Data = { { "ErrorCode", -5 } } };
                        }

                        // The options length counts its own two bytes and the two flag bytes plus
                        // the option value; for example, 7 leaves 3 value bytes.
                        int kvp_options_length = (ushort)((data[current_index + 0] << 8) | data[current_index + 1]);

                        if (data.Length < current_index + kvp_options_length)
                        {
                            throw new Exception { Data = { { "ErrorCode", -5 } } };
                        }

                        //pull away the Length bytes
                        current_index += 2;
                        kvp_length -= 2;
                        // Each options field is subtracted from both counters, because the options
                        // block is part of the pair.
                        kvp_options_length -= 2;

                        kvp.Options.Flag = (KvpOptionsFlags)(data[current_index + 0] << 8 | data[current_index + 1]);
                        current_index += 2;
                        kvp_length -= 2;
                        kvp_options_length -= 2;

                        // An options length below 4 goes negative here and is rejected.
                        if (kvp_options_length < 0)
                        {
                            throw new Exception { Data = { { "ErrorCode", -5 } } };
                        }

                        kvp.Options.Value = new byte[kvp_options_length];
                        // Only the bytes after the options block remain for the pair's value.
                        kvp_length -= kvp_options_length;

                        Array.Copy(data, current_index, kvp.Options.Value, 0, kvp.Options.Value.Length);
                        current_index += kvp.Options.Value.Length;
                    }

                    kvp.Value = new byte[0];

                    // A negative remainder means the declared pair length is too short for the
                    // fields already read.
                    if (kvp_length < 0)
                    {
                        throw new Exception { Data = { { "ErrorCode", -5 } } };
                    }

                    if (!keyInvalid)
                    {
                        // The value takes whatever remains; for example, Length 10 without options
                        // gives 10 - 2 - 4 = 4 value bytes.
                        kvp.Value = new byte[kvp_length];
                        Array.Copy(data, current_index, kvp.Value, 0, kvp.Value.Length);
                    }

                    current_index += kvp.Value.Length;

                    packet.AddKVP(kvp);
                }
            }

            //check for no valid data in packet
            if (packet.Header.TotalLength < PACKET_HEADER_SIZE)
            {
                // A TotalLength under 8 makes both loops run zero times, so the packet is rejected
                // only after parsing; exactly 8 yields a valid packet with no pairs.
                throw new IOException();
            }

            return packet;
        }
    }
}
