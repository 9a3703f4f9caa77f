using System;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>Base of the protocol's exceptions.</summary>
    public class GeneralException : Exception
    {
        public GeneralException() { }
        public GeneralException(string message) : base(message) { }
        public GeneralException(string message, Exception innerException) : base(message, innerException) { }
    }

    /// <summary>The link to the device was closed while a request was under way.</summary>
    public class ConnectionClosedException : GeneralException
    {
        public ConnectionClosedException() : base("Connection closed") { }
        public ConnectionClosedException(string message, Exception innerException) : base(message, innerException) { }
    }

    /// <summary>The device does not support the command asked of it.</summary>
    public class CommandNotSupportedException : GeneralException
    {
        public CommandNotSupportedException(string message) : base(message) { }
    }
}
