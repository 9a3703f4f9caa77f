// Stand-in for the DevExpress WinForms controls, built on Windows Forms: the editors are the
// matching TextBox, ComboBox, NumericUpDown, CheckBox, ListBox, Label, Panel, GroupBox and
// SplitContainer, with the DevExpress events and Properties objects.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, DateTime, DateTimeAdvancingCaret, Numeric, RegEx, Regular, Simple, Custom }

    public class MaskProperties
    {
        public string EditMask { get; set; } = "";
        public bool IgnoreMaskBlank { get; set; } = true;
        public MaskType MaskType { get; set; }

        /// <summary>True when the text is empty or whole for the mask; only RegEx masks are
        /// checked. An empty text is left to the form's own checks.</summary>
        internal bool Accepts(string text)
        {
            // Only RegEx masks are checked, and only when the editor is left, so Numeric, DateTime
            // and other masks restrict nothing in this stub, unlike DevExpress, which keeps typed
            // input within any mask as it is entered.
            if (MaskType != MaskType.RegEx || string.IsNullOrEmpty(EditMask) || text.Length == 0) return true;
            return Regex.IsMatch(text, "^(?:" + EditMask + ")$");
        }
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Glyph, Close, Right, Left, Up, Down, Ok, Plus, Minus, Redo, Undo, Combo, SpinUp, SpinDown, Ellipsis, Delete, DropDown }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum EditValueChangedFiringMode { Default, Buffered }

    public class ChangingEventArgs : CancelEventArgs
    {
        public ChangingEventArgs(object oldValue, object newValue) { OldValue = oldValue; NewValue = newValue; }
        public object OldValue { get; }
        public object NewValue { get; set; }
    }
    public delegate void ChangingEventHandler(object sender, ChangingEventArgs e);

    public class EditorButton
    {
        public EditorButton() : this(ButtonPredefines.Ellipsis) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft,
            ImageLocation imageLocation, Image image, KeyShortcut shortcut, AppearanceObject appearance, string toolTip,
            object tag, object superTip, bool enableImageTransparency) : this(kind)
        { Caption = caption; Enabled = enabled; Visible = visible; Tag = tag; }
        public ButtonPredefines Kind { get; }
        public string Caption { get; } = "";
        public bool Enabled { get; } = true;
        public bool Visible { get; } = true;
        public object Tag { get; }
    }

    public class EditorButtonCollection : List<EditorButton>
    {
        internal event Action<EditorButton> Added;
        /// <summary>
        /// Only buttons added through AddRange raise Added and so appear on a ButtonEdit, because
        /// the inherited Add and Insert add silently in this stub, unlike DevExpress, where every
        /// added button shows.
        /// </summary>
        public new void AddRange(IEnumerable<EditorButton> buttons) { foreach (var b in buttons) { Add(b); Added?.Invoke(b); } }
    }

    public class ButtonPressedEventArgs : EventArgs
    {
        public ButtonPressedEventArgs(EditorButton button) { Button = button; }
        public EditorButton Button { get; }
    }
    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>Settings of an editor; a change goes to the editor that owns them.</summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        internal Action Changed;
        public string Name { get; set; }
        public bool AutoHeight { get; set; } = true;
        public void BeginInit() { }
        public void EndInit() { Changed?.Invoke(); }
        protected void Change() { Changed?.Invoke(); }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        bool readOnly; int maxLength; TextEditStyles style;
        public bool ReadOnly { get { return readOnly; } set { readOnly = value; Change(); } }
        public int MaxLength { get { return maxLength; } set { maxLength = value; Change(); } }
        public MaskProperties Mask { get; } = new MaskProperties();
        public TextEditStyles TextEditStyle { get { return style; } set { style = value; Change(); } }
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit { }

    public class RepositoryItemComboBox : RepositoryItemTextEdit
    {
        internal ComboBox Owner;
        public ComboBox.ObjectCollection Items => Owner.Items;
    }

    public class RepositoryItemSpinEdit : RepositoryItemTextEdit
    {
        decimal max, min; bool isFloat = true;
        /// <summary>
        /// EditValueChangedFiringMode is stored but has no effect in this stub, unlike DevExpress,
        /// where Buffered delays EditValueChanged.
        /// </summary>
        public EditValueChangedFiringMode EditValueChangedFiringMode { get; set; }
        public bool IsFloatValue { get { return isFloat; } set { isFloat = value; Change(); } }
        public decimal MaxValue { get { return max; } set { max = value; Change(); } }
        public decimal MinValue { get { return min; } set { min = value; Change(); } }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        string caption = "";
        public string Caption { get { return caption; } set { caption = value; Change(); } }
    }
}

namespace DevExpress.XtraEditors
{
    public enum ImageLocation { Default, TopCenter, TopLeft, TopRight, MiddleCenter, MiddleLeft, MiddleRight, BottomCenter, BottomLeft, BottomRight }

    /// <summary>A TextBox. EditValueChanging may cancel a change; a RegEx mask must match
    /// before the editor can be left.</summary>
    public class TextEdit : TextBox
    {
        string last = "";
        bool reverting;
        public TextEdit() : this(new RepositoryItemTextEdit()) { }
        internal TextEdit(RepositoryItemTextEdit properties)
        {
            Properties = properties;
            properties.Changed = ApplyProperties;
        }

        public RepositoryItemTextEdit Properties { get; }
        public XtraBars.BarManager MenuManager { get; set; }
        public XtraLayout.LayoutControl StyleController { get; set; }
        public event ChangingEventHandler EditValueChanging;
        public event EventHandler EditValueChanged;
        public new event EventHandler Modified;

        protected virtual void ApplyProperties()
        {
            base.ReadOnly = Properties.ReadOnly || Properties.TextEditStyle != TextEditStyles.Standard;
            base.MaxLength = Properties.MaxLength > 0 ? Properties.MaxLength : 32767;
        }

        protected override void OnTextChanged(EventArgs e)
        {
            if (reverting) return;
            // The text has already changed when EditValueChanging runs, and a cancel writes the
            // old text back, unlike DevExpress, which raises EditValueChanging before the edit
            // value changes.
            var args = new ChangingEventArgs(last, Text);
            EditValueChanging?.Invoke(this, args);
            if (args.Cancel)
            {
                reverting = true; Text = last; reverting = false;
                return;
            }
            bool byUser = base.Modified;
            last = Text;
            base.OnTextChanged(e);
            EditValueChanged?.Invoke(this, EventArgs.Empty);
            if (byUser) Modified?.Invoke(this, EventArgs.Empty);
        }

        protected override void OnValidating(CancelEventArgs e)
        {
            if (!Properties.Mask.Accepts(Text)) { e.Cancel = true; return; }
            base.OnValidating(e);
        }

        /// <summary>Runs the editor's validation now; false when it was refused.</summary>
        public bool DoValidate()
        {
            var e = new CancelEventArgs();
            OnValidating(e);
            if (!e.Cancel) OnValidated(EventArgs.Empty);
            return !e.Cancel;
        }
    }

    /// <summary>A TextEdit with buttons at its right side that raise ButtonClick.</summary>
    public class ButtonEdit : TextEdit
    {
        /// <summary>
        /// A new ButtonEdit has no buttons here until AddRange adds some, unlike DevExpress, whose
        /// ButtonEdit starts with one ellipsis button.
        /// </summary>
        public ButtonEdit() : base(new RepositoryItemButtonEdit())
        {
            Properties.Buttons.Added += b =>
            {
                var button = new Label { Text = string.IsNullOrEmpty(b.Caption) ? "..." : b.Caption, Dock = DockStyle.Right, Enabled = b.Enabled, Visible = b.Visible,
                    Cursor = Cursors.Hand, BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle, BackColor = SystemColors.Control, TextAlign = ContentAlignment.MiddleCenter };
                button.Width = TextRenderer.MeasureText(button.Text, Font).Width + 12;
                button.Click += (s, e) => ButtonClick?.Invoke(this, new ButtonPressedEventArgs(b));
                Controls.Add(button);
            };
        }
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;
        public event ButtonPressedEventHandler ButtonClick;
    }

    /// <summary>A ComboBox; a list only when its text editor is disabled.</summary>
    public class ComboBoxEdit : ComboBox
    {
        public ComboBoxEdit()
        {
            Properties = new RepositoryItemComboBox { Owner = this };
            Properties.Changed = () => DropDownStyle = Properties.TextEditStyle == TextEditStyles.Standard ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
        }
        public RepositoryItemComboBox Properties { get; }
        /// <summary>An index outside the list selects nothing instead of throwing.</summary>
        public new int SelectedIndex { get { return base.SelectedIndex; } set { base.SelectedIndex = value >= 0 && value < Items.Count ? value : -1; } }
        public object EditValue
        {
            get { return SelectedItem ?? (DropDownStyle == ComboBoxStyle.DropDownList ? null : Text); }
            set { if (value == null) SelectedIndex = -1; else if (Items.Contains(value)) SelectedItem = value; else if (DropDownStyle != ComboBoxStyle.DropDownList) Text = value.ToString(); }
        }
    }

    /// <summary>A NumericUpDown; MaxValue and MinValue bound it only when MaxValue is above MinValue.</summary>
    public class SpinEdit : NumericUpDown
    {
        public SpinEdit()
        {
            Minimum = decimal.MinValue; Maximum = decimal.MaxValue;
            Properties = new RepositoryItemSpinEdit();
            Properties.Changed = () =>
            {
                var p = Properties;
                Minimum = decimal.MinValue;
                Maximum = p.MaxValue > p.MinValue ? p.MaxValue : decimal.MaxValue;
                Minimum = p.MaxValue > p.MinValue ? p.MinValue : decimal.MinValue;
                DecimalPlaces = p.IsFloatValue && p.Mask.EditMask != "d" ? 2 : 0;
                base.ReadOnly = p.ReadOnly;
            };
        }
        public RepositoryItemSpinEdit Properties { get; }
        public object EditValue { get { return Value; } set { Value = Convert.ToDecimal(value); } }
    }

    public class CheckEdit : CheckBox
    {
        public CheckEdit()
        {
            AutoSize = true;
            Properties = new RepositoryItemCheckEdit();
            Properties.Changed = () => Text = Properties.Caption;
        }
        public RepositoryItemCheckEdit Properties { get; }
    }

    public class LabelControl : Label
    {
        public LabelControl() { AutoSize = true; }
    }

    public class ListBoxControl : ListBox, ISupportInitialize
    {
        ToolTipController toolTip;
        /// <summary>
        /// Descending sorts ascending in this stub, since ListBox.Sorted knows one order only,
        /// unlike DevExpress, which sorts the items descending.
        /// </summary>
        public SortOrder SortOrder { get { return Sorted ? SortOrder.Ascending : SortOrder.None; } set { Sorted = value != SortOrder.None; } }
        public ToolTipController ToolTipController { get { return toolTip; } set { toolTip = value; value?.Attach(this); } }
        public int ItemCount => Items.Count;
        public object GetItem(int index) => Items[index];
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class PanelControl : Panel, ISupportInitialize
    {
        BorderStyles border;
        public PanelControl() { base.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle; }
        public new BorderStyles BorderStyle
        {
            get { return border; }
            set { border = value; base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle; }
        }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A Panel with a border and, when shown, a caption bar with its Text.</summary>
    public class GroupControl : Panel, ISupportInitialize
    {
        const int CaptionHeight = 19;
        bool showCaption = true;
        public GroupControl() { Padding = new System.Windows.Forms.Padding(2, CaptionHeight, 2, 2); }
        /// <summary>
        /// CaptionLocation is kept but ignored and the caption is always drawn at the top in this
        /// stub, unlike DevExpress, which puts it on the chosen side.
        /// </summary>
        public Locations CaptionLocation { get; set; }
        public bool ShowCaption
        {
            get { return showCaption; }
            set { showCaption = value; Padding = new System.Windows.Forms.Padding(2, value ? CaptionHeight : 2, 2, 2); Invalidate(); }
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            if (!showCaption) return;
            var r = new Rectangle(1, 1, Width - 2, CaptionHeight - 2);
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, r);
            TextRenderer.DrawText(e.Graphics, Text, Font, new Rectangle(5, 1, Width - 10, CaptionHeight - 2), ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>One side of a SplitContainerControl.</summary>
    public class SplitGroupPanel : Panel
    {
        public SplitGroupPanel() { Dock = DockStyle.Fill; }
    }

    /// <summary>A SplitContainer; Horizontal means side by side.</summary>
    public class SplitContainerControl : SplitContainer, ISupportInitialize
    {
        int position = -1;
        public SplitContainerControl()
        {
            base.Panel1.Controls.Add(Panel1);
            base.Panel2.Controls.Add(Panel2);
        }
        public new SplitGroupPanel Panel1 { get; } = new SplitGroupPanel();
        public new SplitGroupPanel Panel2 { get; } = new SplitGroupPanel();
        public bool Horizontal { get { return Orientation == Orientation.Vertical; } set { Orientation = value ? Orientation.Vertical : Orientation.Horizontal; } }
        public int SplitterPosition { get { return SplitterDistance; } set { position = value; ApplyPosition(); } }

        void ApplyPosition()
        {
            int room = (Orientation == Orientation.Vertical ? Width : Height) - SplitterWidth;
            if (position >= 0 && position <= room) { try { SplitterDistance = position; position = -1; } catch (ArgumentException) { } }
        }
        protected override void OnSizeChanged(EventArgs e) { base.OnSizeChanged(e); ApplyPosition(); }
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { ApplyPosition(); }
    }

    public class SplitterControl : Splitter { }
}
