// Stands in for the maker's Basler.BESTCOMS.CustomControls library (not to be had): the group box,
// label, text box, button, line and style-option combo box that the program's windows use, built on
// Windows Forms with only the members the callers use.
using System.Drawing;
using System.Windows.Forms;

namespace Basler.BESTCOMS.CustomControls
{
    public class BaslerGroupBoxBase : GroupBox { }

    public class BaslerGroupBox : BaslerGroupBoxBase { }

    public class BaslerLabel : Label { }

    /// <summary>A text box that carries the device key it edits.</summary>
    public class BaslerTextBox : TextBox
    {
        public string DeviceData { get; set; } = "";
        public bool IsValidObject { get; set; }
    }

    /// <summary>A button that can ask for confirmation before it raises Click.</summary>
    public class BaslerButton : Button
    {
        public bool PromptOnClick { get; set; }
        public MessageBoxButtons PromptButtons { get; set; } = MessageBoxButtons.YesNo;
        public DialogResult PromptAcceptResult { get; set; } = DialogResult.Yes;
        public bool ShowFailureMessage { get; set; }

        protected override void OnClick(System.EventArgs e)
        {
            if (PromptOnClick && MessageBox.Show(FindForm(), Text + "?", Text, PromptButtons, MessageBoxIcon.Question) != PromptAcceptResult)
                return;
            base.OnClick(e);
        }
    }

    /// <summary>A horizontal or vertical line of Length pixels drawn in the fore colour.</summary>
    public class BaslerLine : Control
    {
        private int _length = 100;
        private float _penWidth = 1f;
        private bool _isHorizontal;

        public BaslerLine()
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.ResizeRedraw, true);
        }

        public int Length { get { return _length; } set { _length = value; Invalidate(); } }
        public float PenWidth { get { return _penWidth; } set { _penWidth = value; Invalidate(); } }
        public bool IsHorizontal { get { return _isHorizontal; } set { _isHorizontal = value; Invalidate(); } }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (var pen = new Pen(ForeColor, PenWidth))
            {
                if (IsHorizontal)
                    e.Graphics.DrawLine(pen, 0, Height / 2f, Length, Height / 2f);
                else
                    e.Graphics.DrawLine(pen, Width / 2f, 0, Width / 2f, Length);
            }
        }
    }

    /// <summary>A drop-down list that holds the choices of one style-number option.</summary>
    public class StyleOptionComboBox : ComboBox
    {
        public StyleOptionComboBox()
        {
            DropDownStyle = ComboBoxStyle.DropDownList;
        }
    }
}
