// Stands in for SingleInstanceHandler of the maker's Basler.Utilities library: keeps one instance of a
// program a user runs; a later start hands its command line to the first and ends. The first instance
// listens on a loopback TCP port worked out from UniqueIdentifier and the user name (named mutexes and
// window messages are not shared between Mono processes).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace Basler.Utilities
{
    public class StartUpEventArgs : EventArgs
    {
        public StartUpEventArgs(bool newInstance, ReadOnlyCollection<string> args) { NewInstance = newInstance; Args = args; }
        /// <summary>True in the first instance's own start; false when a later start's arguments arrive.</summary>
        public bool NewInstance { get; }
        public ReadOnlyCollection<string> Args { get; }
    }

    public class SingleInstanceHandler
    {
        readonly ManualResetEvent initialized = new ManualResetEvent(false);

        public string RegistryKey { get; set; }
        public string UniqueIdentifier { get; set; }
        /// <summary>Raised with NewInstance True for this start, and with False (on another thread) for each later start.</summary>
        public event EventHandler<StartUpEventArgs> StartUpEvent;

        /// <summary>Set once the program can take later starts' arguments; they wait until then.</summary>
        public bool Initialized
        {
            get { return initialized.WaitOne(0); }
            set { if (value) initialized.Set(); else initialized.Reset(); }
        }

        int Port
        {
            get
            {
                uint hash = 2166136261;
                foreach (char c in UniqueIdentifier + "|" + Environment.UserName) hash = (hash ^ c) * 16777619;
                return 49152 + (int)(hash % 16000);
            }
        }

        /// <summary>Starts this instance (raising StartUpEvent, which runs the program) or hands args to the running one.</summary>
        public void Run(ReadOnlyCollection<string> args)
        {
            var listener = new TcpListener(IPAddress.Loopback, Port);
            try { listener.Start(); }
            catch (SocketException)
            {
                if (Forward(args)) return;
                listener = null; // the port is someone else's: run without the single-instance link
            }
            if (listener != null) new Thread(() => Listen(listener)) { IsBackground = true, Name = "SingleInstanceHandler" }.Start();
            try { StartUpEvent?.Invoke(this, new StartUpEventArgs(true, args)); }
            finally { listener?.Stop(); }
        }

        bool Forward(ReadOnlyCollection<string> args)
        {
            try
            {
                using (var client = new TcpClient())
                {
                    client.Connect(IPAddress.Loopback, Port);
                    var stream = client.GetStream();
                    stream.ReadTimeout = 5000;
                    if (new BinaryReader(stream).ReadString() != UniqueIdentifier) return false;
                    var writer = new BinaryWriter(stream);
                    writer.Write(args.Count);
                    foreach (string a in args) writer.Write(a);
                    writer.Flush();
                    return true;
                }
            }
            catch (IOException) { return false; }
            catch (SocketException) { return false; }
        }

        void Listen(TcpListener listener)
        {
            while (true)
            {
                var list = new List<string>();
                try
                {
                    using (var client = listener.AcceptTcpClient())
                    {
                        var stream = client.GetStream();
                        new BinaryWriter(stream).Write(UniqueIdentifier);
                        var reader = new BinaryReader(stream);
                        for (int n = reader.ReadInt32(); n > 0; n--) list.Add(reader.ReadString());
                    }
                }
                catch (IOException) { continue; }
                catch (Exception) { return; } // the listener was stopped
                initialized.WaitOne();
                StartUpEvent?.Invoke(this, new StartUpEventArgs(false, new ReadOnlyCollection<string>(list)));
            }
        }
    }
}
