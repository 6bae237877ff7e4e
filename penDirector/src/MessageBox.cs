/*
 * Thin static wrapper over the WinForms message box. The message-only overload adds a fixed
 * application caption, and the others pass caption, buttons and icon straight through.
 */
using System.Windows.Forms;

namespace penDirector
{
    public class MessageBox
    {
        public static DialogResult Show(string message)
        {
            return System.Windows.Forms.MessageBox.Show(message, _caption);
        }

        public static DialogResult Show(string message, string caption)
        {
            return System.Windows.Forms.MessageBox.Show(message, caption);
        }

        public static DialogResult Show(string message, string caption, MessageBoxButtons buttons)
        {
            return System.Windows.Forms.MessageBox.Show(message, caption, buttons);
        }

        public static DialogResult Show(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icons)
        {
            return System.Windows.Forms.MessageBox.Show(message, caption, buttons, icons);
        }

        /// <summary>
        /// Read only by the message-only Show overload.
        /// </summary>
        private static string _caption = "Evmetix penDirector";
    }
}
