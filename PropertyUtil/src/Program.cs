/*
 * Starts the PropertyUtil window on an STA thread and runs its message loop.
 */
using System;
using System.Windows.Forms;

namespace PropertyUtil
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.Run(new PropertyUtilUI());
        }
    }
}
