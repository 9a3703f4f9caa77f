// Stands in for Basler.TracerX, the maker's logging library (not to be had): named loggers in a dotted
// hierarchy, trace levels inherited from the parent logger, and a log file ("binary file") they write to.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using System.Xml;

namespace Basler.TracerX
{
    public enum TraceLevel { Inherited = -1, Off = 0, Fatal, Error, Warn, Info, Debug, Verbose, Verbose2, Verbose3 }

    public enum FullFilePolicy { Wrap, Close, Rename }

    public class Logger
    {
        private static readonly Dictionary<string, Logger> loggers = new Dictionary<string, Logger>();
        public static readonly Logger Root = new Logger("Root", null);
        public static BinaryFile DefaultBinaryFile { get; } = new BinaryFile();
        public static Logger StandardData => GetLogger("StandardData");

        private readonly Logger parent;
        private BinaryFile binaryFile;
        private TraceLevel level = TraceLevel.Inherited;
        private TraceLevel eventLevel = TraceLevel.Inherited;

        private Logger(string name, Logger parent) { Name = name; this.parent = parent; }

        public string Name { get; }

        public static Logger GetLogger(string name)
        {
            lock (loggers)
            {
                if (loggers.TryGetValue(name, out Logger found)) return found;
                int dot = name.LastIndexOf('.');
                Logger logger = new Logger(name, dot > 0 ? GetLogger(name.Substring(0, dot)) : Root);
                loggers[name] = logger;
                return logger;
            }
        }

        /// <summary>Level up to which messages go to the file; Inherited takes the parent's (Root: Info).</summary>
        public TraceLevel BinaryFileTraceLevel
        {
            get => level != TraceLevel.Inherited ? level : parent?.BinaryFileTraceLevel ?? TraceLevel.Info;
            set => level = value;
        }

        public TraceLevel EventHandlerTraceLevel
        {
            get => eventLevel != TraceLevel.Inherited ? eventLevel : parent?.EventHandlerTraceLevel ?? TraceLevel.Off;
            set => eventLevel = value;
        }

        /// <summary>This logger's own file; messages go to the nearest open file up the hierarchy, else the default file.</summary>
        public BinaryFile BinaryFile
        {
            get => binaryFile ?? (binaryFile = new BinaryFile());
            set => binaryFile = value;
        }

        private void Write(TraceLevel msgLevel, string text)
        {
            if (msgLevel > BinaryFileTraceLevel) return;
            Logger l = this;
            while (l != null && !(l.binaryFile?.IsOpen ?? false)) l = l.parent;
            (l?.binaryFile ?? DefaultBinaryFile).WriteLine(string.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1,3} {2,-8} {3}: {4}",
                DateTime.Now, Thread.CurrentThread.ManagedThreadId, msgLevel, Name, text));
        }

        private static string Join(object[] parts)
        {
            StringBuilder sb = new StringBuilder();
            foreach (object o in parts) sb.Append(o is Exception && sb.Length > 0 ? " " : "").Append(o);
            return sb.ToString();
        }

        public void Fatal(params object[] msg) => Write(TraceLevel.Fatal, Join(msg));
        public void Error(params object[] msg) => Write(TraceLevel.Error, Join(msg));
        public void Warn(params object[] msg) => Write(TraceLevel.Warn, Join(msg));
        public void Info(params object[] msg) => Write(TraceLevel.Info, Join(msg));
        public void Debug(params object[] msg) => Write(TraceLevel.Debug, Join(msg));
        public void Verbose(params object[] msg) => Write(TraceLevel.Verbose, Join(msg));

        public void FatalFormat(string format, params object[] args) => Write(TraceLevel.Fatal, string.Format(format, args));
        public void ErrorFormat(string format, params object[] args) => Write(TraceLevel.Error, string.Format(format, args));
        public void WarnFormat(string format, params object[] args) => Write(TraceLevel.Warn, string.Format(format, args));
        public void InfoFormat(string format, params object[] args) => Write(TraceLevel.Info, string.Format(format, args));
        public void DebugFormat(string format, params object[] args) => Write(TraceLevel.Debug, string.Format(format, args));
        public void VerboseFormat(string format, params object[] args) => Write(TraceLevel.Verbose, string.Format(format, args));

        /// <summary>Logs entry into a call now and its exit when the result is disposed (use in using/Using).</summary>
        public IDisposable ErrorCall([CallerMemberName] string method = "") => new Call(this, TraceLevel.Error, method);
        public IDisposable InfoCall([CallerMemberName] string method = "") => new Call(this, TraceLevel.Info, method);
        public IDisposable DebugCall([CallerMemberName] string method = "") => new Call(this, TraceLevel.Debug, method);
        public IDisposable VerboseCall([CallerMemberName] string method = "") => new Call(this, TraceLevel.Verbose, method);

        private sealed class Call : IDisposable
        {
            private readonly Logger logger; private readonly TraceLevel level; private readonly string method;
            public Call(Logger logger, TraceLevel level, string method)
            {
                this.logger = logger; this.level = level; this.method = method;
                logger.Write(level, "Entering " + method);
            }
            public void Dispose() => logger.Write(level, "Leaving " + method);
        }

        /// <summary>Configuration from an XML file: &lt;TracerX&gt;&lt;Logger name="A.B" level="Debug"/&gt;...&lt;/TracerX&gt;.</summary>
        public static class Xml
        {
            public static bool Configure(string fileName)
            {
                if (!File.Exists(fileName)) return false;
                XmlDocument doc = new XmlDocument();
                doc.Load(fileName);
                foreach (XmlElement e in doc.GetElementsByTagName("Logger"))
                    GetLogger(e.GetAttribute("name")).BinaryFileTraceLevel =
                        (TraceLevel)Enum.Parse(typeof(TraceLevel), e.GetAttribute("level"), true);
                return true;
            }
        }
    }

    /// <summary>A text log file; when it grows past MaxSizeMb it is renamed to an archive (Rename),
    /// restarted (Wrap), or closed (Close); after StartCircularLogging it wraps back to that point instead.</summary>
    public class BinaryFile
    {
        private StreamWriter writer;
        private long circularStart = -1;

        public string Directory { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TracerX");
        public string Name { get; set; } = Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()[0]);
        public uint MaxSizeMb { get; set; } = 10;
        public uint AppendIfSmallerThanMb { get; set; }
        public uint Archives { get; set; } = 3;
        public bool Use_00 { get; set; }
        public FullFilePolicy FullFilePolicy { get; set; } = FullFilePolicy.Wrap;
        public uint CircularStartSizeKb { get; set; }
        public uint CircularStartDelaySeconds { get; set; }
        public bool IsOpen => writer != null;
        /// <summary>
        /// In this stub the file is plain text with a .txt extension, one formatted line per
        /// message, unlike TracerX's BinaryFile, which writes its own binary format that is read
        /// with the TracerX viewer.
        /// </summary>
        public string FullPath => Path.Combine(Directory, Name + (Use_00 ? "_00" : "") + ".txt");

        public void Open()
        {
            lock (this)
            {
                Close();
                System.IO.Directory.CreateDirectory(Directory);
                FileInfo fi = new FileInfo(FullPath);
                bool append = fi.Exists && fi.Length < AppendIfSmallerThanMb * 1048576L;
                if (fi.Exists && !append) Archive();
                writer = new StreamWriter(new FileStream(FullPath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)) { AutoFlush = true };
            }
        }

        public void Close()
        {
            lock (this) { writer?.Dispose(); writer = null; circularStart = -1; }
        }

        public void StartCircularLogging()
        {
            lock (this) if (writer != null) circularStart = writer.BaseStream.Position;
        }

        private void Archive()
        {
            string basePath = Path.Combine(Directory, Name);
            for (uint i = Archives; i >= 1; i--)
            {
                string to = basePath + "_" + i.ToString("00") + ".txt";
                string from = i == 1 ? FullPath : basePath + "_" + (i - 1).ToString("00") + ".txt";
                if (i == Archives && File.Exists(to)) File.Delete(to);
                if (File.Exists(from) && from != to) File.Move(from, to);
            }
            if (Archives == 0) File.Delete(FullPath);
        }

        internal void WriteLine(string line)
        {
            lock (this)
            {
                if (writer == null) return;
                writer.WriteLine(line);
                if (writer.BaseStream.Length < MaxSizeMb * 1048576L) return;
                if (circularStart >= 0) { writer.BaseStream.SetLength(circularStart); return; }
                switch (FullFilePolicy)
                {
                    case FullFilePolicy.Close: Close(); break;
                    case FullFilePolicy.Wrap: writer.BaseStream.SetLength(0); break;
                    default: writer.Dispose(); writer = null; Archive(); Open(); break;
                }
            }
        }
    }
}
