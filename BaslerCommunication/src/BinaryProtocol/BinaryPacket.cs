using System;
using System.Collections.Generic;
using System.Text;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// This class is used to build binary packets for communication with Basler cameras.
    /// </summary>
    /// <remarks>
    /// Packets are built as key value pairs.  A group of key value pairs should be set before the query is send to the camera.
    /// </remarks>
    internal class BinaryPacket
    {
        /// <summary>
        /// Key value pair header.
        /// </summary>
        public CommandHeader Header;

        /// <summary>
        /// List of key value pairs.
        /// </summary>
        private readonly List<KeyValuePair> _kvps;

        /// <summary>
        /// Returns the length of the packet.
        /// </summary>
        /// <returns>Value in bytes</returns>
        public uint Length
        {
            // Computed afresh on every read from the current entries, so it reflects the entries
            // even when they were changed through KVPs without a recalculation.
            get { return (Header.CalculateLength(_kvps)); }
        }

        /// <summary>
        /// Returns a key value of List based upon the key.
        /// </summary>
        /// <param name="key"></param>
        /// <returns>Key Value</returns>
        public KeyValuePair this[UInt32 key]
        {
            get
            {
                // Linear scan that returns the first entry with this key. When a key repeats,
                // later entries are never reached here.
                foreach(var kvp in _kvps)
                {
                    if(kvp.Key == key)
                    {
                        return (kvp);
                    }
                }

                // An absent key gives null rather than throwing, so callers must check before
                // touching Value.
                return (null);
            }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public BinaryPacket()
        {
            _kvps = new List<KeyValuePair>();
            Header = new CommandHeader();
            // Brings the header in step with the empty list so a new packet reports the length of
            // a header with no entries.
            Header.CalculateLength(_kvps);
        }

        public int KVPcount
        {
            get 
            {
                return (this._kvps.Count);
            }
        }

        /// <summary>
        /// Exposes the live list, not a copy. Adding or removing through it skips the header
        /// recalculation that AddKVP and ClearKVPs perform.
        /// </summary>
        public List<KeyValuePair> KVPs
        {
            get { return (_kvps); }
        }

        /// <summary>
        /// Clear internal key value pairs.
        /// </summary>
        public void ClearKVPs()
        {
            _kvps.Clear();
            // Recalculate after every change to the list so the header never describes entries
            // that are gone.
            Header.CalculateLength(_kvps);
        }

        /// <summary>
        /// Adds a key value pair to array.
        /// </summary>
        /// <param name="KVP">Key Value Pair</param>
        public void AddKVP(KeyValuePair KVP)
        {
            _kvps.Add(KVP);
            Header.CalculateLength(_kvps);
        }

        /// <summary>
        /// Determines if packet contains key
        /// </summary>
        /// <param name="Key"></param>
        /// <returns>TRUE if key is found, FALSE if not</returns>
        public bool Contains(UInt32 Key)
        {
            foreach (var kvp in KVPs)
            {
                if (kvp.Key == Key)
                {
                    return (true);
                }
            }
            return (false);
        }

        /// <summary>
        /// Combine two packets.
        /// </summary>
        /// <param name="packet">Binary packet to add</param>
        public void Combine(BinaryPacket packet)
        {
            // replace command, request flag and response flags
            Header.Command = packet.Header.Command;
            // Flags are OR'd rather than replaced, so a flag set by any part survives in the
            // combined packet. The command, by contrast, takes the newest value.
            Header.RequestFlag |= packet.Header.RequestFlag;
            Header.ResponseFlag |= packet.Header.ResponseFlag;

            // With no existing entries, lastKey stays 0, and the entry count check below keeps
            // every incoming entry out of the merge branch.
            UInt32 lastKey = 0;

            if(KVPcount > 0)
            {
                lastKey = KVPs[KVPcount-1].Key;
            }

            bool firstKey = true;

            // Squash the first new key value into the last existing one if the keys match
            foreach (var newkvp in packet.KVPs)
            {
                // Only the first incoming entry may continue the last existing one, because a
                // value split across network packets ends one packet and starts the next. Later
                // matches are appended as separate entries.
                if (lastKey == newkvp.Key && firstKey != false && KVPcount > 0)
                {
                    // The entry continued is the last existing entry, even when its key appears
                    // earlier in the list.
                    int origlen = KVPs[KVPcount - 1].Value.Length;
                    // Array.Resize swaps in a new array through ref, so Value must be a field.
                    // Anything still holding the old array keeps the shorter bytes. For example, 4
                    // existing bytes plus 3 new bytes give a 7-byte array with the new bytes at
                    // offsets 4 to 6.
                    Array.Resize(ref KVPs[KVPcount - 1].Value, origlen + newkvp.Value.Length);
                    Array.Copy(newkvp.Value, 0, KVPs[KVPcount - 1].Value, origlen, newkvp.Value.Length);
                }
                else // if not, add the key
                {
                    // AddKVP also recalculates the header length. The merge branch above does not.
                    AddKVP(newkvp);
                }

                firstKey = false;
            }
        }

        public override string ToString()
        {
            var ss = new System.Text.StringBuilder("");

            // Convert packet to human readable string
            try
            {
                // Each field is preceded by its raw bytes in hex. The casts show only the low byte
                // of each flags value.
                ss.Append("(" + ((byte)Header.RequestFlag).ToString("X2") 
                              + ") Request flags:  " 
                              + Header.RequestFlag.ToString() 
                              + Environment.NewLine);

                ss.Append("(" + ((byte)Header.ResponseFlag).ToString("X2") 
                              + ") Response flags: " 
                              + Header.ResponseFlag.ToString() 
                              + Environment.NewLine);

                // htons shows the 16-bit value in network byte order, as it appears on the wire.
                ss.Append("(" + BitConverter.ToString(NetPortable.htons((ushort)Header.Command))
                              + ") Command: "
                              + Header.Command.ToString() 
                              + Environment.NewLine);

                ss.Append("(" + BitConverter.ToString(NetPortable.htons(Header.TransactionID))
                              + ") Transaction ID: "
                              + Header.TransactionID.ToString());

                // 0xFFFF is printed as an invalid transaction ID.
                if(Header.TransactionID == BinaryProtocolParser.INVALID_PACKET_ID)
                {
                    ss.Append(" = INVALID ID");
                }                                                                                           

                ss.Append(Environment.NewLine); 

                ss.Append("(" + BitConverter.ToString(NetPortable.htons(Header.TotalLength))
                              + ") Total Length: " 
                              + Header.TotalLength.ToString() 
                              + Environment.NewLine);

                ss.Append("Packet contains " 
                              + KVPcount.ToString() 
                              + " key values." + Environment.NewLine);

                // An error response is printed with its error code first. A length of 0xFFFF or a
                // key of 0xFFFFFFFF is not printed.
                if ((Header.ResponseFlag & CommandHeader.ResponseFlags.ErrorFlag) == CommandHeader.ResponseFlags.ErrorFlag)
                {
                    // This packet is an error response. Error flags indicate a response header.
                    foreach (var kvp in KVPs)
                    {
                        ss.Append("\t(" + BitConverter.ToString(NetPortable.htonl((uint)kvp.ErrorCode)) 
                                      + ") Error Code = " 
                                      + kvp.ErrorCode.ToString() 
                                      + Environment.NewLine);

                        // A length of 0xFFFF is left out of the text.
                        if (kvp.Length != BinaryProtocolParser.INVALID_LENGTH)
                        {
                            ss.Append("\t(" + BitConverter.ToString(NetPortable.htons((ushort)kvp.Length)) 
                                          + ") KVP Length = " + kvp.Length.ToString() 
                                          + Environment.NewLine);
                        }

                        if (kvp.Key != BinaryProtocolParser.INVALID_KEY)
                        {
                            ss.Append("\t(" + BitConverter.ToString(NetPortable.htonl(kvp.Key)) 
                                          + ") Key = " 
                                          + kvp.Key
                                          + Environment.NewLine);
                        }

                        // This assumes Value is non-null, and any exception falls through to the
                        // catch below.
                        if (kvp.Value.Length > 0)
                        {
                            ss.Append("\tValue as hex array:" + Environment.NewLine);
                            ss.Append("\t(" + BitConverter.ToString(kvp.Value) + ")" + Environment.NewLine);
                        }

                        if (kvp.Options != null && kvp.Options.Length != 0)
                        {
                            ss.Append("\tOptions:" + Environment.NewLine);
                            ss.Append("\t\t(" + BitConverter.ToString(NetPortable.htonl(kvp.Options.Length)) 
                                          + ") Length: " 
                                          + kvp.Options.Length.ToString() 
                                          + Environment.NewLine);

                            ss.Append("\t\t(" + BitConverter.ToString(NetPortable.htons((ushort)kvp.Options.Flag)) 
                                          + ") Flag: " 
                                          + kvp.Options.Flag.ToString() 
                                          + Environment.NewLine);

                            if (kvp.Options.Value.Length > 0)
                            {
                                ss.Append("\t\tValue as hex array:" + Environment.NewLine);
                                ss.Append("\t\t(" + BitConverter.ToString(kvp.Options.Value) + ")" + Environment.NewLine);
                            }
                        }
                    }
                }
                else
                {
                    // Normal packet
                    foreach (var kvp in KVPs)
                    {
                        ss.Append("\t(" + BitConverter.ToString(NetPortable.htons((ushort)kvp.Length)) 
                                      + ") Key pair length = " 
                                      + kvp.Length 
                                      + Environment.NewLine);

                        ss.Append("\t(" + BitConverter.ToString(NetPortable.htonl(kvp.Key)) 
                                      + ") Key = " 
                                      + kvp.Key 
                                      + Environment.NewLine);

                        if (kvp.Value.Length > 0)
                        {
                            ss.Append("\tValue as hex array:" + Environment.NewLine);
                            ss.Append("\t(" + BitConverter.ToString(kvp.Value) + ")" + Environment.NewLine);
                        }

                        if (kvp.Options != null && kvp.Options.Length != 0)
                        {
                            ss.Append("\tOptions:" + Environment.NewLine);
                            ss.Append("\t\t(" + BitConverter.ToString(NetPortable.htonl(kvp.Options.Length)) 
                                          + ") Length: " + kvp.Options.Length 
                                          + Environment.NewLine);

                            ss.Append("\t\t(" + BitConverter.ToString(NetPortable.htons((ushort)kvp.Options.Flag)) 
                                          + ") Flag: " 
                                          + kvp.Options.Flag.ToString() 
                                          + Environment.NewLine);

                            if (kvp.Options.Value.Length > 0)
                            {
                                ss.Append("\t\tValue as hex array:" + Environment.NewLine);
                                ss.Append("\t\t(" + BitConverter.ToString(kvp.Options.Value) + ")" + Environment.NewLine);
                            }
                        }
                    }
                }

            }
            catch (Exception)
            {
                // Whatever was appended before the failure is kept, so the returned text may be
                // partial and end with this line.
                ss.Append("Error parsing packet. Generic exception." + Environment.NewLine);
            }

            return (ss.ToString());
        }

        /// <summary>
        /// Combines key values that are adjacent to each other.
        /// </summary>
        /// <remarks>
        /// This method is used when receiving packets.  If packets are over the ethernet MTU, the packet can be split into multiple packets.
        /// These packets are put back together through recieve().  In order for parsing to be easier, key pairs are joined together
        ///    if the key is identical.
        /// </remarks>
        public void SquashKeys()
        {
            // Each run of adjacent entries with the same key is folded into the first entry of the
            // run. Only adjacent entries merge, so keys A,A,B,A become A(merged),B,A.
            for (int i = 0; i < KVPcount; i++)
            {
                // Entries already folded into an earlier one were nulled, so they are skipped
                // here.
                if (KVPs[i] != null)
                {
                    for (int j = i + 1; j < KVPcount; j++)
                    {
                        // A run ends at the first different key. Because j only ever moves
                        // forward, KVPs[j] has not been nulled yet when it is read here.
                        if (KVPs[i].Key != KVPs[j].Key)
                        {
                            break;
                        }

                        var origsize = KVPs[i].Value.Length;
                        Array.Resize(ref KVPs[i].Value, origsize + KVPs[j].Value.Length);
                        Array.Copy(KVPs[j].Value, 0, KVPs[i].Value, origsize, KVPs[j].Value.Length);

                        // The entry is nulled instead of removed, so the indices of the loops stay
                        // valid. It is removed in the second pass.
                        KVPs[j] = null;
                    }
                }
            }

            // Remove nulls
            for (int i = KVPcount - 1; i >= 0; i--)
            {
                // Walking backwards lets RemoveAt shift only entries that have already been
                // checked.
                if (KVPs[i] == null)
                {
                    KVPs.RemoveAt(i);
                }
            }
        }

        /// <summary>
        /// Determines if there are matching keys in packet in adjacent key/values
        /// </summary>
        /// <returns>TRUE if repeated keys are found, FALSE otherwise</returns>
        public bool HasRepeatedKeys()
        {
            // Only neighbouring entries are compared, matching what SquashKeys merges. Lists with
            // zero or one entry return false.
            for (int i = 0; i < (KVPcount - 1); i++)
            {
                if (KVPs[i].Key == KVPs[i + 1].Key)
                {
                    return (true);
                }
            }

            return (false);
        }
    }
}
