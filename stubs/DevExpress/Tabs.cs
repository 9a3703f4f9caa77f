// Stand-in for the DevExpress WinForms controls, built on Windows Forms: tab controls are
// TabControls; a page that is not visible is taken out of its control until shown again.
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraTab
{
    public class XtraTabControl : TabControl, ISupportInitialize
    {
        public XtraTabPage SelectedTabPage { get { return SelectedTab as XtraTabPage; } set { SelectedTab = value; } }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class XtraTabPage : TabPage
    {
        TabControl owner;
        int index;
        bool visible = true;
        public bool PageVisible
        {
            get { return visible; }
            set
            {
                if (visible == value) return;
                visible = value;
                if (!value && Parent is TabControl t)
                {
                    owner = t; index = t.TabPages.IndexOf(this);
                    t.TabPages.Remove(this);
                }
                else if (value && owner != null && !owner.TabPages.Contains(this))
                    owner.TabPages.Insert(System.Math.Min(index, owner.TabPages.Count), this);
            }
        }
    }
}
