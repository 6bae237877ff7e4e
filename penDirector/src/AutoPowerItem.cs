/*
 * Pairs a display text with a UInt16 auto-power time; ToString returns only the text, so list
 * controls show that text.
 */
using System;
using System.Windows.Forms;

namespace penDirector
{
    class AutoPowerItem
    {
        public string AutoPowerText;
        public UInt16 AutoPowerTime;

        public AutoPowerItem(string AutoPowerText, UInt16 AutoPowerTime)
        {
            this.AutoPowerText = AutoPowerText;
            this.AutoPowerTime = AutoPowerTime;
        }

        public override string ToString()
        {
            return AutoPowerText;
        }
    }
}
