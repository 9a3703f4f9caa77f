// Stands in for RequestEventArgs and ErrorCodeCollection of the maker's Basler.DeviceLibrary: one
// request to a device with what came back: cancelled or not, and the device's error codes.
using System;
using System.Collections.Generic;
using Basler.BESTCOMS.Communications;

namespace Basler.DeviceLibrary
{
    public class ErrorCodeCollection : List<ErrorCodeCollection.ErrorCode>
    {
        public class ErrorCode
        {
            public int Code { get; set; }
            public string Name { get; set; }
            public string Description { get; set; }
        }
    }

    public class RequestEventArgs : EventArgs
    {
        public RequestEventArgs(RequestParameters request, bool showTxEvents, string deviceDescription)
        {
            Request = request;
            ShowTxEvents = showTxEvents;
            DeviceDescription = deviceDescription;
        }

        public RequestParameters Request { get; set; }
        public bool ShowTxEvents { get; }
        public string DeviceDescription { get; }
        public bool Cancelled { get; set; }
        public RequestDiagnostics Diagnostics { get; } = new RequestDiagnostics();

        public class RequestDiagnostics
        {
            public ErrorCodeCollection DeviceErrorCodes { get; } = new ErrorCodeCollection();
            public int DeviceErrorCount => DeviceErrorCodes.Count;
        }
    }
}
