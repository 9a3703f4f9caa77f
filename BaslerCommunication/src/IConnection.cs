using System;
using System.IO;
using System.Security.Cryptography.X509Certificates;

namespace Basler.Communication
{
    /// <summary>
    /// Base of the transports (Ethernet, Serial, framing, USB, stream) that BinaryProtocolConnection talks
    /// through. Read returns the bytes read (fewer than asked or -1 when the link fails); messages and
    /// errors of the link come out through ClientMessage and ClientError.
    /// </summary>
    internal abstract class IConnection
    {
        public event Action<string> ClientMessage;
        public event Action<string> ClientError;

        protected void MessageHandler(string message) => ClientMessage?.Invoke(message);
        protected void ErrorHandler(string message) => ClientError?.Invoke(message);

        public abstract int Timeout { get; set; }
        public abstract bool Connected { get; }
        public abstract void Close();
        public abstract bool Write(byte[] buffer, int offset, int size);
        public abstract int Read(byte[] buffer, int offset, int size);
        public abstract bool LowLevelWrite(byte[] buffer, int offset, int size);
        public abstract int LowLevelRead(byte[] buffer, int offset, int size);

        /// <summary>Reads what has already arrived; a transport that can't tell reports nothing.</summary>
        public virtual int ReadNonBlocking(byte[] buffer, int offset, int size) => 0;

        // Only a transport that can carry TLS (SecureIConnection) overrides these.
        public virtual bool InterfaceSupportSecure() => false;
        public virtual bool SetupSecondSecure() => false;
        public virtual bool IsSecure() => false;
        public virtual void RemoveSecure() { }
        public virtual SecurityState GoSecure(string serverName, bool IgnoreCertificateErrors, out X509Certificate cert)
        {
            cert = null;
            return SecurityState.NotSupported;
        }
    }

    /// <summary>
    /// A link over a pair of streams (for example the two ends of a process or pipe); TLS on it only
    /// when supportSecure. Closing it disposes the parent that owns the streams.
    /// </summary>
    internal class StreamConnection : SecureIConnection
    {
        private readonly IDisposable parent;
        private readonly bool supportSecure;
        private readonly Stream unsecure;

        public StreamConnection(Stream instream, Stream outstream, IDisposable parent, bool supportSecure)
        {
            this.parent = parent;
            this.supportSecure = supportSecure;
            unsecure = new DuplexStream(instream, outstream);
            ActiveStream = unsecure;
        }

        protected override Stream UnsecureStream => unsecure;
        protected override Stream ActiveStream { get; set; }
        public override bool InterfaceSupportSecure() => supportSecure;
        public override int Timeout { get; set; } = 5000;
        public override bool Connected => ActiveStream != null;

        public override void Close()
        {
            base.Close();
            parent?.Dispose();
        }

        public override int Read(byte[] buffer, int offset, int size)
        {
            if (ActiveStream == null) return -1;
            int read = 0, i = -1;
            while (read < size && i != 0)
            {
                i = ActiveStream.Read(buffer, offset + read, size - read);
                read += i;
            }
            return read;
        }

        public override bool Write(byte[] buffer, int offset, int size)
        {
            if (ActiveStream == null) return false;
            ActiveStream.Write(buffer, offset, size);
            ActiveStream.Flush();
            return true;
        }

        public override bool LowLevelWrite(byte[] buffer, int offset, int size) => Write(buffer, offset, size);
        public override int LowLevelRead(byte[] buffer, int offset, int size) => Read(buffer, offset, size);

        /// <summary>One stream that reads from one side and writes to the other, so TLS can run over both.</summary>
        private sealed class DuplexStream : Stream
        {
            private readonly Stream input, output;
            public DuplexStream(Stream input, Stream output) { this.input = input; this.output = output; }
            public override bool CanRead => true;
            public override bool CanWrite => true;
            public override bool CanSeek => false;
            public override bool CanTimeout => input.CanTimeout;
            public override int ReadTimeout { get => input.CanTimeout ? input.ReadTimeout : -1; set { if (input.CanTimeout) input.ReadTimeout = value; } }
            public override int Read(byte[] buffer, int offset, int count) => input.Read(buffer, offset, count);
            public override void Write(byte[] buffer, int offset, int count) => output.Write(buffer, offset, count);
            public override void Flush() => output.Flush();
            public override long Length => throw new NotSupportedException();
            public override long Position { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
            public override long Seek(long offset, SeekOrigin origin) => throw new NotSupportedException();
            public override void SetLength(long value) => throw new NotSupportedException();
            protected override void Dispose(bool disposing)
            {
                if (disposing) { input.Dispose(); output.Dispose(); }
                base.Dispose(disposing);
            }
        }
    }
}
