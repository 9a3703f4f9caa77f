using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Timers;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// Manager for transmission statistic data.
    /// </summary>
    class BPStatistics
    {
        /// <summary>
        /// Each sent or received packet, with timestamps.
        /// </summary>
        struct Packet
        {
            /// <summary>
            /// Packet data, in binary protocol format.
            /// </summary>
            public BinaryPacket packet;

            /// <summary>
            /// Time packet was sent/received.
            /// </summary>
            public DateTime timestamp;

            /// <summary>
            /// Indicates whether or not the packet statistics have been calculated.
            /// </summary>
            public bool Handled;
        }

        /// <summary>
        /// Calculated statistics for sent/received packets.
        /// </summary>
        struct ValueSet
        {
            /// <summary>
            /// Bytes of data in keys.
            /// </summary>
            public ulong dataBytes;

            /// <summary>
            /// Bytes of header overhead.
            /// </summary>
            public ulong overheadBytes;

            /// <summary>
            /// The max length of time between a request and response packet.
            /// </summary>
            public TimeSpan maxReplyTime;

            /// <summary>
            /// The minimum length of time between a request and response packet.
            /// </summary>
            public TimeSpan minReplyTime;

            /// <summary>
            /// The average length of time between a request and response packet.
            /// </summary>
            public TimeSpan averageReplyTime;

            /// <summary>
            /// Number of packets in calculated statistics.
            /// </summary>
            public ulong numPackets;

            /// <summary>
            /// Average number of keys per packet.
            /// </summary>
            public double averageKVPsPerPacket;
        }

        /// <summary>
        /// One timer drives periodic updates; it also serves as the lock object that keeps
        /// UpdateStats calls from overlapping.
        /// </summary>
        Timer updateTimer;
        List<Packet> receivedPackets;
        List<Packet> sentPackets;
        ValueSet totalReceived;
        ValueSet sinceConnectReceived;
        ValueSet totalSent;
        ValueSet sinceConnectSent;

        /// <summary>
        /// Creates a new statistics manager.
        /// </summary>
        public BPStatistics()
        {
            receivedPackets = new List<Packet>();
            sentPackets = new List<Packet>();

            totalReceived = ResetValueSet();
            sinceConnectReceived = ResetValueSet();
            totalSent = ResetValueSet();
            sinceConnectSent = ResetValueSet();

            updateTimer = new Timer();
            // Statistics are computed every 100 ms on a thread-pool thread, not at the moment a
            // packet is recorded.
            updateTimer.Interval = 100;
            updateTimer.Elapsed += new ElapsedEventHandler(updateTimer_Elapsed);
            updateTimer.Enabled = true;
        }

        /// <summary>
        /// Returns a string representation of the statistics.
        /// </summary>
        /// <returns>String containing all available statistics information.</returns>
        public override string ToString()
        {
            StringBuilder builder = new StringBuilder();

            builder.AppendLine("Sent");
            builder.AppendLine("Total");
            builder.Append(FormatValueSetData(totalSent, false));
            builder.AppendLine("Since Connection");
            builder.Append(FormatValueSetData(sinceConnectSent, false));
            builder.AppendLine();
            builder.AppendLine("Received");
            builder.AppendLine("Total");
            builder.Append(FormatValueSetData(totalReceived, true));
            builder.AppendLine("Since Connection");
            builder.Append(FormatValueSetData(sinceConnectReceived, true));

            return builder.ToString();
        }

        /// <summary>
        /// Formats statistics into a string for inclusion into debug output.
        /// </summary>
        /// <param name="Data">Statistics to format into the string.</param>
        /// <param name="ShowReplyTime">Indicates whether or not to show reply latency time. (true for received packets)</param>
        /// <returns>A formatted statistic string.</returns>
        private static string FormatValueSetData(ValueSet Data, bool ShowReplyTime)
        {
            StringBuilder builder = new StringBuilder();

            builder.AppendFormat("\tData Bytes:              {0}{1}", GetBinarySize(Data.dataBytes), Environment.NewLine);
            builder.AppendFormat("\tOverhead Bytes:          {0}{1}", GetBinarySize(Data.overheadBytes), Environment.NewLine);

            if (ShowReplyTime)
                builder.AppendFormat("\tReply Time:              {0}{1}", Data.averageReplyTime, Environment.NewLine);

            builder.AppendFormat("\tNumber of Packets:       {0}{1}", Data.numPackets, Environment.NewLine);
            builder.AppendFormat("\tAverage Keys per Packet: {0}{1}", Data.averageKVPsPerPacket, Environment.NewLine);

            return builder.ToString();
        }

        /// <summary>
        /// Converts a byte value into a string with an appropriate tag (kB, MB, GB etc).
        /// </summary>
        /// <param name="Value">Byte value to convert.</param>
        /// <returns>A string with its correct binary label.</returns>
        private static string GetBinarySize(ulong Value)
        {
            // Units step by powers of 1024; for example 1536 bytes gives "1.5 kB".
            string result = "";
            double value = Value;
            if (value < 1024)
                result = Value.ToString() + " B";
            else if (value < 1048576)
            {
                double tempValue = value / 1024;
                result = tempValue.ToString("0.###") + " kB";
            }
            else if (value < 1073741824)
            {
                double tempValue = value / 1048576;
                result = tempValue.ToString("0.###") + " MB";
            }
            else if (value < 1099511627776)
            {
                double tempValue = value / 1073741824;
                result = tempValue.ToString("0.###") + " GB";
            }
            else if (value < 1125899906842624)
            {
                double tempValue = value / 1099511627776;
                result = tempValue.ToString("0.###") + " TB";
            }
            else if (value < 1152921504606847000)
            {
                double tempValue = value / 1125899906842624;
                result = tempValue.ToString("0.###") + " PB";
            }
            else if (value < 1.1805916207174113e+21)
            {
                double tempValue = value / 1152921504606847000;
                result = tempValue.ToString("0.###") + " EB";
            }
            else if (value < 1.2089258196146292e+24)
            {
                double tempValue = value / 1.1805916207174113e+21;
                result = tempValue.ToString("0.###") + " ZB";
            }
            else
                result = (value / 1.2089258196146292e+24).ToString("0.###") + " YB";

            return result;
        }

        /// <summary>
        /// Periodically updates statistic values while packets are sent or received.
        /// </summary>
        /// <param name="sender">Event initiator.</param>
        /// <param name="e">Event arguments.</param>
        void updateTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            // The timer is stopped while working so a slow update cannot be run again by the next
            // tick.
            updateTimer.Enabled = false;
            lock (updateTimer)
            {
                UpdateStats(false);
            }
            updateTimer.Enabled = true;
        }

        /// <summary>
        /// Completes all values on demand. Used to flush remaining packet data.
        /// </summary>
        public void UpdateValues()
        {
            // The first pass pairs what it can by transaction ID; the second then forces the
            // remaining packets through.
            lock (updateTimer)
            {
                UpdateStats(false);
            }
            lock (updateTimer)
            {
                UpdateStats(true);
            }
        }

        /// <summary>
        /// Pairs up packets to calculate all available statistics.
        /// </summary>
        /// <param name="Flush">Indicates whether or not to finish calculations for all packets, or just those that are already paired up.</param>
        private void UpdateStats(bool Flush)
        {
            int received = 0;
            BinaryPacket tempPacket = null;
            TimeSpan timeDiff = new TimeSpan();
            // Each pass handles at most 10 unmatched received packets, and a matched packet does
            // not advance the index, so the work done per tick is bounded only for unmatched ones.
            while (receivedPackets.Count > 0 && received < 10)
            {
                tempPacket = null;
                timeDiff = new TimeSpan();
                lock (sentPackets)
                lock (receivedPackets)
                {
                    if (receivedPackets.Count > received)
                    {
                        Packet recPacket = receivedPackets[received];
                        // In flush mode the first sent packet is paired regardless of its
                        // transaction ID, so reply times from a flush may be between unrelated
                        // packets.
                        for (int sent = 0; sent < sentPackets.Count && tempPacket == null; sent++)
                        {
                            Packet sentPacket = sentPackets[sent];
                            if (recPacket.packet.Header.TransactionID == sentPacket.packet.Header.TransactionID ||
                                Flush)
                            {
                                tempPacket = recPacket.packet;
                                timeDiff = recPacket.timestamp - sentPacket.timestamp;
                                // Structs in the list are copies, so the Handled flag is set by
                                // removing the entry, changing the copy and adding it back at the
                                // end.
                                sentPackets.Remove(sentPacket);
                                sentPacket.Handled = true;
                                sentPackets.Add(sentPacket);
                                receivedPackets.Remove(recPacket);
                            }
                            else if (DateTime.Now - sentPacket.timestamp > new TimeSpan(0, 0, 60))
                            {
                                sentPackets.Remove(sentPacket);
                                sentPacket.Handled = true;
                                sentPackets.Add(sentPacket);
                            }
                        }
                        if (tempPacket == null && DateTime.Now - recPacket.timestamp > new TimeSpan(0, 0, 60))
                        {
                            // A received packet left unmatched this long is counted with a zero
                            // reply time.
                            tempPacket = recPacket.packet;
                            receivedPackets.Remove(recPacket);
                        }
                        else if (tempPacket == null)
                        {
                            received++;
                        }
                    }
                    else
                    {
                        received++;
                    }
                }
                if (tempPacket != null)
                {
                    ulong totalDataBytes = 0;
                    // The 8 header bytes count as overhead; each KVP adds its Length minus its
                    // value bytes, such as 6 for a plain header.
                    ulong totalOverheadBytes = 8;
                    foreach (KeyValuePair curKVP in tempPacket.KVPs)
                    {
                        totalDataBytes += (ulong)(curKVP.Value.LongLength);
                        // This assumes every received KVP has a non-null Value, which UnpackData
                        // always sets.
                        totalOverheadBytes += curKVP.Length - (ulong)(curKVP.Value.Length);
                    }

                    totalReceived = CalculateValues(totalReceived, tempPacket, totalDataBytes, totalOverheadBytes, timeDiff);
                    sinceConnectReceived = CalculateValues(sinceConnectReceived, tempPacket, totalDataBytes, totalOverheadBytes, timeDiff);
                }
            }

            int sent1 = 0;
            while (sentPackets.Count > 0 && sent1 < 10)
            {
                tempPacket = null;
                lock (sentPackets)
                lock (receivedPackets)
                {
                    // Sent packets are counted only once paired or timed out, unless flushing.
                    if (sentPackets.Count > sent1 && (sentPackets[sent1].Handled || Flush))
                    {
                        Packet sentPacket = sentPackets[sent1];
                        tempPacket = sentPacket.packet;
                        sentPackets.Remove(sentPacket);
                    }
                    else
                    {
                        sent1++;
                    }
                }
                if (tempPacket != null)
                {
                    ulong totalSentDataBytes = 0;
                    // Sent KVPs may have a null Value, so it counts as zero data bytes.
                    ulong totalSentOverheadBytes = 8;

                    foreach (KeyValuePair temp in tempPacket.KVPs)
                    {
                        long tempDataSize = 0;
                        if (temp.Value != null)
                        {
                            tempDataSize = temp.Value.LongLength;
                        }
                        totalSentDataBytes += (ulong)tempDataSize;
                        totalSentOverheadBytes += temp.Length - (ulong)tempDataSize;
                    }

                    // Sent packets use a zero reply time, so their reply time statistics stay
                    // zero.
                    totalSent = CalculateValues(totalSent, tempPacket, totalSentDataBytes, totalSentOverheadBytes, new TimeSpan(0, 0, 0));
                    sinceConnectSent = CalculateValues(sinceConnectSent, tempPacket, totalSentDataBytes, totalSentOverheadBytes, new TimeSpan(0, 0, 0));
                }
            }
        }

        /// <summary>
        /// Takes all statistic information on a single packet, and processes it into an averaged statistic value.
        /// </summary>
        /// <param name="Base">Base set of statistics that the single packet will be merged into.</param>
        /// <param name="CurrentPacket">Single packet to add back into the statistics.</param>
        /// <param name="TotalDataBytes">Number of data bytes encoded into the single packet.</param>
        /// <param name="TotalOverheadBytes">Number of overhead bytes of the single packet.</param>
        /// <param name="TimeDiff">Timestamp difference between a request and response packet.</param>
        /// <returns>Statistics with all values calculated to include the single packet.</returns>
        private static ValueSet CalculateValues(ValueSet Base, BinaryPacket CurrentPacket, ulong TotalDataBytes, ulong TotalOverheadBytes, TimeSpan TimeDiff)
        {
            ValueSet result = Base;

            result.dataBytes += TotalDataBytes;
            result.overheadBytes += TotalOverheadBytes;
            result.maxReplyTime = Base.maxReplyTime > TimeDiff ? Base.maxReplyTime : TimeDiff;
            // This keeps the larger value, so the minimum only ever rises from its zero start and
            // ends equal to the maximum.
            result.minReplyTime = Base.minReplyTime > TimeDiff ? Base.minReplyTime : TimeDiff;
            // A running mean: with an average of 10 ms over 3 packets and a new 30 ms reply, the
            // result is (30 + 30) / 4 = 15 ms.
            result.averageReplyTime = TimeSpan.FromTicks(((Base.averageReplyTime.Ticks * (long)Base.numPackets) + TimeDiff.Ticks) / (long)(Base.numPackets + 1UL));
            result.averageKVPsPerPacket = ((Base.averageKVPsPerPacket * Base.numPackets) + CurrentPacket.KVPcount) / (Base.numPackets + 1);
            result.numPackets++;

            return result;
        }

        /// <summary>
        /// Resets one set of statistics to allow new transfers to be addequately recorded.
        /// </summary>
        /// <returns>Blank statistic set.</returns>
        private static ValueSet ResetValueSet()
        {
            // A new ValueSet is already zeroed, so the assignments below only restate the
            // defaults; the min and max reply times start at zero.
            ValueSet result = new ValueSet();

            result.dataBytes = 0;
            result.overheadBytes = 0;
            result.averageReplyTime = new TimeSpan(0, 0, 0);
            result.numPackets = 0;
            result.averageKVPsPerPacket = 0;

            return result;
        }

        /// <summary>
        /// Resets the 'Since Connected' statistic. Used at the beginning of a created communications tunnel.
        /// </summary>
        public void NewConnection()
        {
            // These are replaced without taking the timer lock, so an update running at the same
            // time may overwrite the reset.
            sinceConnectReceived = ResetValueSet();
            sinceConnectSent = ResetValueSet();
        }

        /// <summary>
        /// Records a newly received Binary Protocol packet.
        /// </summary>
        /// <param name="ReceivedPacket">Newly received Binary Protocol packet.</param>
        public void ReceivedBPPacket(BinaryPacket ReceivedPacket)
        {
            Packet packet = new Packet();
            packet.packet = ReceivedPacket;
            packet.Handled = false;
            // The receive timestamp is taken here, so reply times include any delay between
            // arrival and this call.
            packet.timestamp = DateTime.Now;
            lock (receivedPackets)
            {
                receivedPackets.Add(packet);
            }
        }

        /// <summary>
        /// Records a newly sent Binary Protocol packet.
        /// </summary>
        /// <param name="SentPacket">Newly sent Binary Protocol packet.</param>
        public void SentBPPacket(BinaryPacket SentPacket)
        {
            Packet packet = new Packet();
            packet.packet = SentPacket;
            packet.Handled = false;
            packet.timestamp = DateTime.Now;
            lock (sentPackets)
            {
                sentPackets.Add(packet);
            }
        }

    }//BPStatistics
}//Basler.Communication.BinaryProtocol
