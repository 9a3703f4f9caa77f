// Stand-in for the DevExpress WinForms controls, built on Windows Forms: a LayoutControl is
// a Panel whose item controls keep the places the designer gave them; it adds the item
// captions as Labels, bordered groups as GroupBoxes and tabbed groups as a TabControl.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.XtraLayout.Utils
{
    public enum LayoutVisibility { Always, Never, OnlyInCustomization, OnlyInRuntime }

    public struct Padding
    {
        public Padding(int left, int right, int top, int bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
        public int Left, Right, Top, Bottom;
    }
}

namespace DevExpress.XtraLayout.Converter
{
    public class LayoutConverter : Component
    {
        public LayoutConverter() { }
        public LayoutConverter(IContainer container) { container?.Add(this); }
    }
}

namespace DevExpress.XtraLayout
{
    public enum SizeConstraintsType { Default, SupportHorzAlignment, Custom }

    public abstract class BaseLayoutItem : Component, ISupportInitialize
    {
        LayoutVisibility visibility;
        internal LayoutControlGroup Group;
        public string Name { get; set; }
        /// <summary>
        /// Setting Text after EndInit reaches only an item's caption label; group boxes and tab
        /// pages keep the text they were built with, unlike DevExpress, which updates those
        /// captions.
        /// </summary>
        public virtual string Text { get; set; }
        public string CustomizationFormText { get; set; }
        public Point Location { get; set; }
        public Size Size { get; set; }
        public Size TextSize { get; set; }
        public bool TextVisible { get; set; } = true;
        public bool AllowHotTrack { get; set; }
        public LayoutVisibility Visibility
        {
            get { return visibility; }
            set { visibility = value; Owner?.UpdateVisibility(); }
        }
        internal LayoutControl Owner => Group?.Owner;
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class LayoutControlItem : BaseLayoutItem
    {
        internal Label Label;
        public Control Control { get; set; }
        public Size MaxSize { get; set; }
        public Size MinSize { get; set; }
        public SizeConstraintsType SizeConstraintsType { get; set; }
        public Locations TextLocation { get; set; }
        public int TextToControlDistance { get; set; } = 5;
        public override string Text
        {
            get { return base.Text; }
            set { base.Text = value; if (Label != null) Label.Text = value; }
        }
    }

    public class EmptySpaceItem : BaseLayoutItem { }
    /// <summary>
    /// No control is added for a splitter, so nothing can be dragged to resize neighbouring items
    /// as in DevExpress.
    /// </summary>
    public class SplitterItem : BaseLayoutItem { }

    public class OptionsItemText { public int TextToControlDistance { get; set; } }

    public class LayoutItemCollection : List<BaseLayoutItem>
    {
        readonly LayoutControlGroup group;
        internal LayoutItemCollection(LayoutControlGroup group) { this.group = group; }
        public new void AddRange(IEnumerable<BaseLayoutItem> items) { foreach (var i in items) { i.Group = group; Add(i); } }
    }

    public class LayoutControlGroup : BaseLayoutItem
    {
        internal LayoutControl RootOwner;
        internal GroupBox Box;
        public LayoutControlGroup() { Items = new LayoutItemCollection(this); }
        public LayoutItemCollection Items { get; }
        public DefaultBoolean EnableIndentsWithoutBorders { get; set; }
        public bool GroupBordersVisible { get; set; } = true;
        public Utils.Padding Padding { get; set; }
        public OptionsItemText OptionsItemText { get; } = new OptionsItemText();
        internal new LayoutControl Owner => RootOwner ?? Group?.Owner;
        internal virtual IEnumerable<BaseLayoutItem> Children => Items;
    }

    /// <summary>Groups shown one at a time on the pages of a TabControl.</summary>
    public class TabbedControlGroup : LayoutControlGroup
    {
        internal TabControl Tabs;
        LayoutControlGroup selected;
        public LayoutItemCollection TabPages => Items;
        public LayoutControlGroup SelectedTabPage
        {
            get { return selected; }
            set
            {
                selected = value;
                if (Tabs != null && value != null) Tabs.SelectedIndex = Items.IndexOf(value);
                Owner?.UpdateVisibility();
            }
        }
        public int SelectedTabPageIndex
        {
            get { return selected == null ? -1 : Items.IndexOf(selected); }
            set { if (value >= 0 && value < Items.Count) SelectedTabPage = (LayoutControlGroup)Items[value]; }
        }
    }

    public class LayoutControl : Panel, ISupportInitialize
    {
        LayoutControlGroup root;
        bool built;
        public bool AllowCustomization { get; set; }
        public LayoutControlGroup Root
        {
            get { return root; }
            set { root = value; if (value != null) value.RootOwner = this; }
        }

        public void BeginInit() { }

        /// <summary>Adds the captions, group boxes and tab controls once the items are set.</summary>
        public void EndInit()
        {
            // The layout is built once; items added, moved or resized after the first EndInit are
            // not laid out, unlike DevExpress, which rearranges the layout on such changes.
            if (built || root == null) return;
            built = true;
            var boxes = new List<Control>();
            var tabs = new List<Control>();
            Build(root, new Point(root.Location.X + root.Padding.Left, root.Location.Y + root.Padding.Top), boxes, tabs);
            foreach (var c in boxes.Concat(tabs)) c.SendToBack();
            UpdateVisibility();
        }

        // Insets of a group's items: a bordered group's caption and frame, a tab page's tabs.
        static readonly Size GroupInset = new Size(4, 21), PageInset = new Size(5, 25);

        /// <summary>Walks the items from origin (where the group's items start); returns the
        /// space the group's controls take.</summary>
        Rectangle Build(LayoutControlGroup group, Point origin, List<Control> boxes, List<Control> tabs)
        {
            var bounds = Rectangle.Empty;
            foreach (var item in group.Items)
            {
                item.Group = group;
                var place = new Rectangle(origin + (Size)item.Location, item.Size);
                Rectangle r = Rectangle.Empty;
                if (item is LayoutControlItem ci && ci.Control != null)
                {
                    r = ci.Control.Bounds;
                    if (ci.TextVisible && ci.TextSize.Width > 0) r = Rectangle.Union(r, AddLabel(ci, place));
                }
                else if (item is TabbedControlGroup t) r = BuildTabs(t, place, boxes, tabs);
                else if (item is LayoutControlGroup g)
                {
                    bool framed = g.GroupBordersVisible && g.TextVisible;
                    r = Build(g, framed ? place.Location + GroupInset : place.Location, boxes, tabs);
                    if (framed)
                    {
                        g.Box = new GroupBox { Text = g.Text, Bounds = place };
                        Controls.Add(g.Box);
                        boxes.Add(g.Box);
                        r = place;
                    }
                }
                if (!r.IsEmpty) bounds = bounds.IsEmpty ? r : Rectangle.Union(bounds, r);
            }
            return bounds;
        }

        /// <summary>The item's caption: above its control when the designer left room there,
        /// else at the item's left.</summary>
        Rectangle AddLabel(LayoutControlItem ci, Rectangle place)
        {
            var c = ci.Control.Bounds;
            int h = Math.Max(ci.TextSize.Height, Font.Height), d = ci.TextToControlDistance;
            var lr = ci.TextLocation == Locations.Top || c.Top - place.Top >= h + d + 5
                ? new Rectangle(c.Left, c.Top - d - h, c.Width, h)
                : new Rectangle(c.Left - d - ci.TextSize.Width, c.Top + (c.Height - h) / 2, ci.TextSize.Width, h);
            ci.Label = new Label { Text = ci.Text, Bounds = lr, AutoEllipsis = true };
            ci.Control.Parent.Controls.Add(ci.Label);
            return lr;
        }

        Rectangle BuildTabs(TabbedControlGroup t, Rectangle place, List<Control> boxes, List<Control> tabs)
        {
            t.Tabs = new TabControl { Bounds = place };
            foreach (LayoutControlGroup page in t.Items)
            {
                page.Group = t;
                t.Tabs.TabPages.Add(new TabPage(page.Text));
                Build(page, place.Location + PageInset + (Size)page.Location, boxes, tabs);
            }
            if (t.SelectedTabPage == null && t.Items.Count > 0) t.SelectedTabPage = (LayoutControlGroup)t.Items[0];
            t.Tabs.SelectedIndex = t.SelectedTabPageIndex;
            t.Tabs.SelectedIndexChanged += (s, e) => t.SelectedTabPageIndex = t.Tabs.SelectedIndex;
            Controls.Add(t.Tabs);
            tabs.Add(t.Tabs);
            return place;
        }

        /// <summary>Shows the items of the selected tab pages whose Visibility is not Never.</summary>
        internal void UpdateVisibility()
        {
            if (built) Show(root, true);
        }

        void Show(LayoutControlGroup group, bool visible)
        {
            if (group.Box != null) group.Box.Visible = visible;
            foreach (var item in group.Items)
            {
                // Only Never hides an item here, so OnlyInCustomization items stay visible at run
                // time, while DevExpress shows them only in customization mode.
                bool v = visible && item.Visibility != LayoutVisibility.Never
                    && (!(group is TabbedControlGroup t) || t.SelectedTabPage == item);
                if (item is LayoutControlGroup g) Show(g, v);
                else if (item is LayoutControlItem ci && ci.Control != null)
                {
                    ci.Control.Visible = v;
                    if (ci.Label != null) ci.Label.Visible = v;
                }
            }
        }
    }
}
