// Stands in for AboutView of the maker's Basler.Utilities library: the Help > About dialog with the
// product, the company, a link to its website and the build information (component versions).
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Basler.Utilities
{
    public class AboutView : Form
    {
        public class CompanyWebsiteInformation { public string DisplayDescription { get; set; } public string Url { get; set; } }
        public class CompanyInformation
        {
            public string Name { get; set; } public string Address { get; set; } public string Phone { get; set; }
            public string Fax { get; set; } public CompanyWebsiteInformation WebsiteInfo { get; set; }
        }
        public class ProductInformation
        {
            public string Name { get; set; } public string Description { get; set; }
            public string CopyrightYears { get; set; } public string CatalogNumber { get; set; }
        }
        /// <summary>Basic and detailed build text, each with short and with full versions.</summary>
        public class BuildInformation
        {
            public bool AllowDetailedInfo { get; set; } public bool HideFullVersions { get; set; }
            public string BasicInfo { get; set; } public string BasicInfoFullVersions { get; set; }
            public string DetailedInfo { get; set; } public string DetailedInfoFullVersions { get; set; }
        }

        readonly bool inDevMode;
        readonly PictureBox logo = new PictureBox { Left = 12, Top = 12, Size = new Size(100, 75), SizeMode = PictureBoxSizeMode.Zoom };
        readonly Label product = new Label { Left = 124, Top = 12, Size = new Size(360, 110) };
        readonly Label company = new Label { Left = 124, Top = 126, Size = new Size(360, 80) };
        readonly LinkLabel website = new LinkLabel { Left = 124, Top = 208, Size = new Size(360, 18) };
        readonly TextBox build = new TextBox { Left = 12, Top = 234, Size = new Size(472, 150), Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, WordWrap = false };
        readonly CheckBox details = new CheckBox { Left = 12, Top = 394, Width = 140, Text = "Detailed information" };
        readonly CheckBox fullVersions = new CheckBox { Left = 160, Top = 394, Width = 140, Text = "Full versions" };
        BuildInformation buildInfo;

        public AboutView(bool inDevMode)
        {
            this.inDevMode = inDevMode;
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 409, Top = 392 };
            ClientSize = new Size(496, 424);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            AcceptButton = CancelButton = ok;
            Controls.AddRange(new Control[] { logo, product, company, website, build, details, fullVersions, ok });
            details.CheckedChanged += (s, e) => ShowBuild();
            fullVersions.CheckedChanged += (s, e) => ShowBuild();
            website.LinkClicked += (s, e) => { try { Process.Start(website.Tag as string); } catch (Exception) { } };
        }

        public void Initialize(CompanyInformation companyInfo, ProductInformation productInfo, BuildInformation buildInfo, string title, Image image)
        {
            Text = title;
            logo.Image = image;
            product.Text = string.Format("{0}\n\n{1}\n\nCopyright © {2}, {3}\nCatalog number {4}", productInfo.Name,
                productInfo.Description, productInfo.CopyrightYears, companyInfo.Name, productInfo.CatalogNumber);
            company.Text = string.Format("{0}\n{1}\nPhone {2}\nFax {3}", companyInfo.Name, companyInfo.Address, companyInfo.Phone, companyInfo.Fax);
            website.Text = companyInfo.WebsiteInfo?.DisplayDescription;
            website.Tag = companyInfo.WebsiteInfo?.Url;
            this.buildInfo = buildInfo;
            details.Visible = buildInfo.AllowDetailedInfo;
            // Full versions are offered when they are not hidden, and always in development mode.
            fullVersions.Visible = inDevMode || !buildInfo.HideFullVersions;
            ShowBuild();
        }

        void ShowBuild()
        {
            bool full = fullVersions.Visible && fullVersions.Checked;
            string text = full ? buildInfo.BasicInfoFullVersions : buildInfo.BasicInfo;
            if (details.Visible && details.Checked) text += full ? buildInfo.DetailedInfoFullVersions : buildInfo.DetailedInfo;
            build.Text = (text ?? "").Replace("\r\n", "\n").Replace("\n", Environment.NewLine);
        }
    }
}
