// Stands in for CustomMessageBoxController of the maker's Basler.Utilities library: a message box with a
// detail part under the text. The two flags of the maker's box are taken; this box has no use for them.
using System;
using System.Windows.Forms;

namespace Basler.Utilities
{
    public static class CustomMessageBoxController
    {
        public static DialogResult ShowMessage(string text, string detail, string caption, MessageBoxButtons buttons, MessageBoxIcon icon,
            bool flag1 = false, bool flag2 = true)
        {
            return ShowMessage(null, text, detail, caption, buttons, icon, flag1, flag2);
        }

        public static DialogResult ShowMessage(IWin32Window owner, string text, string detail, string caption, MessageBoxButtons buttons,
            MessageBoxIcon icon, bool flag1 = false, bool flag2 = true)
        {
            string body = string.IsNullOrEmpty(detail) ? text : text + Environment.NewLine + Environment.NewLine + detail;
            return MessageBox.Show(owner, body, caption, buttons, icon);
        }
    }
}
