// Stands in for SUUpdater of the maker's Basler.SparkleDotNET updater, whose update server can't be had.
// The update feed is an appcast file on this machine: RSS items each with
// <enclosure url="..." sparkle:version="1.2.3.4"/>. Its location comes first from the program's settings
// (appSettings key "SUFeedURL" in <program>.exe.config, relative to the program's folder), then from the
// user's own setting, which UpdateUserSettings shows and keeps (with "check automatically").
using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;

namespace Basler.SparkleDotNET
{
    public class SUUpdater
    {
        static readonly XNamespace Sparkle = "http://www.andymatuschak.org/xml-namespaces/sparkle";
        static SUUpdater shared;
        readonly SynchronizationContext ui = SynchronizationContext.Current;
        readonly string settingsFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
            Application.CompanyName, Application.ProductName, "UpdaterSettings.xml");

        /// <summary>Called (on the thread that created the updater) when a feed names a newer version.</summary>
        public Action IntUpdateFoundDelegate { get; set; }
        public string FeedLocation { get; set; } = ConfigurationManager.AppSettings["SUFeedURL"] ?? "";
        public bool AutomaticallyChecksForUpdates { get; set; } = true;

        /// <summary>The one updater; made on first use, when it starts an automatic check if the user allows it.</summary>
        public static SUUpdater SharedUpdater() { return shared ?? (shared = new SUUpdater()); }

        SUUpdater()
        {
            if (File.Exists(settingsFile))
            {
                var e = XElement.Load(settingsFile);
                FeedLocation = (string)e.Element("FeedLocation") ?? FeedLocation;
                AutomaticallyChecksForUpdates = (bool?)e.Element("AutomaticallyChecks") ?? true;
            }
            if (AutomaticallyChecksForUpdates && FeedLocation.Length > 0)
                ThreadPool.QueueUserWorkItem(_ =>
                {
                    try { if (NewerItem() != null) Post(() => IntUpdateFoundDelegate?.Invoke()); }
                    catch (Exception) { } // a background check that fails stays silent; CheckForUpdates tells why
                });
        }

        void Post(Action a) { if (ui != null) ui.Post(_ => a(), null); else a(); }

        static Version CurrentVersion => new Version(Application.ProductVersion);

        string FeedPath => Uri.TryCreate(FeedLocation, UriKind.Absolute, out Uri u) && u.IsFile ? u.LocalPath
            : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FeedLocation);

        /// <summary>The feed's newest item when it is newer than this program, else null.</summary>
        XElement NewerItem()
        {
            var newest = XDocument.Load(FeedPath).Descendants("enclosure")
                .OrderByDescending(e => new Version((string)e.Attribute(Sparkle + "version"))).FirstOrDefault();
            return newest != null && new Version((string)newest.Attribute(Sparkle + "version")) > CurrentVersion ? newest : null;
        }

        /// <summary>Checks the feed now and tells the user what it found.</summary>
        public void CheckForUpdates()
        {
            string title = Application.ProductName + " Updates";
            try
            {
                var item = NewerItem();
                if (item == null)
                {
                    MessageBox.Show(string.Format("{0} {1} is the newest version.", Application.ProductName, CurrentVersion), title,
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                MessageBox.Show(string.Format("{0} {1} is available; you have {2}.\n\n{3}\n\nDownload: {4}", Application.ProductName,
                    item.Attribute(Sparkle + "version").Value, CurrentVersion, (string)item.Parent.Element("title"), (string)item.Attribute("url")),
                    title, MessageBoxButtons.OK, MessageBoxIcon.Information);
                IntUpdateFoundDelegate?.Invoke();
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("The update feed \"{0}\" could not be read: {1}", FeedLocation, ex.Message), title,
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>Shows the feed location and the automatic check; OK keeps them for this user.</summary>
        public void UpdateUserSettings()
        {
            using (var form = new Form { Text = "Update Settings", FormBorderStyle = FormBorderStyle.FixedDialog, MaximizeBox = false,
                MinimizeBox = false, ShowInTaskbar = false, StartPosition = FormStartPosition.CenterParent, ClientSize = new System.Drawing.Size(420, 110) })
            {
                var feed = new TextBox { Text = FeedLocation, Left = 12, Top = 28, Width = 396 };
                var auto = new CheckBox { Text = "Check for updates automatically", Checked = AutomaticallyChecksForUpdates, Left = 12, Top = 56, Width = 300 };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 252, Top = 80 };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 333, Top = 80 };
                form.Controls.AddRange(new Control[] { new Label { Text = "Update feed (file):", Left = 12, Top = 9, Width = 300 }, feed, auto, ok, cancel });
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK) return;
                FeedLocation = feed.Text.Trim();
                AutomaticallyChecksForUpdates = auto.Checked;
                Directory.CreateDirectory(Path.GetDirectoryName(settingsFile));
                new XElement("UpdaterSettings", new XElement("FeedLocation", FeedLocation),
                    new XElement("AutomaticallyChecks", AutomaticallyChecksForUpdates)).Save(settingsFile);
            }
        }
    }
}
