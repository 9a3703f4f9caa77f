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

        // Mono's drag and drop gives a key state of 0; it is made from the keys and mouse buttons held, as Windows gives it.
        protected override void OnDragEnter(DragEventArgs e) { var a = WithKeyState(e); base.OnDragEnter(a); e.Effect = a.Effect; }
        protected override void OnDragOver(DragEventArgs e) { var a = WithKeyState(e); base.OnDragOver(a); e.Effect = a.Effect; }
        protected override void OnDragDrop(DragEventArgs e) { base.OnDragDrop(WithKeyState(e)); }
        static DragEventArgs WithKeyState(DragEventArgs e)
        {
            if (e.KeyState != 0) return e;
            Keys k = ModifierKeys; MouseButtons m = MouseButtons;
            int state = (m.HasFlag(MouseButtons.Left) ? 1 : 0) | (m.HasFlag(MouseButtons.Right) ? 2 : 0) | (k.HasFlag(Keys.Shift) ? 4 : 0)
                | (k.HasFlag(Keys.Control) ? 8 : 0) | (m.HasFlag(MouseButtons.Middle) ? 16 : 0) | (k.HasFlag(Keys.Alt) ? 32 : 0);
            return new DragEventArgs(e.Data, state, e.X, e.Y, e.AllowedEffect, e.Effect);
        }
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
