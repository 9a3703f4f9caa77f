// Stand-in for the DevExpress WinForms controls, built on Windows Forms: bars become a
// MenuStrip (main menu), a StatusStrip (status bar) and ContextMenuStrips (popup menus).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    public enum BarLinkUserDefines { None = 0, Caption = 1 }
    public enum BarCanDockStyle { Floating = 1, Left = 2, Top = 4, Right = 8, Bottom = 16, Standalone = 32, All = 63 }
    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    public enum BarStaticItemSize { None, Content, Spring }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    /// <summary>An item of a bar or menu; each link to it becomes a ToolStripItem.</summary>
    public abstract class BarItem : Component
    {
        internal readonly List<ToolStripItem> Views = new List<ToolStripItem>();
        string caption = "";
        BarItemVisibility visibility;
        public string Name { get; set; }
        public int Id { get; set; }
        public Guid CategoryGuid { get; set; }
        public event ItemClickEventHandler ItemClick;
        public event ItemClickEventHandler ItemPress;

        public string Caption
        {
            get { return caption; }
            set { caption = value; foreach (var v in Views) v.Text = value; }
        }
        public BarItemVisibility Visibility
        {
            get { return visibility; }
            set
            {
                visibility = value;
                // Only Never hides a view here, so OnlyInCustomizing and OnlyInRuntime both leave
                // the item shown in this stub, unlike DevExpress, where an OnlyInCustomizing item
                // stays hidden outside customization.
                foreach (var v in Views) { v.Available = value != BarItemVisibility.Never; v.Owner?.PerformLayout(); }
            }
        }

        internal ToolStripItem CreateView(string captionOverride)
        {
            var v = NewView();
            v.Text = captionOverride ?? caption;
            v.Available = visibility != BarItemVisibility.Never;
            Views.Add(v);
            return v;
        }
        internal abstract ToolStripItem NewView();

        protected void RaisePress() { ItemPress?.Invoke(this, new ItemClickEventArgs(this)); }
        protected virtual void RaiseClick() { ItemClick?.Invoke(this, new ItemClickEventArgs(this)); }
    }

    public class BarButtonItem : BarItem
    {
        internal override ToolStripItem NewView()
        {
            var m = new ToolStripMenuItem();
            m.MouseDown += (s, e) => RaisePress();
            m.Click += (s, e) => RaiseClick();
            return m;
        }
    }

    public class BarLargeButtonItem : BarButtonItem
    {
        public BorderStyles Border { get; set; }
        public BarItemAppearances ItemAppearance { get; } = new BarItemAppearances();
        internal override ToolStripItem NewView()
        {
            var v = base.NewView();
            // Only the Normal appearance's font and fore color are used, and Hovered and Pressed
            // have no effect in this stub, unlike DevExpress, which applies them when the pointer
            // is over the item or presses it.
            var a = ItemAppearance.Normal;
            if (a.Options.UseFont && a.Font != null) v.Font = a.Font;
            if (a.Options.UseForeColor) v.ForeColor = a.ForeColor;
            return v;
        }
    }

    public class BarItemAppearances
    {
        public AppearanceObject Normal { get; } = new AppearanceObject();
        public AppearanceObject Hovered { get; } = new AppearanceObject();
        public AppearanceObject Pressed { get; } = new AppearanceObject();
    }

    public class BarCheckItem : BarItem
    {
        bool isChecked;
        public event ItemClickEventHandler CheckedChanged;
        public bool Checked
        {
            get { return isChecked; }
            set
            {
                if (isChecked == value) return;
                isChecked = value;
                foreach (var v in Views.OfType<ToolStripMenuItem>()) v.Checked = value;
                CheckedChanged?.Invoke(this, new ItemClickEventArgs(this));
            }
        }
        /// <summary>Acts as a click by the user: toggles the check.</summary>
        public void PerformClick() { RaiseClick(); }
        protected override void RaiseClick() { Checked = !Checked; base.RaiseClick(); }
        internal override ToolStripItem NewView()
        {
            var m = new ToolStripMenuItem { Checked = isChecked };
            m.MouseDown += (s, e) => RaisePress();
            m.Click += (s, e) => RaiseClick();
            return m;
        }
    }

    public class BarStaticItem : BarItem
    {
        public BarStaticItemSize AutoSize { get; set; }
        public StringAlignment TextAlignment { get; set; }
        public int Width { get; set; }
        internal override ToolStripItem NewView()
        {
            // TextAlignment is ignored and the text always sits middle-left in this stub, unlike
            // DevExpress, which aligns the static item's text as set.
            var l = new ToolStripStatusLabel { Spring = AutoSize == BarStaticItemSize.Spring, TextAlign = ContentAlignment.MiddleLeft };
            if (AutoSize != BarStaticItemSize.Spring && Width > 0) { l.AutoSize = false; l.Width = Width; }
            l.MouseDown += (s, e) => RaisePress();
            l.Click += (s, e) => RaiseClick();
            return l;
        }
    }

    /// <summary>A submenu; opening it raises ItemPress and ItemClick.</summary>
    public class BarSubItem : BarItem
    {
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        internal override ToolStripItem NewView()
        {
            var m = new ToolStripMenuItem();
            LinksPersistInfo.Fill(m.DropDownItems);
            m.DropDownOpening += (s, e) => { RaisePress(); RaiseClick(); };
            return m;
        }
    }

    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) : this(item, false) { }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string caption, bool beginGroup)
            : this(item, beginGroup) { if ((userDefine & BarLinkUserDefines.Caption) != 0) Caption = caption; }
        /// <summary>
        /// mostRecentlyUsed, visible and width are dropped, so a link given visible false still
        /// shows in this stub, unlike DevExpress, which hides that link.
        /// </summary>
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string caption, bool beginGroup, bool mostRecentlyUsed, bool visible, int width)
            : this(userDefine, item, caption, beginGroup) { }
        public BarItem Item { get; }
        public bool BeginGroup { get; }
        public string Caption { get; }
    }

    public class LinksInfo : List<LinkPersistInfo>
    {
        internal void Fill(ToolStripItemCollection target)
        {
            foreach (var link in this)
            {
                if (link.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(link.Item.CreateView(link.Caption));
            }
        }
    }

    public class BarOptions
    {
        public bool AllowQuickCustomization { get; set; }
        public bool DisableClose { get; set; }
        public bool DisableCustomization { get; set; }
        public bool DrawDragBorder { get; set; }
        public bool DrawSizeGrip { get; set; }
        public bool UseWholeRow { get; set; }
    }

    public class Bar
    {
        public string BarName { get; set; }
        public string Text { get; set; }
        public BarCanDockStyle CanDockStyle { get; set; }
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public BarDockStyle DockStyle { get; set; }
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public BarOptions OptionsBar { get; } = new BarOptions();
    }

    public class BarManagerCategory
    {
        public BarManagerCategory(string name, Guid guid) { Name = name; Guid = guid; }
        public string Name { get; }
        public Guid Guid { get; }
    }

    /// <summary>An empty place holder where the bars would dock; hidden.</summary>
    public class BarDockControl : Control
    {
        public BarDockControl() { Visible = false; }
    }

    public class BarAndDockingControllerPropertiesBar { public bool AllowLinkLighting { get; set; } }

    public class BarAndDockingController : Component, ISupportInitialize
    {
        public BarAndDockingController() { }
        public BarAndDockingController(IContainer container) { container?.Add(this); }
        public BarAndDockingControllerPropertiesBar PropertiesBar { get; } = new BarAndDockingControllerPropertiesBar();
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Builds the main menu and the status bar on its form at EndInit.</summary>
    public class BarManager : Component, ISupportInitialize
    {
        MenuStrip menu;
        StatusStrip status;
        internal readonly List<PopupMenu> Popups = new List<PopupMenu>();
        public BarManager() { }
        public BarManager(IContainer container) { container?.Add(this); }

        public bool AllowCustomization { get; set; }
        public bool AllowQuickCustomization { get; set; }
        public bool AllowShowToolbarsPopup { get; set; }
        public BarAndDockingController Controller { get; set; }
        public Docking.DockManager DockManager { get; set; }
        public Control Form { get; set; }
        public Bar MainMenu { get; set; }
        public Bar StatusBar { get; set; }
        public int MaxItemId { get; set; }
        public string RegistryPath { get; set; }
        public bool ShowFullMenus { get; set; }
        public List<Bar> Bars { get; } = new List<Bar>();
        public List<BarManagerCategory> Categories { get; } = new List<BarManagerCategory>();
        public List<BarItem> Items { get; } = new List<BarItem>();
        public List<RepositoryItem> RepositoryItems { get; } = new List<RepositoryItem>();
        public List<BarDockControl> DockControls { get; } = new List<BarDockControl>();

        public void BeginInit() { }
        /// <summary>
        /// Only MainMenu and StatusBar are built, and only when Form is set, so other toolbars in
        /// Bars are never shown and their DockRow, DockCol and DockStyle do nothing in this stub,
        /// unlike DevExpress, which shows every bar it holds.
        /// </summary>
        public void EndInit()
        {
            if (Form == null || menu != null) return;
            if (StatusBar != null)
            {
                status = new StatusStrip { SizingGrip = StatusBar.OptionsBar.DrawSizeGrip };
                StatusBar.LinksPersistInfo.Fill(status.Items);
                foreach (var s in status.Items.OfType<ToolStripSeparator>().ToList()) status.Items.Remove(s);
                Form.Controls.Add(status);
            }
            if (MainMenu != null)
            {
                menu = new MenuStrip();
                MainMenu.LinksPersistInfo.Fill(menu.Items);
                Form.Controls.Add(menu);
                if (Form is Form f) f.MainMenuStrip = menu;
            }
        }

        /// <summary>Closes every open menu.</summary>
        public void CloseMenus()
        {
            if (menu != null)
                foreach (var m in menu.Items.OfType<ToolStripMenuItem>()) m.HideDropDown();
            foreach (var p in Popups) p.Strip.Close();
        }

        public void SetPopupContextMenu(Control control, PopupMenu menu)
        {
            control.ContextMenuStrip = menu?.Strip;
        }
    }

    /// <summary>A context menu, filled from its links at EndInit.</summary>
    public class PopupMenu : Component, ISupportInitialize
    {
        readonly ContextMenuStrip strip = new ContextMenuStrip();
        bool filled;
        BarManager manager;
        public PopupMenu() { }
        public PopupMenu(IContainer container) { container?.Add(this); }
        public string Name { get; set; }
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public BarManager Manager
        {
            get { return manager; }
            set { manager = value; value?.Popups.Add(this); }
        }
        internal ContextMenuStrip Strip => strip;
        public void ShowPopup(BarManager manager, Point screenPoint) { EndInit(); strip.Show(screenPoint); }
        public void BeginInit() { }
        public void EndInit()
        {
            if (!filled) LinksPersistInfo.Fill(strip.Items);
            filled = true;
        }
    }
}

namespace DevExpress.XtraBars.Localization { internal static class Placeholder { } }
