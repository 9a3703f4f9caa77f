// Stand-in for the DevExpress WinForms controls, built on Windows Forms: dock panels are
// Panels docked to the form's edge, with a caption, a close button and a splitter.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Utils;

namespace DevExpress.XtraBars.Docking
{
    public enum DockVisibility { Visible, Hidden, AutoHide }
    public enum DockingStyle { Float, Top, Bottom, Left, Right, Fill }

    public class DockPanelEventArgs : EventArgs
    {
        public DockPanelEventArgs(DockPanel panel) { Panel = panel; }
        public DockPanel Panel { get; }
    }

    public class VisibilityChangedEventArgs : DockPanelEventArgs
    {
        public VisibilityChangedEventArgs(DockPanel panel, DockVisibility visibility) : base(panel) { Visibility = visibility; }
        public DockVisibility Visibility { get; }
    }
    public delegate void VisibilityChangedEventHandler(object sender, VisibilityChangedEventArgs e);

    public class DockPanelOptions
    {
        public bool AllowDockBottom { get; set; } = true;
        public bool AllowDockFill { get; set; } = true;
        public bool AllowDockLeft { get; set; } = true;
        public bool AllowDockRight { get; set; } = true;
        public bool AllowDockTop { get; set; } = true;
    }

    /// <summary>The panel inside a dock panel that holds its controls.</summary>
    public class ControlContainer : Panel { }

    /// <summary>Panels that slide out from an edge; panels here never auto-hide, so none exists.</summary>
    public class AutoHideContainer : Panel
    {
        public int Count => Controls.Count;
    }

    public class DockPanel : Panel
    {
        const int CaptionHeight = 20;
        DockVisibility visibility = DockVisibility.Visible;
        internal DockManager Manager;
        internal Splitter Splitter;

        public DockPanel()
        {
            Padding = new Padding(2, CaptionHeight + 2, 2, 2);
        }

        public AppearanceObject Appearance { get; } = new AppearanceObject();
        /// <summary>
        /// None of the AllowDock options is checked, and a user cannot drag a panel to another side
        /// in this stub at all, unlike DevExpress, where a panel can be dragged to any side it
        /// allows.
        /// </summary>
        public DockPanelOptions Options { get; } = new DockPanelOptions();
        public bool FloatVertical { get; set; }
        public Guid ID { get; set; }
        public Size OriginalSize { get; set; }
        public AutoHideContainer ParentAutoHideContainer => null;

        public new DockingStyle Dock
        {
            get
            {
                switch (base.Dock)
                {
                    case DockStyle.Top: return DockingStyle.Top;
                    case DockStyle.Bottom: return DockingStyle.Bottom;
                    case DockStyle.Left: return DockingStyle.Left;
                    case DockStyle.Right: return DockingStyle.Right;
                    case DockStyle.Fill: return DockingStyle.Fill;
                    default: return DockingStyle.Float;
                }
            }
            set
            {
                // Float maps to DockStyle.None, so a floating panel stays inside its parent in
                // this stub, unlike DevExpress, which shows it in its own floating window.
                base.Dock = value == DockingStyle.Top ? DockStyle.Top : value == DockingStyle.Bottom ? DockStyle.Bottom
                    : value == DockingStyle.Left ? DockStyle.Left : value == DockingStyle.Right ? DockStyle.Right
                    : value == DockingStyle.Fill ? DockStyle.Fill : DockStyle.None;
                if (Splitter != null) Splitter.Dock = base.Dock;
            }
        }

        public DockVisibility Visibility
        {
            get { return visibility; }
            set
            {
                // AutoHide leaves the panel shown and docked as usual in this stub, unlike
                // DevExpress, which collapses it to a tab at the form's edge.
                base.Visible = value != DockVisibility.Hidden;
                if (Splitter != null) Splitter.Visible = base.Visible;
                if (visibility == value) return;
                visibility = value;
                Manager?.RaiseVisibilityChanged(this);
            }
        }

        public new void Show() { Visibility = DockVisibility.Visible; }
        public void HideImmediately() { Visibility = DockVisibility.Hidden; }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is ControlContainer) e.Control.Dock = DockStyle.Fill;
        }

        Rectangle CloseBox => new Rectangle(Width - CaptionHeight, 0, CaptionHeight, CaptionHeight);

        /// <summary>A click on the caption's x hides the panel.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button == MouseButtons.Left && CloseBox.Contains(e.Location)) HideImmediately();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var r = new Rectangle(0, 0, Width, CaptionHeight);
            e.Graphics.FillRectangle(SystemBrushes.ActiveCaption, r);
            TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(4, 0, Width - 28, CaptionHeight), SystemColors.ActiveCaptionText,
                TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
            TextRenderer.DrawText(e.Graphics, "x", Font, CloseBox, SystemColors.ActiveCaptionText, TextFormatFlags.VerticalCenter | TextFormatFlags.HorizontalCenter);
        }

        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
    }

    public class DockPanelCollection : List<DockPanel>
    {
        public DockPanel this[string name] => this.FirstOrDefault(p => p.Name == name);
    }

    /// <summary>Keeps the dock panels of a form and tells when one is shown or hidden.</summary>
    public class DockManager : Component, ISupportInitialize
    {
        public DockManager() { }
        public DockManager(IContainer container) { container?.Add(this); }
        public Control Form { get; set; }
        public BarManager MenuManager { get; set; }
        public DockPanelCollection RootPanels { get; } = new DockPanelCollection();
        public DockPanelCollection Panels => RootPanels;
        public List<string> TopZIndexControls { get; } = new List<string>();
        public event VisibilityChangedEventHandler VisibilityChanged;

        internal void RaiseVisibilityChanged(DockPanel p)
        {
            VisibilityChanged?.Invoke(this, new VisibilityChangedEventArgs(p, p.Visibility));
        }

        public void BeginInit() { }

        /// <summary>Gives each docked panel a splitter so that it can be resized.</summary>
        public void EndInit()
        {
            foreach (var p in RootPanels)
            {
                p.Manager = this;
                p.Appearance.ApplyTo(p);
                var parent = p.Parent ?? Form;
                if (parent == null || p.Splitter != null || p.Dock == DockingStyle.Float || p.Dock == DockingStyle.Fill) continue;
                p.Splitter = new Splitter { Dock = ((Control)p).Dock, MinSize = 30 };
                parent.Controls.Add(p.Splitter);
                parent.Controls.SetChildIndex(p.Splitter, parent.Controls.GetChildIndex(p));
            }
        }

        /// <summary>Applies the layout the file holds: for each Panel element, the panel of that
        /// Name takes its Dock, Width or Height and Visible.</summary>
        public void RestoreLayoutFromXml(string path)
        {
            // Only a plain format of Panel elements with Name, Dock, Width, Height and Visible
            // attributes is read here, unlike DevExpress, whose RestoreLayoutFromXml reads the
            // layout format its SaveLayoutToXml writes.
            foreach (var e in XDocument.Load(path).Root.Elements("Panel"))
            {
                var p = RootPanels[(string)e.Attribute("Name")];
                if (p == null) continue;
                p.Dock = (DockingStyle)Enum.Parse(typeof(DockingStyle), (string)e.Attribute("Dock"));
                if (e.Attribute("Width") != null) p.Width = (int)e.Attribute("Width");
                if (e.Attribute("Height") != null) p.Height = (int)e.Attribute("Height");
                p.Visibility = (bool)e.Attribute("Visible") ? DockVisibility.Visible : DockVisibility.Hidden;
            }
        }
    }
}
