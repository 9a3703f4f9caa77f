using System;
using System.Timers;
using Basler.TracerX;
using System.Collections.Generic;
using System.Threading;


namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// USB communication implementation overridding the SerialPort with the Framing offering a specific protocol
    /// overriding the basic USB protocol in order to garanty sending
    /// </summary>
    class USBFraming : IConnection
    {
        #region Variables and Constants
        /// <summary>
        /// Each data frame carries a 0/1 sequence bit, and the link acknowledges every frame, so a
        /// frame without an acknowledgement is retransmitted.
        /// </summary>
        protected static readonly Basler.TracerX.Logger log = Logger.GetLogger("Basler.Communication.BinaryProtocol.Framing");

        // Read timeout for serial communication.
        private int _timeout = 5000;
        private const int PORT_READ_TIMEOUT = 100;

        // Acknowledge timeout and max and retransmit count for resilent communication layer.
        private const int ACK_TIMEOUT = 1000;
        /// <summary>
        /// A frame is sent at most this many times, one second apart, before the link gives up and
        /// resets.
        /// </summary>
        private const int MAX_RETRANSMIT = 3;

        // Queues containing serial data received, and bytes read through layer.
        private readonly Queue<byte> _dataqueue = new Queue<byte>();
        private readonly Queue<byte> _readqueue = new Queue<byte>();

        // USB port used for the framed communication.
        private LibUsb port;

        // Handle events that indicate acknowledge or data received.
        private EventWaitHandle _writehandle = new EventWaitHandle(false, EventResetMode.ManualReset);
        private EventWaitHandle _readhandle = new EventWaitHandle(false, EventResetMode.ManualReset);

        // write and read synchronization lock.
        private object _writelock = new object();
        private object _readlock = new object();

        // sequence number for outgoing and incoming frames.
        private int _writeseq = 0;
        private int _readseq = 0;
        private int _retransmit_count = 0;

        private bool _esc = false;
        #endregion
        #region IConnection Implementation
        // Read timeout of the communication layer.
        public override int Timeout
        {
            get { return this._timeout; }
            set { this._timeout = value; }
        }

        // Connection state of communcation layer.
        public override bool Connected
        {
            get { return this.port != null && port.Connected; }
        }

        /// <summary>
        /// Connect to a provided camera in the Camera Class
        /// </summary>
        public void Connect()
        {
            // Close if already open.
            if (Connected)
                this.Close();

            this._dataqueue.Clear();

            // Open, configure, and initialize resilient comm layer.
            port = new LibUsb();
            port.Timeout = PORT_READ_TIMEOUT;
            port.DataReceived += SerialDataReceivedEventHandler;
            // Connecting sends a reset frame so both ends start again with sequence 0.
            port.Connect("17cd", false, false, false);
            this.WriteReset();
        }

        /// <summary>
        /// Closes the connection
        /// </summary>
        public override void Close()
        {
            // Close, uninitialize, and dispose of the resilient comm layer.
            if (port != null)
            {
                port.Close();
                port.DataReceived -= SerialDataReceivedEventHandler;
            }
            port = null;
        }

        /// <summary>
        /// Writes packets to USB: need to guarantee that the message is received
        /// </summary>
        public override bool Write(byte[] buffer, int offset, int size)
        {
            bool retval = false;

            // Construct write frame will avoid escape encoding the frame.
            byte[] writeframe;
            lock(_writelock)
            {
                if (ProtocolFramingMethods.FormatFrame(ProtocolFramingMethods.CopyBuffer(buffer, size, offset), out writeframe, this._writeseq, ProtocolFramingMethods.OptionTypes.DataFrame))
                {
                    this._readhandle.Reset();
                    // Write frame and wait for acknowledgement.
                    retval = WriteFrame(writeframe, false);
                    // The write sequence only toggles once the frame is acknowledged, so the retry
                    // after a failure reuses the same bit.
                    if (retval) this._writeseq = (this._writeseq == 0) ? 1 : 0;
                }
            }

            return retval;
        }

        #endregion
        #region Private Reading and Writing Implementations

        /// <summary>
        /// Write the frame, retry in case of transmission issue
        /// </summary>
        private bool WriteFrame(byte[] frame, bool isReset)
        {
            // Write a frame and wait for the acknowledge to this frame.
            do
            {
                this._writehandle.Reset();
                InternalWrite(frame, 0, frame.Length);
            }
            while ((this._retransmit_count++ < MAX_RETRANSMIT) && !(this._writehandle.WaitOne(ACK_TIMEOUT)));

            // Check whether writing was acknowledged.
            if (this._retransmit_count <= MAX_RETRANSMIT)
            {
                this._retransmit_count = 0;
                return true;
            }
            else
            {
                // A failed data frame triggers a reset. A failed reset does not trigger another
                // one, which prevents endless recursion.
                if (!isReset) WriteReset();
                return false;
            }
        }

        /// <summary>
        /// Write properly in the USB interface
        /// </summary>
        private void InternalWrite(byte[] buffer, int offset, int size)
        {
            // The lock serializes frame writes with acknowledgements sent from the receive
            // handler.
            lock (port)
            {
                port.Write(buffer, offset, size);
            }
        }

        /// <summary>
        /// Reset the sequence
        /// </summary>
        public void WriteReset()
        {
            // Construct reset frame without information.
            byte[] resetframe;
            // Both sequence bits return to 0, which matches the state the other side takes on
            // after a reset.
            this._writeseq = 0;
            this._readseq = 0;
            this._retransmit_count = 0;

            if (ProtocolFramingMethods.FormatFrame(null, out resetframe, this._writeseq, ProtocolFramingMethods.OptionTypes.Reset))
                WriteFrame(resetframe, true);
        }

        /// <summary>
        /// Read in the Read Queue
        /// </summary>
        public override int Read(byte[] buffer, int offset, int size)
        {
            // Waits until enough payload bytes are queued for the request. The timeout applies to
            // each wait, not to the whole read. The method returns -1 without taking any bytes if
            // the data never arrives.
            lock (_readlock)
            {
                bool retval = true;

                while ((this._dataqueue.Count < size) && (retval != false))
                {
                    retval = _readhandle.WaitOne(Timeout);
                    if (retval)
                        _readhandle.Reset();
                }

                if (this._dataqueue.Count < size)
                    return -1;

                lock (this._dataqueue)
                {
                    for (int i = 0; i < size; i++)
                        buffer[i + offset] = this._dataqueue.Dequeue();
                }

                return size;
            }
        }

        /// <summary>
        /// Event procedure to parses the frame and place data byte onto the data queue.
        /// </summary>
        private void SerialDataReceivedEventHandler()
        {
            try
            {
                while (port.DataAvailable)
                {
                    int databyte = this.port.ReadByte();
                    if (databyte >= 0)
                    {
                        // Append byte onto buffer and parse frame when end-of-frame character received.
                        if (ProtocolFramingMethods.IsEndOfFrame((byte)databyte, this._readqueue, ref _esc))
                        {
                            byte[] data, ack;
                            ProtocolFramingMethods.OptionTypes option;
                            byte sequence;

                            if (ProtocolFramingMethods.ParseFrame(this._readqueue.ToArray(), out data, out option, out sequence))
                            {
                                // Process frame based on the option type.
                                switch (option)
                                {
                                    case ProtocolFramingMethods.OptionTypes.DataFrame:
                                        // Acknowledge data frame and place data on the queue.
                                        if ((sequence == this._readseq) && (data != null))
                                        {
                                            this._readseq = (this._readseq == 0) ? 1 : 0;
                                            lock (this._dataqueue)
                                            {
                                                for (int i = 0; i < data.Length; i++)
                                                    this._dataqueue.Enqueue(data[i]);
                                            }
                                            this._readhandle.Set();
                                        }

                                        // Create ack frame.
                                        if (ProtocolFramingMethods.FormatFrame(null, out ack, sequence, ProtocolFramingMethods.OptionTypes.AckFrame))
                                            InternalWrite(ack, 0, ack.Length);
                                        break;
                                    case ProtocolFramingMethods.OptionTypes.AckFrame:
                                        // Process ack frame serial data.
                                        if (sequence == this._writeseq)
                                            this._writehandle.Set();
                                        break;
                                    default:
                                        break;
                                }
                            }
                            // The frame buffer is cleared after every end-of-frame, even when
                            // parsing fails, so the next frame starts empty.
                            this._readqueue.Clear();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                log.Error(e.Message);
            }
        }

        public override bool LowLevelWrite(byte[] buffer, int offset, int size)
        {
            return this.Write(buffer, offset, size);
        }

        public override int LowLevelRead(byte[] buffer, int offset, int size)
        {
            return this.Read(buffer, offset, size);
        }
        #endregion
    }
}
