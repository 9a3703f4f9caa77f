/*
 * Defines two exception types: ConnectionException carries a Reason for a failed connection, and
 * CommunicationErrorException carries one or more error codes with matching KeyValuePair entries.
 */
using System;
using System.Collections.Generic;

namespace Basler.Communication.BinaryProtocol
{
    public class ConnectionException : GeneralException
    {
        private Reason reason;

        public Reason ExeceptionReason
        {
            get { return reason; }
        }

        /// <summary>
        /// SerialPortBaudrateMismatch is declared equal to Timeout, so the two names are one value
        /// and a handler cannot tell them apart by comparison.
        /// </summary>
        public enum Reason
        {
            ConnectionInUse,
            Unknown,
            Timeout,
            /// <summary>The name BaslerBESTCOMSCommunications gives a serial connect that times out (the device answers at another baud rate).</summary>
            SerialPortBaudrateMismatch = Timeout
        }

        public ConnectionException(Reason ExceptionReason)
        {
            this.reason = ExceptionReason;
        }

        public ConnectionException(Reason ExceptionReason, string message)
            : base(message)
        {
            this.reason = ExceptionReason;
        }

        public ConnectionException(Reason ExceptionReason, string message, System.Exception innerException)
            : base(message, innerException)
        {
            this.reason = ExceptionReason;
        }        
    }

    public class CommunicationErrorException : GeneralException
    {
        /// <summary>
        /// The array and list are stored as the caller passed them, not copied, so later changes by
        /// the caller show through.
        /// </summary>
        private Int32[] errorCodes;
        private List<KeyValuePair> kvps;
        /// <summary>
        /// Returns the first code, or -1 for an empty array; with codes {5, 7} it returns 5.
        /// </summary>
        public int ErrorCode
        {
            get
            {
                if (errorCodes.Length > 0)
                {
                    return errorCodes[0];
                }
                return -1;
            }
        }
        public Int32[] ErrorCodes
        {
            get { return errorCodes; }
        }
        public List<KeyValuePair> KVPs
        {
            get { return kvps; }
        }

        /// <summary>
        /// The single-code constructors wrap the code and pair in a one-element array and list, so
        /// ErrorCodes and KVPs have the same shape as in the multi-code form.
        /// </summary>
        public CommunicationErrorException(Int32 ErrorCode, KeyValuePair KVP)
        {
            this.errorCodes = new Int32[] { ErrorCode };
            this.kvps = new List<KeyValuePair>() { KVP };
        }

        /// <summary>
        /// The array must not be null, since ErrorCode reads its Length.
        /// </summary>
        public CommunicationErrorException(Int32[] ErrorCodes, List<KeyValuePair> KVPs)
        {
            this.errorCodes = ErrorCodes;
            this.kvps = KVPs;
        }

        public CommunicationErrorException(String message, Int32 ErrorCode, KeyValuePair KVP)
            : base(message)
        {
            this.errorCodes = new Int32[] { ErrorCode };
            this.kvps = new List<KeyValuePair>() { KVP };
        }

        public CommunicationErrorException(String message, Int32[] ErrorCodes, List<KeyValuePair> KVPs)
            : base(message)
        {
            this.errorCodes = ErrorCodes;
            this.kvps = KVPs;
        }
        
        public CommunicationErrorException(String message, System.Exception innerException, Int32 ErrorCode, KeyValuePair KVP)
            : base(message, innerException)
        {
            this.errorCodes = new Int32[] { ErrorCode };
            this.kvps = new List<KeyValuePair>() { KVP };
        }

        public CommunicationErrorException(String message, System.Exception innerException, Int32[] ErrorCodes, List<KeyValuePair> KVPs)
            : base(message, innerException)
        {
            this.errorCodes = ErrorCodes;
            this.kvps = KVPs;
        }
    }
}
