/*
 * Opens the help file in the install folder named by the settings. If the file is missing, it
 * shows a localized message with the path it looked for.
 */
using System;
using System.IO;
using System.Windows.Forms;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Opens penDirector's help file from the installation folder (menu item, help button, F1).
    /// </summary>
    public class HelpHandler
    {
        public const string HelpFileName = "penDirector.chm";

        public static string HelpFilePath
        {
            // InstallDir is read on every access, so a changed setting is used the next time. The
            // cast throws if the setting is not a string.
            get { return Path.Combine((string)penDirectorSettings.Instance.GetProperty("InstallDir"), HelpFileName); }
        }

        public static void ShowHelp(Control parent)
        {
            string path = HelpFilePath;
            // Checking first means a missing file gives a message naming the full path that was
            // tried.
            if (File.Exists(path))
            {
                Help.ShowHelp(parent, path);
            }
            else
            {
                MessageBox.Show(String.Format(penDirectorApp.LocalizationManager.GetString("IDS_HELP_NOT_FOUND"), path));
            }
        }
    }
}
