/*
 * Holds the state of one asynchronous binary-protocol request: its key/value pairs, an optional
 * timeout, a completion flag, a callback that takes this object, and an internal exception field.
 * Every value is set from outside through its properties.
 */
using System;
using System.Collections.Generic;
using System.Threading;




namespace Basler.Communication.BinaryProtocol
{
    public class BPAsyncResult : IAsyncResult
    {
        /// <summary>
        /// Starts unsignaled. As a manual-reset event, once set it stays signaled for every waiter
        /// until it is reset.
        /// </summary>
        private readonly WaitHandle _wh = new EventWaitHandle(false, EventResetMode.ManualReset);
        private bool _isCompleted;
        public delegate void AsyncCallBack(BPAsyncResult Result);
        private AsyncCallBack _callBack;
        private List<KeyValuePair> _kvps;
        private TimeSpan? _timeout;
        internal Exception ex;

        public BPAsyncResult()
            : base()
        {
           
        }

        #region IAsyncResult Implementation

        public object AsyncState
        {
            // A new object is returned on each call, so two reads are never the same reference.
            get { return new object(); }
        }

        public WaitHandle AsyncWaitHandle
        {
            get { return _wh; }
        }

        public bool CompletedSynchronously
        {
            get { return false; }
        }

        public bool IsCompleted
        {
            get { return _isCompleted; }
            set { _isCompleted = value; }
        }

        public List<KeyValuePair> KVPs
        {
            get { return _kvps; }
            set { _kvps = value; }
        }

        public TimeSpan? Timeout
        {
            get { return _timeout; }
            set { _timeout = value; }
        }

        #endregion

        public AsyncCallBack CallBack
        {
            get { return _callBack; }
            set { _callBack = value; }
        }
    }


}
