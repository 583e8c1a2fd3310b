using System.Windows.Forms;

namespace ExceptionManager
{
    /// <summary>
    /// Message helpers of this library.
    /// </summary>
    static class Utils
    {
        internal static DialogResult ShowMessage(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
        {
            return MessageBox.Show(text, caption, buttons, icon, defaultButton);
        }
    }
}
