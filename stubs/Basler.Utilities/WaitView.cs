// Stands in for WaitView of the maker's Basler.Utilities library: a small window with a message and a
// progress bar that runs the given work on a worker thread while it is shown, and closes when the
// work calls its CloseFormDelegate.
using System;
using System.Threading;
using System.Windows.Forms;

namespace Basler.Utilities
{
    public class WaitView : Form, IStatusView
    {
        public delegate void CloseFormDelegate();
        public delegate void StartProcessDelegate(CloseFormDelegate closeForm, IStatusView view, object state);

        private const string EMPTY = "*EMPTY*";
        private readonly Label message = new Label { Dock = DockStyle.Fill, TextAlign = System.Drawing.ContentAlignment.MiddleCenter };
        private readonly ProgressBar progress = new ProgressBar { Dock = DockStyle.Bottom, Height = 22 };
        private StartProcessDelegate startProcess;
        private object state;
        private bool started;

        public WaitView() : this(null) { }

        public WaitView(Form owner)
        {
            Owner = owner;
            StartPosition = owner == null ? FormStartPosition.CenterScreen : FormStartPosition.CenterParent;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new System.Drawing.Size(380, 110);
            Padding = new Padding(12);
            Controls.Add(message);
            Controls.Add(progress);
        }

        /// <summary>"*EMPTY*" leaves the title (the product name) or the detail out. Without showProgress the
        /// bar only shows that work goes on. startProcess (may be Nothing) runs once the view is shown.</summary>
        public void Initialize(string title, string text, string detail, bool showProgress, int maximum, int step, bool topMost,
            StartProcessDelegate startProcess, object state, bool showCloseBox)
        {
            Text = title == EMPTY ? Application.ProductName : title;
            message.Text = detail == EMPTY ? text : text + Environment.NewLine + detail;
            progress.Style = showProgress ? ProgressBarStyle.Continuous : ProgressBarStyle.Marquee;
            progress.Maximum = Math.Max(maximum, 0);
            progress.Step = step;
            TopMost = topMost;
            ControlBox = showCloseBox;
            this.startProcess = startProcess;
            this.state = state;
        }

        /// <summary>Shows the view without waiting for it to close.</summary>
        public void ShowView()
        {
            Show();
            Refresh();
            Start();
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            Start();
        }

        private void Start()
        {
            if (started || startProcess == null) return;
            started = true;
            new Thread(() => startProcess(CloseView, this, state)) { IsBackground = true }.Start();
        }

        private void CloseView() => OnUiThread(Close);

        public void SetProgressValue(int value) => OnUiThread(() => progress.Value = Math.Min(Math.Max(value, progress.Minimum), progress.Maximum));

        /// <summary>Moves the bar on by step (the step given to Initialize when below 1), starting again past the end.</summary>
        public void PerformProgressStep(int step)
        {
            OnUiThread(() =>
            {
                int next = progress.Value + (step < 1 ? progress.Step : step);
                progress.Value = next > progress.Maximum ? progress.Minimum : next;
            });
        }

        private void OnUiThread(Action action)
        {
            if (IsDisposed) return;
            if (InvokeRequired) BeginInvoke(action);
            else action();
        }
    }
}
