// Stands in for the device (a protection relay), which can't be had here: it answers the binary protocol
// over TCP with BaslerCommunication's own packet classes. ModelName gives the model (binary protocol version 1); Read and
// Edit work on a store of keys and values, kept as the bytes an Edit sent. Logon (Security command or the
// Login key), Port Access, the CID key kept in a file, the TLS upgrade and UDP discovery are as a device has them.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Basler.Communication;
using Basler.Communication.BinaryProtocol;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.X509;

namespace DeviceSimulator
{
    /// <summary>
    /// Simulator is a test server that answers the binary protocol. Start accepts TCP connections
    /// and runs Serve for each one on its own background thread. Serve reads framed packets, joins
    /// multi-packet requests and passes each complete request to Answer. Answer returns reply
    /// packets, built either by Split or by Error, and Serve writes them to the client. Each
    /// connection keeps its own access level as a local that Answer updates by ref, while Store is
    /// shared by all connections and locked on each read and write. Main builds the simulator from
    /// the .config settings and the command-line arguments, then starts it.
    /// </summary>
    public class Simulator
    {
        /// <summary>Largest reply packet sent; longer values go on in the next packet under the same key.</summary>
        private const int MAX_REPLY = 4000;
        private readonly TcpListener listener;
        private readonly string model;
        private UdpClient discovery;
        /// <summary>
        /// The dictionary passed to the constructor is kept as the same object, so entries the
        /// caller adds later can be read. Writes from Edit go into it too, under a lock on the
        /// dictionary itself.
        /// </summary>
        public Dictionary<uint, byte[]> Store { get; }

        /// <summary>The user and password a logon must give (a logon with the password alone leaves the user out),
        /// and the access level it grants. Without a User, every connection has AccessLevel from the start.</summary>
        public string User { get; set; }
        public string Password { get; set; }
        /// <summary>
        /// Besides being granted at logon, this level is where a connection starts and where a
        /// logout returns it when no User is set; otherwise both give 0.
        /// </summary>
        public uint AccessLevel { get; set; } = 4;
        /// <summary>Keys with behaviour: an Edit of LoginKey ("user|password" or "password") logs on, one of LogoutKey
        /// logs off, a Read of PortAccessKey gives the access level (one byte); CidKey is kept in CidFile.</summary>
        public uint? LoginKey { get; set; }
        public uint? LogoutKey { get; set; }
        public uint? PortAccessKey { get; set; }
        public uint? CidKey { get; set; }
        /// <summary>
        /// Read treats a missing file as no value, so a Read of CidKey then gets NO_DATA rather
        /// than INVALID_KEY.
        /// </summary>
        public string CidFile { get; set; }
        /// <summary>With a certificate the device offers TLS (SecureCapability 1) and switches to it on request.</summary>
        public X509Certificate2 Certificate { get; set; }

        /// <summary>
        /// Nothing listens until Start is called.
        /// </summary>
        public Simulator(IPAddress address, int port, string model, Dictionary<uint, byte[]> store)
        {
            listener = new TcpListener(address, port);
            this.model = model;
            Store = store;
        }

        /// <summary>The port listened on (useful when 0 asked for any free one).</summary>
        public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;

        /// <summary>
        /// The accept loop runs on a background thread so that Start returns at once; each accepted
        /// client gets a further thread.
        /// </summary>
        public void Start()
        {
            listener.Start();
            Background(() =>
            {
                while (true)
                {
                    TcpClient client = listener.AcceptTcpClient();
                    Background(() => Serve(client));
                }
            });
        }

        /// <summary>
        /// Only the listener and the discovery socket are closed; connections already being served
        /// stay open until their clients close them.
        /// </summary>
        public void Stop()
        {
            listener.Stop();
            discovery?.Close();
        }

        /// <summary>
        /// Threads are background threads, so they do not keep the process alive. The two
        /// exceptions caught here are what a blocking socket call raises after Stop closes its
        /// socket.
        /// </summary>
        private static void Background(Action run)
        {
            new Thread(() =>
            {
                try { run(); }
                catch (SocketException) { }     // stopped
                catch (ObjectDisposedException) { }
            }) { IsBackground = true }.Start();
        }

        /// <summary>Answers the discovery request on UDP 224.0.6.232:7021 with reply, in which {model}, {address}
        /// and {port} stand for the device's own and {N} for key N of the store as text.</summary>
        public void StartDiscovery(string reply)
        {
            discovery = new UdpClient();
            // ReuseAddress must be set before Bind so that other sockets on this machine can bind
            // the same discovery port.
            discovery.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
            discovery.Client.Bind(new IPEndPoint(IPAddress.Any, Multicaster.PORT));
            discovery.JoinMulticastGroup(Multicaster.REMOTEADDRESS);
            Background(() =>
            {
                while (true)
                {
                    IPEndPoint from = null;
                    // Only a datagram whose text equals the discovery message exactly gets an
                    // answer; anything else is ignored.
                    if (Encoding.ASCII.GetString(discovery.Receive(ref from)) != Multicaster.MULTICAST_MESSAGE) continue;
                    // For example, the reply "{model};{port};{100}" with model X, port 5000 and
                    // key 100 holding "abc" becomes "X;5000;abc". A key with no value becomes
                    // empty text. Keys are read with access 0, so {PortAccessKey} gives a zero
                    // byte.
                    byte[] answer = Encoding.ASCII.GetBytes(Regex.Replace(reply, @"\{(\w+)\}", m =>
                        m.Groups[1].Value == "model" ? model : m.Groups[1].Value == "address" ? ((IPEndPoint)listener.LocalEndpoint).Address.ToString()
                        : m.Groups[1].Value == "port" ? Port.ToString() : Text(Read(uint.Parse(m.Groups[1].Value), 0))));
                    // The answer goes back by unicast to the endpoint the request came from.
                    discovery.Send(answer, answer.Length, from);
                }
            });
        }

        /// <summary>A self-signed certificate with its private key, made with BouncyCastle.</summary>
        public static X509Certificate2 CreateCertificate(string name)
        {
            SecureRandom random = new SecureRandom();
            RsaKeyPairGenerator keys = new RsaKeyPairGenerator();
            keys.Init(new KeyGenerationParameters(random, 2048));
            AsymmetricCipherKeyPair pair = keys.GenerateKeyPair();
            X509V3CertificateGenerator generator = new X509V3CertificateGenerator();
            X509Name subject = new X509Name("CN=" + name);
            // A random 64-bit prime serves as the serial number, so certificates made on different
            // runs differ.
            generator.SetSerialNumber(BigInteger.ProbablePrime(64, random));
            generator.SetIssuerDN(subject);
            generator.SetSubjectDN(subject);
            // Validity starts a day back, which tolerates clock differences, and lasts a year.
            generator.SetNotBefore(DateTime.UtcNow.AddDays(-1));
            generator.SetNotAfter(DateTime.UtcNow.AddYears(1));
            generator.SetPublicKey(pair.Public);
            Org.BouncyCastle.X509.X509Certificate cert = generator.Generate(new Asn1SignatureFactory("SHA256WithRSA", pair.Private, random));
            // The certificate goes through a PKCS#12 store, with the name as password, so that the
            // X509Certificate2 carries the private key. AuthenticateAsServer needs that key.
            Pkcs12Store pfx = new Pkcs12Store();
            pfx.SetKeyEntry(name, new AsymmetricKeyEntry(pair.Private), new[] { new X509CertificateEntry(cert) });
            using (MemoryStream bytes = new MemoryStream())
            {
                pfx.Save(bytes, name.ToCharArray(), random);
                return new X509Certificate2(bytes.ToArray(), name);
            }
        }

        /// <summary>Seed file: one key=value a line; a value starting 0x is hex bytes, any other is a string
        /// (ASCII, as the device keeps strings). Lines starting # are comments.</summary>
        public static Dictionary<uint, byte[]> LoadKeys(string path)
        {
            Dictionary<uint, byte[]> store = new Dictionary<uint, byte[]>();
            foreach (string line in File.ReadAllLines(path))
            {
                int eq = line.IndexOf('=');
                // Lines without '=' are skipped along with comments.
                if (line.TrimStart().StartsWith("#") || eq < 0) continue;
                // Only the key is trimmed; the value keeps everything after '=', spaces included.
                // A repeated key keeps its last value.
                string value = line.Substring(eq + 1);
                store[uint.Parse(line.Substring(0, eq).Trim(), CultureInfo.InvariantCulture)] = value.StartsWith("0x")
                    ? NetPortable.StringToByteArray(value.Substring(2)) : ConvertBP.ConvertValue(value, BEType.STRING);
            }
            return store;
        }

        /// <summary>
        /// Stream.Read may return fewer bytes than asked for, so this loops until count bytes have
        /// arrived. It returns false when the stream ends first, which Serve takes as the client
        /// closing.
        /// </summary>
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
            Stream s = client.GetStream();
            // With a User configured, a connection has no rights until it logs on.
            uint access = User == null ? AccessLevel : 0;
            BinaryPacket request = null;
            byte[] data = new byte[ushort.MaxValue];
            try
            {
                while (ReadFully(s, data, 0, 8))
                {
                    // The 8-byte header gives the packet's total length; the remaining length - 8
                    // bytes are then read into the same buffer after it.
                    int length = BinaryProtocolParser.UnpackHeader(data, 0).TotalLength;
                    // A length below 8 cannot be a valid packet, so the connection is dropped.
                    if (length < 8 || !ReadFully(s, data, 8, length - 8)) return;
                    BinaryPacket part = BinaryProtocolParser.UnpackData(data, length);
                    // Parts of one request are combined into the first packet until its final part
                    // arrives.
                    if (request == null) request = part; else request.Combine(part);
                    // Only Read and Edit are treated as possibly multi-packet; every other command
                    // is answered at its first packet.
                    if ((part.Header.Command == Commands.Read || part.Header.Command == Commands.Edit) && !part.Header.RequestFlag.HasFlag(CommandHeader.RequestFlags.FinalPacket))
                    {
                        // Intermediate packet of a long request: acknowledge and wait for the rest.
                        Send(s, Reply(part.Header, CommandHeader.ResponseFlags.None));
                        continue;
                    }
                    request.SquashKeys();
                    foreach (BinaryPacket reply in Answer(request, ref access)) Send(s, reply);
                    // The replies go out first. For Switch value 2, Answer returns no reply, so
                    // the TLS handshake starts straight after the client's request.
                    if (Switch(request) == 2)
                    {
                        // The client goes TLS on the same socket; this side is the server.
                        SslStream ssl = new SslStream(s);
                        ssl.AuthenticateAsServer(Certificate);
                        // From here on, reads, writes and the final Dispose all go through the TLS
                        // stream.
                        s = ssl;
                    }
                    // Cleared so the next packet starts a new request.
                    request = null;
                }
            }
            catch (Exception e) when (!(e is ThreadAbortException))
            {
                Console.WriteLine("Connection closed: " + e.Message);
            }
            finally
            {
                s.Dispose();
                client.Close();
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
            // Command and transaction ID are copied from the request so the client can match the
            // reply to it.
            p.Header.Command = request.Command;
            p.Header.TransactionID = request.TransactionID;
            p.Header.ResponseFlag = flags;
            return p;
        }

        private static string Text(byte[] value) => value == null ? "" : ConvertBP.GetValueAsString(BEType.STRING, value);

        /// <summary>The value of a Security Switch request (1 ask, 2 go TLS, 3 done), else 0.</summary>
        private static int Switch(BinaryPacket request)
        {
            // The value is taken only from a Security request and only when it is 4 bytes, read in
            // network order; for example 00 00 00 02 gives 2.
            KeyValuePair k = request.Header.Command == Commands.Security ? request[(uint)SecurityKeys.Switch] : null;
            return k?.Value?.Length == 4 ? NetPortable.ntohl(k.Value) : 0;
        }

        private bool LogOn(string user, string password, ref uint access)
        {
            // Logon always fails when no User is configured. A null user stands for a
            // password-only logon and passes the user check. On failure the access level is left
            // unchanged.
            if (User == null || (user != null && user != User) || password != Password) return false;
            access = AccessLevel;
            return true;
        }

        /// <summary>A key's value, or null where the device has none.</summary>
        private byte[] Read(uint key, uint access)
        {
            // These special keys are checked before Store, so a stored value under either key is
            // never returned. The access level is sent as a single byte, for example 4 as {4}.
            if (key == PortAccessKey) return new[] { (byte)access };
            if (key == CidKey) return File.Exists(CidFile) ? File.ReadAllBytes(CidFile) : null;
            lock (Store) return Store.TryGetValue(key, out byte[] value) ? value : null;
        }

        private List<BinaryPacket> Answer(BinaryPacket request, ref uint access)
        {
            Console.WriteLine("{0} #{1}: {2} key(s)", request.Header.Command, request.Header.TransactionID, request.KVPcount);
            List<KeyValuePair> result = new List<KeyValuePair>();
            switch (request.Header.Command)
            {
                // Key 0 carries the model name in ASCII, and key 1 carries protocol version 1 as a
                // 4-byte network-order number.
                case Commands.ModelName:
                    result.Add(new KeyValuePair(0, Encoding.ASCII.GetBytes(model)));
                    result.Add(new KeyValuePair(1, NetPortable.htonl(1)));
                    break;
                case Commands.Capability:
                    // Every command the simulator handles is reported, each with the value 1.
                    foreach (Commands c in new[] { Commands.Read, Commands.Edit, Commands.ModelName, Commands.Security, Commands.Capability })
                        result.Add(new KeyValuePair((uint)c, new byte[] { 1 }));
                    break;
                case Commands.Read:
                    List<KeyValuePair> missing = new List<KeyValuePair>();
                    foreach (KeyValuePair k in request.KVPs)
                    {
                        byte[] value = Read(k.Key, access);
                        if (value == null) missing.Add(ErrorKey(k.Key, k.Key == CidKey ? ErrorCodes.NO_DATA : ErrorCodes.INVALID_KEY));
                        else result.Add(new KeyValuePair(k.Key, value));
                    }
                    // If any key has no value, the whole reply becomes an error that lists only
                    // the missing keys; the values that were found are dropped.
                    if (missing.Count > 0) return Error(request.Header, missing);
                    break;
                case Commands.Edit:
                    foreach (KeyValuePair k in request.KVPs)
                    {
                        // A key without a value is treated as empty.
                        byte[] value = k.Value ?? new byte[0];
                        string text = Text(value);
                        if (k.Key == LoginKey)
                        {
                            // "admin|secret" gives user "admin" and password "secret". For
                            // "secret", IndexOf returns -1, so the password is the whole text and
                            // the user is null. A failed logon stops the Edit, but keys before it
                            // in the same request have already been applied.
                            if (!LogOn(text.Contains("|") ? text.Substring(0, text.IndexOf('|')) : null, text.Substring(text.IndexOf('|') + 1), ref access))
                                return Error(request.Header, new List<KeyValuePair> { ErrorKey(k.Key, ErrorCodes.LOGIN_FAILED) });
                        }
                        else if (k.Key == LogoutKey) access = User == null ? AccessLevel : 0;
                        else if (k.Key == CidKey) File.WriteAllBytes(CidFile, value);
                        else lock (Store) Store[k.Key] = value;
                    }
                    // Edit sends back no keys, so its reply is a single empty packet marked final.
                    break;
                case Commands.Security:
                    foreach (KeyValuePair k in request.KVPs)
                        switch ((SecurityKeys)k.Key)
                        {
                            case SecurityKeys.Capability:
                            case SecurityKeys.Enabled:
                                // Both queries answer 1 when a certificate is set and 0 otherwise,
                                // in network order.
                                result.Add(new KeyValuePair(k.Key, NetPortable.htonl(Certificate == null ? 0 : 1)));
                                break;
                            case SecurityKeys.Switch:
                                if (Certificate == null) return Error(request.Header, new List<KeyValuePair> { ErrorKey(k.Key, ErrorCodes.OPERATION_NOT_PERMITTED) });
                                // Value 1 is answered by echoing the key. Values 2 and 3 get no
                                // reply at all; Serve then upgrades to TLS on 2.
                                if (Switch(request) != 1) return new List<BinaryPacket>();     // 2 and 3 get no reply
                                result.Add(k);
                                break;
                            case SecurityKeys.Username:
                            case SecurityKeys.Password:
                                // These keys only supply the credentials that Login reads from the
                                // same request.
                                break;
                            case SecurityKeys.Login:
                                if (!LogOn(Text(request[(uint)SecurityKeys.Username]?.Value), Text(request[(uint)SecurityKeys.Password]?.Value), ref access))
                                    return Error(request.Header, new List<KeyValuePair> { ErrorKey(k.Key, ErrorCodes.LOGIN_FAILED) });
                                break;
                            case SecurityKeys.Logout:
                                access = User == null ? AccessLevel : 0;
                                break;
                            case SecurityKeys.CurrentAccess:
                                result.Add(new KeyValuePair(k.Key, NetPortable.htonl(access)));
                                break;
                            default:
                                return Error(request.Header, new List<KeyValuePair> { ErrorKey(k.Key, ErrorCodes.INVALID_KEY) });
                        }
                    break;
                default:
                    // An unknown command is answered with a single error key under INVALID_KEY.
                    return Error(request.Header, new List<KeyValuePair> { new KeyValuePair(BinaryProtocolParser.INVALID_KEY, null, null, (int)ErrorCodes.BINARY_PROTOCOL_COMMAND_UNSUPPORTED) });
            }
            return Split(request.Header, result);
        }

        /// <summary>
        /// An error key has an empty value and carries the code.
        /// </summary>
        private static KeyValuePair ErrorKey(uint key, ErrorCodes code) => new KeyValuePair(key, new byte[0], null, (int)code);

        private static List<BinaryPacket> Error(CommandHeader request, List<KeyValuePair> errors)
        {
            // An error reply is always a single packet flagged both error and final.
            BinaryPacket p = Reply(request, CommandHeader.ResponseFlags.ErrorFlag | CommandHeader.ResponseFlags.FinalPacket);
            foreach (KeyValuePair k in errors) p.AddKVP(k);
            return new List<BinaryPacket> { p };
        }

        /// <summary>Replies of at most MAX_REPLY bytes, the last one marked FinalPacket.</summary>
        private static List<BinaryPacket> Split(CommandHeader request, List<KeyValuePair> kvps)
        {
            // Keys fill the current packet until the room left, MAX_REPLY less its length and one
            // key's header, runs out. A longer value is cut there, and the rest continues under
            // the same key in a new packet. An empty value still adds its key once.
            List<BinaryPacket> packets = new List<BinaryPacket> { Reply(request, CommandHeader.ResponseFlags.None) };
            foreach (KeyValuePair kvp in kvps)
            {
                int offset = 0;
                while (true)
                {
                    BinaryPacket p = packets[packets.Count - 1];
                    int room = MAX_REPLY - (int)p.Length - BinaryProtocolParser.PACKET_KVP_INFO_SIZE;
                    // With no room, a fresh packet is started and the same piece is tried again.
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
            // Only the last packet is marked final; an empty result gives one empty final packet.
            packets[packets.Count - 1].Header.ResponseFlag |= CommandHeader.ResponseFlags.FinalPacket;
            return packets;
        }

        /// <summary>DeviceSimulator [keyfile] [-address A] [-port N] [-model M] [-tls] [-discovery]; the rest
        /// from the .config file.</summary>
        public static void Main(string[] args)
        {
            var settings = ConfigurationManager.AppSettings;
            string address = settings["Address"], port = settings["Port"], model = settings["Model"], keyFile = null;
            bool tls = settings["Tls"] == "true", find = false;
            // Arguments override the settings. Any argument that is not an option is taken as the
            // key file, so the last such argument wins.
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "-address") address = args[++i];
                else if (args[i] == "-port") port = args[++i];
                else if (args[i] == "-model") model = args[++i];
                else if (args[i] == "-tls") tls = true;
                else if (args[i] == "-discovery") find = true;
                else keyFile = args[i];
            }
            // A setting that is missing or empty leaves that key unset.
            Func<string, uint?> key = name => string.IsNullOrEmpty(settings[name]) ? (uint?)null : uint.Parse(settings[name]);
            Simulator sim = new Simulator(IPAddress.Parse(address), int.Parse(port), model,
                keyFile == null ? new Dictionary<uint, byte[]>() : LoadKeys(keyFile))
            {
                User = string.IsNullOrEmpty(settings["User"]) ? null : settings["User"],
                Password = settings["Password"],
                AccessLevel = key("AccessLevel") ?? 4,
                LoginKey = key("LoginKey"),
                LogoutKey = key("LogoutKey"),
                PortAccessKey = key("PortAccessKey"),
                CidKey = key("CidKey"),
                CidFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, settings["CidFile"]),
                Certificate = tls ? CreateCertificate(model) : null,
            };
            sim.Start();
            if (find) sim.StartDiscovery(settings["DiscoveryReply"]);
            Console.WriteLine("{0} listening on {1}:{2} with {3} key(s){4}{5}", model, address, sim.Port, sim.Store.Count,
                tls ? ", TLS" : "", find ? ", discovery" : "");
            // All worker threads are background threads, so the main thread sleeps forever to keep
            // the process running.
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
