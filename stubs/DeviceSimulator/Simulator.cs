// Stands in for the device (a protection relay), which can't be had here: it answers the binary protocol
// over TCP with 002's own packet classes. ModelName gives the model (binary protocol version 0: no TLS);
// Read and Edit work on a store of keys and values, kept as the bytes an Edit sent.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Basler.Communication;
using Basler.Communication.BinaryProtocol;

namespace DeviceSimulator
{
    public class Simulator
    {
        /// <summary>Largest reply packet sent; longer values go on in the next packet under the same key.</summary>
        private const int MAX_REPLY = 4000;
        private readonly TcpListener listener;
        private readonly string model;
        public Dictionary<uint, byte[]> Store { get; }

        public Simulator(IPAddress address, int port, string model, Dictionary<uint, byte[]> store)
        {
            listener = new TcpListener(address, port);
            this.model = model;
            Store = store;
        }

        /// <summary>The port listened on (useful when 0 asked for any free one).</summary>
        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;

        public void Start()
        {
            listener.Start();
            new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        TcpClient client = listener.AcceptTcpClient();
                        new Thread(() => Serve(client)) { IsBackground = true }.Start();
                    }
                }
                catch (SocketException) { }     // stopped
            }) { IsBackground = true }.Start();
        }

        public void Stop() => listener.Stop();

        /// <summary>Seed file: one key=value a line; a value starting 0x is hex bytes, any other is a string
        /// (ASCII, as the device keeps strings). Lines starting # are comments.</summary>
        public static Dictionary<uint, byte[]> LoadKeys(string path)
        {
            Dictionary<uint, byte[]> store = new Dictionary<uint, byte[]>();
            foreach (string line in File.ReadAllLines(path))
            {
                int eq = line.IndexOf('=');
                if (line.TrimStart().StartsWith("#") || eq < 0) continue;
                string value = line.Substring(eq + 1);
                store[uint.Parse(line.Substring(0, eq).Trim(), CultureInfo.InvariantCulture)] = value.StartsWith("0x")
                    ? NetPortable.StringToByteArray(value.Substring(2)) : ConvertBP.ConvertValue(value, BEType.STRING);
            }
            return store;
        }

        private static bool ReadFully(Stream s, byte[] buffer, int offset, int count)
        {
            while (count > 0)
            {
                int n = s.Read(buffer, offset, count);
                if (n <= 0) return false;
                offset += n;
                count -= n;
            }
            return true;
        }

        private void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream s = client.GetStream())
            {
                BinaryPacket request = null;
                byte[] data = new byte[ushort.MaxValue];
                try
                {
                    while (ReadFully(s, data, 0, 8))
                    {
                        int length = BinaryProtocolParser.UnpackHeader(data, 0).TotalLength;
                        if (length < 8 || !ReadFully(s, data, 8, length - 8)) return;
                        BinaryPacket part = BinaryProtocolParser.UnpackData(data, length);
                        if (request == null) request = part; else request.Combine(part);
                        if ((part.Header.Command == Commands.Read || part.Header.Command == Commands.Edit) && !part.Header.RequestFlag.HasFlag(CommandHeader.RequestFlags.FinalPacket))
                        {
                            // Intermediate packet of a long request: acknowledge and wait for the rest.
                            Send(s, Reply(part.Header, CommandHeader.ResponseFlags.None));
                            continue;
                        }
                        request.SquashKeys();
                        foreach (BinaryPacket reply in Answer(request)) Send(s, reply);
                        request = null;
                    }
                }
                catch (IOException) { }
            }
        }

        private static void Send(Stream s, BinaryPacket packet)
        {
            byte[] bytes = BinaryProtocolParser.PackData(packet);
            s.Write(bytes, 0, bytes.Length);
        }

        private static BinaryPacket Reply(CommandHeader request, CommandHeader.ResponseFlags flags)
        {
            BinaryPacket p = new BinaryPacket();
            p.Header.Command = request.Command;
            p.Header.TransactionID = request.TransactionID;
            p.Header.ResponseFlag = flags;
            return p;
        }

        private List<BinaryPacket> Answer(BinaryPacket request)
        {
            Console.WriteLine("{0} #{1}: {2} key(s)", request.Header.Command, request.Header.TransactionID, request.KVPcount);
            List<KeyValuePair> result = new List<KeyValuePair>();
            switch (request.Header.Command)
            {
                case Commands.ModelName:
                    result.Add(new KeyValuePair(0, Encoding.ASCII.GetBytes(model)));
                    result.Add(new KeyValuePair(1, NetPortable.htonl(0)));
                    break;
                case Commands.Read:
                    lock (Store)
                    {
                        List<KeyValuePair> missing = request.KVPs.FindAll(k => !Store.ContainsKey(k.Key));
                        if (missing.Count > 0)
                            return Error(request.Header, missing.ConvertAll(k => k.Key), ErrorCodes.INVALID_KEY);
                        foreach (KeyValuePair k in request.KVPs) result.Add(new KeyValuePair(k.Key, Store[k.Key]));
                    }
                    break;
                case Commands.Edit:
                    lock (Store)
                        foreach (KeyValuePair k in request.KVPs) Store[k.Key] = k.Value ?? new byte[0];
                    break;
                default:
                    return Error(request.Header, new List<uint>(), ErrorCodes.BINARY_PROTOCOL_COMMAND_UNSUPPORTED);
            }
            return Split(request.Header, result);
        }

        private static List<BinaryPacket> Error(CommandHeader request, List<uint> keys, ErrorCodes code)
        {
            BinaryPacket p = Reply(request, CommandHeader.ResponseFlags.ErrorFlag | CommandHeader.ResponseFlags.FinalPacket);
            if (keys.Count == 0) p.AddKVP(new KeyValuePair(BinaryProtocolParser.INVALID_KEY, null, null, (int)code));
            foreach (uint key in keys) p.AddKVP(new KeyValuePair(key, new byte[0], null, (int)code));
            return new List<BinaryPacket> { p };
        }

        /// <summary>Replies of at most MAX_REPLY bytes, the last one marked FinalPacket.</summary>
        private static List<BinaryPacket> Split(CommandHeader request, List<KeyValuePair> kvps)
        {
            List<BinaryPacket> packets = new List<BinaryPacket> { Reply(request, CommandHeader.ResponseFlags.None) };
            foreach (KeyValuePair kvp in kvps)
            {
                int offset = 0;
                while (true)
                {
                    BinaryPacket p = packets[packets.Count - 1];
                    int room = MAX_REPLY - (int)p.Length - BinaryProtocolParser.PACKET_KVP_INFO_SIZE;
                    if (room <= 0)
                    {
                        packets.Add(Reply(request, CommandHeader.ResponseFlags.None));
                        continue;
                    }
                    int n = Math.Min(room, kvp.Value.Length - offset);
                    p.AddKVP(new KeyValuePair(kvp.Key, kvp.GetPartialValue(offset, n)));
                    offset += n;
                    if (offset >= kvp.Value.Length) break;
                }
            }
            packets[packets.Count - 1].Header.ResponseFlag |= CommandHeader.ResponseFlags.FinalPacket;
            return packets;
        }

        /// <summary>DeviceSimulator [keyfile] [-address A] [-port N] [-model M]; defaults from the .config file.</summary>
        public static void Main(string[] args)
        {
            string address = ConfigurationManager.AppSettings["Address"], port = ConfigurationManager.AppSettings["Port"];
            string model = ConfigurationManager.AppSettings["Model"], keyFile = null;
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "-address") address = args[++i];
                else if (args[i] == "-port") port = args[++i];
                else if (args[i] == "-model") model = args[++i];
                else keyFile = args[i];
            }
            Simulator sim = new Simulator(IPAddress.Parse(address), int.Parse(port), model,
                keyFile == null ? new Dictionary<uint, byte[]>() : LoadKeys(keyFile));
            sim.Start();
            Console.WriteLine("{0} listening on {1}:{2} with {3} key(s)", model, address, sim.Port, sim.Store.Count);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
