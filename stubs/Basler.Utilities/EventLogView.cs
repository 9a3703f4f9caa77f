// Stands in for EventLogView of the maker's Basler.Utilities library: a window that shows the program's
// log file (Basler.TracerX's default log file), newest lines last, with Refresh.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Basler.TracerX;

namespace Basler.Utilities
{
    public class EventLogView : Form
    {
        readonly TextBox log = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both,
            WordWrap = false, Font = new Font(FontFamily.GenericMonospace, 9f) };

        public EventLogView()
        {
            Text = "Event Log";
            var refresh = new Button { Text = "Refresh", Dock = DockStyle.Bottom };
            refresh.Click += (s, e) => ShowLog();
            Controls.Add(log);
            Controls.Add(refresh);
            Load += (s, e) => ShowLog();
        }

        void ShowLog()
        {
            string path = Logger.DefaultBinaryFile.FullPath;
            try
            {
                using (var reader = new StreamReader(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite | FileShare.Delete)))
                    log.Text = reader.ReadToEnd().Replace("\r\n", "\n").Replace("\n", Environment.NewLine);
            }
            catch (IOException ex) { log.Text = "The log file " + path + " could not be read: " + ex.Message; }
            log.SelectionStart = log.TextLength;
            log.ScrollToCaret();
        }
    }
}
