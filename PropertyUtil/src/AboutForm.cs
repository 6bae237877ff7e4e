/*
 * Shows a fixed-size About dialog with the tool's name and the running assembly's version, closed
 * by OK or Enter.
 */
using System;
using System.Reflection;
using System.Windows.Forms;

namespace PropertyUtil
{
    /// <summary>
    /// The About box: the tool's name and version, closed with OK.
    /// </summary>
    public class AboutForm : Form
    {
        public AboutForm()
        {
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Label info = new Label
            {
                Dock = DockStyle.Fill,
                TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
                Text = "Evmetix penDirector Settings Tool" + Environment.NewLine + "Version " + Assembly.GetExecutingAssembly().GetName().Version
            };
            // The label is added before the button because docking lays out later-added controls
            // first, so OK takes the bottom strip and the label fills what is left.
            Controls.Add(info);
            Controls.Add(ok);
            // With AcceptButton set, Enter also clicks OK and closes the dialog.
            AcceptButton = ok;
            Text = "About";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(300, 120);
        }
    }
}
