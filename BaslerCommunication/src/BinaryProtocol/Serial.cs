using System;
using System.IO.Ports;

namespace Basler.Communication.BinaryProtocol
{
    class Serial : IConnection
    {

        // MAX timeout if not connected, default to a high value so we won't send multiple commands at the same time
        private const int MAX_READ_TIMEOUT = 45000;

        internal SerialPort port;

        public override int Timeout
        {
            get
            {
                if (port != null)
                {
                    return port.ReadTimeout;
                }
                // -1 means no port is open; setting the timeout before Connect is ignored.
                return -1;
            }
            set
            {
                if (port != null)
                {
                    port.ReadTimeout = value;
                    port.WriteTimeout = value;
                }
            }
        }
        public override bool Connected
        {
            get
            {
                return port != null && port.IsOpen;
            }
        }

        public bool DataAvailable
        {
            get
            {
                return port != null && port.BytesToRead > 0;
            }
        }

        public int AvailableDataAmount
        {
            get
            {
                if (port != null)
                {
                    return port.BytesToRead;
                }
                return 0;
            }
        }


        public void Connect(string portName, int baudRate, Parity parity, int dataBits, StopBits stopBits, bool handShaking, Handshake handShakeType = Handshake.RequestToSend)
        {
            if (Connected)
            {
                Close();
            }

            port = new SerialPort(portName, baudRate, parity, dataBits, stopBits);
            if (handShaking)
            {
                // RTS is raised only when handshaking is requested; without it the line stays at
                // the SerialPort default.
                port.Handshake = handShakeType;

                // in case we uses this for an even smarter com port with hardware hand shaking RTS
                port.RtsEnable = true;
            }
            // Write timeout is left at the SerialPort default here; only a later Timeout set
            // changes both.
            port.ReadTimeout = MAX_READ_TIMEOUT;
            try
            {
                port.Open();
            }
            catch (UnauthorizedAccessException ex)
            {
                // This could be raised if the port is active in debug or launch and debug with GC turned on.
                // Really it's an attempt to access a resource the app doesn't have right now, but who else has 
                // it?
                throw new ConnectionException( ConnectionException.Reason.ConnectionInUse, "Could not open Framing Port " + portName, ex );


            }
     
            // Clears bytes left over from before the open so the first read starts on a fresh
            // reply.
            port.DiscardInBuffer();
            port.DiscardOutBuffer();
        }





        public override void Close()
        {

            if (port != null)
            {
                port.Close();
            }
            // Nulled even if Close throws nothing, so Connected and Read see the closed state at
            // once.
            port = null;
        }

        public override bool Write(byte[] buffer, int offset, int size)
        {
            if (port != null)
            {
                port.Write(buffer, offset, size);
            }

            // Reports success even when there is no port and nothing was written.
            return true;
        }
        public override int Read(byte[] buffer, int offset, int size)
        {
            int totalRead = 0;
            if (port != null)
            {
                while (totalRead < size)
                {
                    // Loops because SerialPort.Read may return fewer bytes than asked; an empty
                    // line ends the loop only through the read timeout exception.
                    totalRead += port.Read(buffer, totalRead + offset, size - totalRead);
                }
                return totalRead;        // should throw TimeoutException, if read timeout specified
            }
            // -1 means the port was never opened or has been closed, not a timeout.
            return -1;
                
        }


        public override bool LowLevelWrite(byte[] buffer, int offset, int size)
        {
            return Write(buffer, offset, size);
        }

        public override int LowLevelRead(byte[] buffer, int offset, int size)
        {
            return Read(buffer, offset, size);
        }
    }
}
