/*
 * Shows version details about the program, the pen framework, the OS and the CLR, opens the
 * program's log in a viewer, and exports logs into a folder the user picks. An export starts in
 * exportButton_Click, which asks for a folder and calls ExportLogs. ExportLogs stores the folder
 * in a field, clears the cancel flag and shows a modal SimpleProgressForm. CopyAllLogs does the
 * copying, and CancelExportingLogs stops it between files. The two fields must be set before the
 * progress window opens, and ExportLogs reports the outcome only after CopyAllLogs has closed that
 * window.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using CommonLogging;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Support information: the program and pen framework versions, the program's log, and the
    /// export of all logs (the program's log, the transaction logs and the pen framework's logs)
    /// into a folder the user picks. The export runs on a thread behind SimpleProgressForm.
    /// </summary>
    public class SupportInformationForm : PersistentForm
    {
        private LanguageManager _localizationManager = penDirectorApp.LocalizationManager;
        /// <summary>
        /// Volatile because CancelExportingLogs writes it and CopyAllLogs reads it on the copying
        /// thread. It is checked only before each transaction file and before the pen framework
        /// export, so a cancel that arrives during a copy takes effect once that copy ends.
        /// </summary>
        private volatile bool _cancelExport;
        /// <summary>
        /// Set by ExportLogs before the progress window opens, and read by CopyAllLogs.
        /// </summary>
        private string _exportFolder;

        public SupportInformationForm()
        {
            InitializeComponent();

            // The localized captions replace the designer's English text, so they must be set
            // after InitializeComponent.
            Text = _localizationManager.GetString("ID_SUPINFO_TITLE");
            exportButton.Text = _localizationManager.GetString("ID_SUPINFO_EXPORT");
            showLogButton.Text = _localizationManager.GetString("ID_SUPINFO_SHOWLOG");
            closeButton.Text = _localizationManager.GetString("ID_SYNCHISTORY_CLOSE");

            // Each pen framework query goes through SafeVersion, so a failing call shows "-" on
            // its line and does not stop the form from opening.
            infoTextBox.Lines = new string[]
            {
                "penDirector " + Assembly.GetExecutingAssembly().GetName().Version,
                "Pen framework " + SafeVersion(() => penDirectorLogic.PenManager.Instance.GetVersion()),
                "Pen framework service " + SafeVersion(() => penDirectorLogic.PenManager.Instance.GetPAFServiceVersion()),
                "OS " + Environment.OSVersion,
                "CLR " + Environment.Version,
            };

            InitializePosition();
        }

        /// <summary>
        /// Catches every exception from the delegate and returns "-" in its place.
        /// </summary>
        private static string SafeVersion(Func<string> version)
        {
            try
            {
                return version();
            }
            catch (Exception)
            {
                return "-";
            }
        }

        /// <summary>
        /// Thread body started by SimpleProgressForm, which it gets as the parameter: copies the
        /// logs into the chosen folder, stops between files when cancelled, and closes the progress
        /// window at the end. Any failure leaves the window's Result false.
        /// </summary>
        public void CopyAllLogs(object progressForm)
        {
            // The cast is outside the try, so a parameter of another type throws before the
            // finally block can close any window.
            SimpleProgressForm progress = (SimpleProgressForm)progressForm;
            try
            {
                progress.Title = _localizationManager.GetString("ID_SUPINFO_EXPORTING");
                // Does nothing if the folder already exists, so exporting again into the same
                // folder works.
                Directory.CreateDirectory(_exportFolder);

                // The settings give Windows paths; the separator is made the platform's so that
                // Name is the file's own name.
                FileInfo programLog = new FileInfo(penDirectorApp.LogFilePath.Replace('\\', Path.DirectorySeparatorChar));
                if (programLog.Exists)
                {
                    // Overwrite is true, so a repeated export replaces earlier copies.
                    programLog.CopyTo(Path.Combine(_exportFolder, programLog.Name), true);
                }

                // If the setting is null, Replace throws; the catch below logs it and sets Result
                // to false.
                DirectoryInfo transactionLogs = new DirectoryInfo(((string)penDirectorSettings.Instance.GetProperty("LogFileLocation")).Replace('\\', Path.DirectorySeparatorChar));
                if (transactionLogs.Exists)
                {
                    foreach (FileInfo file in transactionLogs.GetFiles())
                    {
                        if (_cancelExport)
                        {
                            break;
                        }
                        // Only the top-level files are copied, by name. A transaction log with the
                        // same name as the program log overwrites that copy.
                        file.CopyTo(Path.Combine(_exportFolder, file.Name), true);
                    }
                }

                // Result is only ever set to false in this method; its starting value comes from
                // the progress window. After a cancel the pen framework export is skipped.
                if (!_cancelExport && !penDirectorLogic.PenManager.Instance.ExportLogs(_exportFolder))
                {
                    progress.Result = false;
                }
            }
            catch (Exception ex)
            {
                // The error is logged but not shown here; ExportLogs shows the failure message
                // from Result.
                FileLoggerImpl.Instance.error("Failed to export the logs", ex);
                progress.Result = false;
            }
            finally
            {
                // In finally, so the modal window closes on success, cancel or error, and
                // ShowDialog in ExportLogs can return.
                progress.CloseForm(false);
            }
        }

        /// <summary>
        /// Asks the running export to stop after the file it is copying.
        /// </summary>
        public void CancelExportingLogs()
        {
            _cancelExport = true;
        }

        private void exportButton_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                // If the user cancels the folder dialog, nothing is exported.
                if (dialog.ShowDialog(this) != DialogResult.OK)
                {
                    return;
                }
                ExportLogs(dialog.SelectedPath);
            }
        }

        /// <summary>
        /// Exports the logs into the folder behind the progress window, then tells how it went.
        /// </summary>
        internal void ExportLogs(string folder)
        {
            _exportFolder = folder;
            // Cleared so that a cancel from an earlier export does not stop this one at once.
            _cancelExport = false;
            using (SimpleProgressForm progress = new SimpleProgressForm(this))
            {
                // Blocks until CopyAllLogs closes the window.
                progress.ShowDialog(this);
                // Cancelled is tested first, so a cancelled run reports that it was cancelled even
                // when Result is false.
                if (progress.Cancelled)
                {
                    MessageBox.Show(_localizationManager.GetString("ID_SUPINFO_EXPORT_CANCELLED"));
                }
                else
                {
                    MessageBox.Show(_localizationManager.GetString(progress.Result ? "ID_SUPINFO_EXPORT_DONE" : "ID_SUPINFO_EXPORT_FAILED"));
                }
            }
        }

        private void showLogButton_Click(object sender, EventArgs e)
        {
            using (LogViewerDialog dialog = new LogViewerDialog(new FileInfo(penDirectorApp.LogFilePath)))
            {
                // Loads the log text before the dialog is shown.
                dialog.UpdateLogText();
                dialog.ShowDialog(this);
            }
        }

        #region Windows Form Designer generated code
        private System.Windows.Forms.TextBox infoTextBox;
        private System.Windows.Forms.Button exportButton;
        private System.Windows.Forms.Button showLogButton;
        private System.Windows.Forms.Button closeButton;

        /// <summary>
        /// closeButton's DialogResult of Cancel, together with CancelButton, lets both the Close
        /// button and Esc close the form without a click handler.
        /// </summary>
        private void InitializeComponent()
        {
            this.infoTextBox = new System.Windows.Forms.TextBox();
            this.exportButton = new System.Windows.Forms.Button();
            this.showLogButton = new System.Windows.Forms.Button();
            this.closeButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // infoTextBox
            // 
            this.infoTextBox.Location = new System.Drawing.Point(12, 12);
            this.infoTextBox.Multiline = true;
            this.infoTextBox.Name = "infoTextBox";
            this.infoTextBox.ReadOnly = true;
            this.infoTextBox.Size = new System.Drawing.Size(396, 90);
            this.infoTextBox.TabIndex = 0;
            this.infoTextBox.TabStop = false;
            // 
            // exportButton
            // 
            this.exportButton.Location = new System.Drawing.Point(12, 112);
            this.exportButton.Name = "exportButton";
            this.exportButton.Size = new System.Drawing.Size(130, 23);
            this.exportButton.TabIndex = 1;
            this.exportButton.Text = "Export logs...";
            this.exportButton.UseVisualStyleBackColor = true;
            this.exportButton.Click += new System.EventHandler(this.exportButton_Click);
            // 
            // showLogButton
            // 
            this.showLogButton.Location = new System.Drawing.Point(148, 112);
            this.showLogButton.Name = "showLogButton";
            this.showLogButton.Size = new System.Drawing.Size(130, 23);
            this.showLogButton.TabIndex = 2;
            this.showLogButton.Text = "Show log";
            this.showLogButton.UseVisualStyleBackColor = true;
            this.showLogButton.Click += new System.EventHandler(this.showLogButton_Click);
            // 
            // closeButton
            // 
            this.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.closeButton.Location = new System.Drawing.Point(333, 112);
            this.closeButton.Name = "closeButton";
            this.closeButton.Size = new System.Drawing.Size(75, 23);
            this.closeButton.TabIndex = 3;
            this.closeButton.Text = "Close";
            this.closeButton.UseVisualStyleBackColor = true;
            // 
            // SupportInformationForm
            // 
            this.CancelButton = this.closeButton;
            this.ClientSize = new System.Drawing.Size(420, 147);
            this.Controls.Add(this.infoTextBox);
            this.Controls.Add(this.exportButton);
            this.Controls.Add(this.showLogButton);
            this.Controls.Add(this.closeButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SupportInformationForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Support information";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
