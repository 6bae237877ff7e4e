using System;
using System.Windows.Forms;
using CommonLogging;

namespace penDirector
{
    /// <summary>
    /// A combo box whose message handling logs an exception instead of letting it end the program
    /// (its items are pens that may go away while the list is open).
    /// </summary>
    public class UnhandledExceptionFreeComboBox : ComboBox
    {
        protected override void WndProc(ref Message m)
        {
            try
            {
                base.WndProc(ref m);
            }
            catch (Exception e)
            {
                FileLoggerImpl.Instance.error("Combo box message failed", e);
            }
        }
    }
}
