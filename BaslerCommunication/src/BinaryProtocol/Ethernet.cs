/*
 * Carries bytes to and from a device over one TCP connection. The bytes travel either as a raw
 * stream or, when framing is chosen at connect time, wrapped in byte-stuffed frames that carry an
 * alternating sequence bit and are acknowledged. Connect or ConnectAndWait opens the socket and,
 * in framed mode, sends a Reset frame that clears both sequence bits and both queues. Write and
 * Read then go through ActiveStream, which the base class can swap for a TLS stream layered on the
 * socket stream, so framing sits above any encryption. ReadFrame serves reads, write
 * acknowledgements and the reset handshake, and decoded payload bytes it does not hand out stay
 * queued for the next read.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Net;
using System.Threading;


namespace Basler.Communication.BinaryProtocol
{
    internal class Ethernet : SecureIConnection
    {
        /// <summary>
        /// The stream all reads and writes use; it starts as the socket stream ns and the base
        /// class replaces it with a TLS wrapper through ActiveStream.
        /// </summary>
        private Stream _activeStream = null;
        private NetworkStream ns = null;
        private TcpClient client = null;
        /// <summary>
        /// Set by each connect call; when true, Write, Read and ReadNonBlocking all go through
        /// frames, and ReadFrame returns -1 at once when it is false.
        /// </summary>
        private bool useFrame = false;
        /// <summary>
        /// Milliseconds applied as ReadTimeout before each blocking read; the non-blocking paths
        /// use 1 ms instead.
        /// </summary>
        private int timeout = 5000;
        /// <summary>
        /// Raw bytes of the frame currently being received; cleared after every complete frame,
        /// whether it parsed or not.
        /// </summary>
        Queue<byte> _readqueue = new Queue<byte>();
        /// <summary>
        /// Decoded payload bytes from data frames that no caller has taken yet, including frames
        /// that arrived while waiting for an acknowledgement.
        /// </summary>
        Queue<byte> _dataqueue = new Queue<byte>();
        /// <summary>
        /// Byte-stuffing escape state kept between stream reads, so an escape byte at the end of
        /// one chunk still applies to the first byte of the next.
        /// </summary>
        private bool _esc = false;
        /// <summary>
        /// Toggles between 0 and 1 after each data frame sent; WriteReset sets it and _readseq back
        /// to 0.
        /// </summary>
        private int _writeseq = 0;
        private int _readseq = 0;
        /// <summary>
        /// Default receive buffer of 16 KiB (0x4000 bytes).
        /// </summary>
        private int readBufferSize = 0x4000;

        protected override Stream ActiveStream
        {
            get
            {
                return _activeStream;
            }

            set
            {
                _activeStream = value;
            }
        }

        protected override Stream UnsecureStream
        {
            get
            {
                return ns;
            }
        }

        /// <summary>
        /// Always true, so the base class's GoSecure may wrap this TCP stream in TLS.
        /// </summary>
        public override bool InterfaceSupportSecure()
        {
            return true;
        }

        /// <summary>
        /// Receive buffer size, which is assigned to TcpClient instance at connection.
        /// Note: This member can never be set smaller than 2 kB.
        /// </summary>
        public int ReadBufferSize
        {
            get { return readBufferSize; }
            // Clamps small values: 1000 becomes 2048 while 8192 is kept. An existing client gets
            // the new size at once; otherwise it is applied at the next connect.
            set { if (value < 2048) readBufferSize = 2048; else readBufferSize = value; if (client != null) client.ReceiveBufferSize = readBufferSize; }
        }

        public override int Timeout
        {

            get
            {
                return this.timeout;
            }
            set
            {
                this.timeout = value;
            }
        }

        /// <summary>
        /// Checks to see if connection is still available
        /// </summary>
        public override bool Connected
        {
            get
            {
                if (client == null)
                {
                    return false;
                }
                return client.Connected;
            }
        }

        /// <summary>
        /// Sets the buffer size first so the overload below applies it to the new TcpClient.
        /// </summary>
        public bool Connect(IPAddress Address, int Port, int ReceiveBufferSize, bool UseFrame = false)
        {
            this.ReadBufferSize = ReceiveBufferSize;
            return this.Connect(Address, Port, UseFrame);
        }

        public bool Connect(IPAddress Address, int Port, bool UseFrame = false)
        {
            // Closing first drops any previous socket and its TLS layers before client is
            // replaced.
            this.Close();

            //Enable byte stuffing
            useFrame = UseFrame;

            //Create TCPClient object to connect with the address and port that was given.
            client = new TcpClient();

            try
            {
                client.ReceiveBufferSize = ReadBufferSize;
                // The asynchronous connect lets the attempt be abandoned after 2 seconds; on
                // expiry the client is closed and false returned.
                IAsyncResult result = client.BeginConnect(Address, Port, null, null);
                if (result.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(2), false))
                {
                    client.EndConnect(result);

                    //Setup connection for immediate request processing.
                    client.NoDelay = true;
                    // From here the raw socket stream is both the unsecure and the active stream,
                    // until GoSecure layers TLS on top.
                    ns = client.GetStream();
                    this._activeStream = ns;
                    if (useFrame)
                    {
                        // Resets the frame sequence state on both ends and blocks until the device
                        // acknowledges or a read ends.
                        WriteReset();
                    }

                    Thread.Sleep(100);
                    // True only if the device has sent bytes within 100 ms of connecting; a
                    // connection that stays silent returns false even though it is open.
                    return ns.DataAvailable;
                }
                else
                {
                    client.Close();
                }
            }
            catch (Exception)
            {
                // Any failure, including one from EndConnect or the reset handshake, leaves client
                // null so Connected reports false.
                client = null;
                return false;
            }
            return false;
        }

        public bool ConnectAndWait(IPAddress Address, int Port, int ReceiveBufferSize,bool UseFrame = false)
        {
            this.ReadBufferSize = ReceiveBufferSize;
            return this.ConnectAndWait(Address, Port, UseFrame);
        }

        /// <summary>
        /// Same steps as Connect but with a blocking TcpClient.Connect, so the wait is not limited
        /// to 2 seconds.
        /// </summary>
        public bool ConnectAndWait(IPAddress Address, int Port, bool UseFrame = false)
        {
            this.Close();
            
            //Enable byte stuffing
            this.useFrame = UseFrame;

            //Create TCPClient object to connect with the address and port that was given.
            try
            {
                client = new TcpClient();
                client.ReceiveBufferSize = ReadBufferSize;
                client.Connect(Address, Port);    //GENTL work around
                ns = client.GetStream();
                this._activeStream = ns;

                if (useFrame)
                {
                    WriteReset();
                }

                //Wait for the connection to settle before doing anything
                Thread.Sleep(100);
                return ns.DataAvailable;
            }
            catch (Exception)
            {
                client = null;
                return false;
            }
        }


        /// <summary>
        /// Closes TCP connection
        /// </summary>
        public override void Close()
        {
            // The base closes the TLS layers and the active stream before the socket itself is
            // closed here.
            base.Close();

            if (client != null && client.Connected == true)
            {
                // shutdown connection
                if (this._activeStream != null)
                {
                    this._activeStream.Close();
                    this._activeStream = null;
                }
                this.client.Close();
                this.client = null;
            }
        }



        public override int Read(byte[] buffer, int offset, int size)
        {
            // -1 signals that there is no usable connection, as distinct from zero bytes read.
            if (client == null || client.Connected == false || this._activeStream == null)
            {
                return -1;
            }

            int bytesread = 0;

            try
            {
                int i = -1;
                if (useFrame)
                {
                    bytesread = this.ReadFrame(buffer, offset, size, false, false);
                }
                else
                {
                    // Unframed reads loop until size bytes have arrived; a Read returning 0 means
                    // the peer closed the stream and ends the loop with fewer bytes.
                    while (bytesread < size && i != 0)
                    {
                        _activeStream.ReadTimeout = Timeout;
                        i = this._activeStream.Read(buffer, offset + bytesread, size - bytesread);
                        bytesread += i;
                    }
                }
            }
            catch (System.IO.IOException e)
            {
                // Socket errors wrapped in IOException become ConnectionClosedException for lost
                // connections and TimeoutException for timed-out reads; anything else is rethrown
                // unchanged.
                if (e.InnerException is System.Net.Sockets.SocketException)
                {
                    System.Net.Sockets.SocketException ex = (System.Net.Sockets.SocketException)e.InnerException;
                    if (ex.SocketErrorCode == SocketError.NotConnected || ex.SocketErrorCode == SocketError.Shutdown || ex.SocketErrorCode == SocketError.Disconnecting || ex.SocketErrorCode == SocketError.ConnectionAborted)
                    {
                        throw new ConnectionClosedException("Ethernet Connection Closed", ex);
                    }
                    if (ex.SocketErrorCode == SocketError.TimedOut)
                    {
                        throw new System.TimeoutException("Timeout in Ethernet Read", ex);
                    }

                    //otherwise rethrow exception
                    throw;
                }

                //no inner rethrow
                throw;
            }
            return bytesread;
        }

        public override int ReadNonBlocking(byte[] buffer, int offset, int size)
        {
            int bytesread = 0;
            if (client == null || client.Connected == false || _activeStream == null)
            {
                return -1;
            }
            try
            {
                if (useFrame)
                {
                    // Succeeds only if size decoded bytes are queued after one short read;
                    // otherwise ReadFrame returns -1 and the bytes stay queued.
                    bytesread = this.ReadFrame(buffer, offset, size, false, true);
                }
                else
                {
                    // A 1 ms timeout makes the read return almost at once; an exception from it is
                    // swallowed below, leaving 0 as the result.
                    _activeStream.ReadTimeout = 1;
                    int i = this._activeStream.Read(buffer, offset, size);
                    if (i > 0)
                    {
                        bytesread = i;
                    }
                }
            }
            catch (Exception)
            {
            }
            return bytesread;
        }

        public override bool Write(byte[] buffer, int offset, int size)
        {
            if (client == null || this._activeStream == null)
            {
                return false;
            }

            if (client.Connected == false)
            {
                return false;
            }

            if (useFrame)
            {
                byte[] frame;
                // Frames a copy of the requested range with the current sequence bit; the bit is
                // toggled only after the frame has been written.
                if (ProtocolFramingMethods.FormatFrame(ProtocolFramingMethods.CopyBuffer(buffer, size, offset), out frame, _writeseq, ProtocolFramingMethods.OptionTypes.DataFrame))
                {
                    this._activeStream.Write(frame, 0, frame.Length);
                    _writeseq ^= 1;

                    //Read ack.
                    byte[] b = new byte[256];
                    // Waits for an acknowledgement frame; data frames arriving first are queued
                    // for later reads. Write returns true whatever this wait yields.
                    ReadFrame(b, 0, 256, true);
                }
            }
            else
            {
                this._activeStream.Write(buffer, offset, size);
            }
            return true;
        }

        public override bool LowLevelWrite(byte[] buffer, int offset, int size)
        {
            // Forwards to Write, so framing still applies when enabled; LowLevelRead likewise
            // forwards to Read.
            return Write(buffer, offset, size);
        }

        public override int LowLevelRead(byte[] buffer, int offset, int size)
        {
            return Read(buffer, offset, size);
        }

        /// <summary>
        /// Data frames have their payload queued and are acknowledged with the sequence they
        /// carried, ack frames set ackcheck, and other frame types are ignored. It then hands out
        /// exactly size bytes from the front of _dataqueue, or returns -1 if fewer are queued.
        /// </summary>
        private int ReadFrame(byte[] data, int offset, int size, bool isAck = false, bool isNonblocking = false)
        {
            if (!useFrame)
                return -1; //error

            bool ackcheck = false;

            Byte seq = 0xFF;
            int i = -1;
            int readsize;
            // Stuffing can enlarge data, so small requests read up to half as much again: size 100
            // reads chunks of 150 bytes, size 1000 or more reads chunks of exactly size.
            if (size < 1000)
            {
                readsize = size * 3 / 2; //handle bytestuffing
            }
            else
            {
                readsize = size;
            }
            ProtocolFramingMethods.OptionTypes optype;
            byte[] readbuff = new byte[readsize];
            // Bytes already queued from earlier frames count toward size, so this loop may not
            // read at all.
            while (_dataqueue.Count < size)
            {
                if (isNonblocking)
                {
                    this._activeStream.ReadTimeout = 1;
                }
                else
                {
                    _activeStream.ReadTimeout = Timeout;
                }
                i = this._activeStream.Read(readbuff, 0, readsize);
                if (i <= 0)
                {
                    break; //timeout on read
                }

                for (int j = 0; j < i; j++)
                {
                    // Each byte goes to IsEndOfFrame with _readqueue and the escape state; once it
                    // reports a frame end, the gathered bytes are parsed as one frame, which may
                    // have spanned several chunks.
                    if (ProtocolFramingMethods.IsEndOfFrame(readbuff[j], _readqueue, ref _esc))
                    {
                        byte[] databytes;
                        if (ProtocolFramingMethods.ParseFrame(_readqueue.ToArray(), out databytes, out optype, out seq))
                        {
                            switch (optype)
                            {
                                case ProtocolFramingMethods.OptionTypes.DataFrame:
                                    //protect against duplicate data frames
                                    if (databytes != null)
                                    {
                                        //successful read. (only on new packets)
                                        this._readseq ^= 1; //toggle

                                        for (int k = 0; k < databytes.Length; k++)
                                        {
                                            _dataqueue.Enqueue(databytes[k]);
                                        }
                                    }

                                    //send ack.
                                    byte[] framedata;
                                    // The acknowledgement echoes the sequence of the received
                                    // frame and is sent even when no payload was queued.
                                    if (ProtocolFramingMethods.FormatFrame(null, out framedata, seq, ProtocolFramingMethods.OptionTypes.AckFrame))
                                    {
                                        this._activeStream.Write(framedata, 0, framedata.Length);
                                    }
                                    break;

                                case ProtocolFramingMethods.OptionTypes.AckFrame:
                                    ackcheck = true;
                                    break;
                                default: //ignore
                                    break;
                            }
                        }
                        // Cleared whether or not parsing succeeded, so a bad frame is dropped and
                        // the next frame starts fresh.
                        _readqueue.Clear();
                    }
                }
                //return if we are doing a write frame check.
                if (isAck)
                {
                    // In acknowledgement mode the method returns 0 as soon as a chunk contained an
                    // ack frame, handing out no data.
                    if (ackcheck)
                        return 0;
                }
                //return only if we're doing a non blocking read, otherwise loop around to try to specified size.
                if (isNonblocking)
                    break;
            }
            // With 300 bytes queued and size 256, 256 go into data at offset and 44 stay for the
            // next call; with only 200 queued nothing is removed and -1 is returned.
            if (_dataqueue.Count >= size)
            {
                i = size;
                for (int k = 0; k < size; k++)
                {
                    data[k + offset] = _dataqueue.Dequeue();
                }
            }
            else
            {
                i = -1; //error
            }
            return i;
        }

        private void WriteReset()
        {
            if (!useFrame)
                return;

            // Both ends restart from sequence 0, and any half-received frame or unread payload is
            // dropped before the Reset frame goes out.
            _writeseq = 0;
            _readseq = 0;
            _readqueue.Clear();
            _dataqueue.Clear();

            byte[] outframe;
            if (ProtocolFramingMethods.FormatFrame(null, out outframe, _writeseq, ProtocolFramingMethods.OptionTypes.Reset))
            {
                this._activeStream.Write(outframe, 0, outframe.Length);

                //read acknowledge.
                byte[] data = new byte[256];
                // Waits for the device's acknowledgement the same way Write does.
                ReadFrame(data, 0, 256, true);
            }
        }
    }
}
