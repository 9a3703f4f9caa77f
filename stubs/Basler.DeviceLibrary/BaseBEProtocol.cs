// Stands in for BaseBEProtocol of the maker's Basler.DeviceLibrary: the key/value request layer over a
// device connection. Reads and edits of keys and file transfers go through the connection's
// IConnection.ExecuteRequest; device error codes are named by the program's GetErrorCode; a request the
// device refuses for want of access (codes 6 and 25) prompts for a log-on and is sent again.
using System.Windows.Forms;
using Basler.BESTCOMS.Communications;
using Basler.Utilities;

namespace Basler.DeviceLibrary
{
    public delegate void RequestLogOnEventHandler(string password, string userName, ref DialogResult result, ContainerControl owner, ref bool logOnState);

    public abstract class BaseBEProtocol
    {
        const int AccessError = 6, MustLogin = 25;

        /// <summary>Options of an edit; the program passes all False for a plain edit and the defaults for its save.
        /// This stand-in keeps them; none changes how the request is sent.</summary>
        public class RequestSaveArgs
        {
            public RequestSaveArgs() { }
            public RequestSaveArgs(bool promptForSave, bool saveAfterEdit, bool showSaveResult, bool reloadAfterSave)
            {
                PromptForSave = promptForSave; SaveAfterEdit = saveAfterEdit; ShowSaveResult = showSaveResult; ReloadAfterSave = reloadAfterSave;
            }
            public bool PromptForSave { get; }
            public bool SaveAfterEdit { get; }
            public bool ShowSaveResult { get; }
            public bool ReloadAfterSave { get; }
        }

        protected ICommunications Communications { get; private set; }

        public event RequestLogOnEventHandler RequestLogOn;

        /// <summary>Asks the user to log on; true when the log-on succeeded.</summary>
        public abstract bool PromptForLogOn(ContainerControl owner, RequestEventArgs e, string promptText = "*EMPTY*");
        public abstract ErrorCodeCollection.ErrorCode GetErrorCode(int errorCodeValue);
        public abstract string GetSettingName(string key);
        /// <summary>Called with the values a device has accepted.</summary>
        public abstract void SaveDataToMemory(SendDataEventArgs.DeviceData[] data);

        public void Initialize(ICommunications comm) { Communications = comm; }

        public bool RequestReadKey(RequestEventArgs e, bool bypassSecurity, bool showTxEvents)
        {
            return Execute(e, CommandPacket.Commands.Read, bypassSecurity, showTxEvents, null, null);
        }

        public bool RequestEditKey(RequestEventArgs e, RequestSaveArgs saveArgs, bool bypassSecurity, bool showTxEvents, ContainerControl owner)
        {
            bool ok = Execute(e, CommandPacket.Commands.Edit, bypassSecurity, showTxEvents, owner, null);
            if (ok) SaveDataToMemory(e.Request.KVPairs);
            return ok;
        }

        /// <summary>Writes data to the device's file key, behind waitView when one is given.</summary>
        public bool SendFile(RequestEventArgs e, string key, byte[] data, bool bypassSecurity, int maxTxLimit, string title, string message,
            WaitView waitView, Form owner, bool showTxEvents, bool closeWaitView)
        {
            var deviceData = new SendDataEventArgs.DeviceData(data, key, default(DeviceDataType)) { DataIsByteArray = true };
            e.Request = new RequestParameters("SendFile", deviceData);
            return Transfer(e, CommandPacket.Commands.Edit, bypassSecurity, showTxEvents, title == "*EMPTY*" ? "Sending File" : title,
                message == "*EMPTY*" ? "Sending file to the device..." : message, waitView, owner);
        }

        /// <summary>Reads the device's file key into data, behind waitView when one is given.</summary>
        public bool ReadFile(RequestEventArgs e, string key, ref byte[] data, bool bypassSecurity, int maxTxLimit, string title, string message,
            WaitView waitView, Form owner, bool showTxEvents)
        {
            var deviceData = new SendDataEventArgs.DeviceData(new byte[0], key, default(DeviceDataType)) { DataIsByteArray = true };
            e.Request = new RequestParameters("ReadFile", deviceData);
            bool ok = Transfer(e, CommandPacket.Commands.Read, bypassSecurity, showTxEvents, title == "*EMPTY*" ? "Reading File" : title,
                message == "*EMPTY*" ? "Reading file from the device..." : message, waitView, owner);
            if (ok) data = deviceData.Buffer;
            return ok;
        }

        bool Transfer(RequestEventArgs e, CommandPacket.Commands command, bool bypassSecurity, bool showTxEvents, string title, string message,
            WaitView waitView, Form owner)
        {
            if (waitView == null) return Execute(e, command, bypassSecurity, showTxEvents, owner, null);
            bool ok = false;
            waitView.Initialize(title, message, "*EMPTY*", false, 100, 1, true, (close, view, state) =>
            {
                try { ok = Execute(e, command, bypassSecurity, showTxEvents, null, view); }
                finally { close(); }
            }, null, false);
            waitView.ShowDialog(owner);
            return ok;
        }

        /// <summary>Sends e.Request; on a device error its codes go to e.Diagnostics. True when the device answered without error.</summary>
        bool Execute(RequestEventArgs e, CommandPacket.Commands command, bool bypassSecurity, bool showTxEvents, ContainerControl owner, IStatusView view)
        {
            var request = e.Request;
            request.Command = command;
            request.ShowTxEvent = showTxEvents;
            while (true)
            {
                e.Diagnostics.DeviceErrorCodes.Clear();
                IConnection.ResponseParameters response = Communications.Connection.ExecuteRequest(request, view);
                if (response.ResponseCode != 0)
                    e.Diagnostics.DeviceErrorCodes.Add(GetErrorCode(response.ResponseCode));
                if (!response.ResponseHadError) return true;
                bool refused = response.ResponseCode == AccessError || response.ResponseCode == MustLogin;
                if (bypassSecurity || !refused || !PromptForLogOn(owner, e) || e.Cancelled) return false;
            }
        }
    }
}
