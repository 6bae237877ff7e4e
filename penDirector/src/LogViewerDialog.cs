/*
 * Shows a log file in a read-only, non-wrapping text box and reloads it on Refresh. The
 * constructor only sets the title from the file name and the localized button texts. The text
 * itself appears only once UpdateLogText is called. A failed read shows the exception message
 * where the log would be.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace penDirector
{
    /// <summary>
    /// Shows a log file read-only. UpdateLogText reads it again; the file may be open for
    /// writing by the logger meanwhile.
    /// </summary>
    public class LogViewerDialog : PersistentForm
    {
        private FileInfo _logFile;

        public LogViewerDialog(FileInfo logFile)
        {
            InitializeComponent();
            _logFile = logFile;
            // Backslashes become the platform separator first, so Path.GetFileName finds the name
            // part even where backslash is not the separator.
            Text = Path.GetFileName(logFile.FullName.Replace('\\', Path.DirectorySeparatorChar));
            refreshButton.Text = penDirectorApp.LocalizationManager.GetString("ID_LOGVIEWER_REFRESH");
            closeButton.Text = penDirectorApp.LocalizationManager.GetString("ID_SYNCHISTORY_CLOSE");
            InitializePosition();
        }

        /// <summary>
        /// Loads the file's current text and scrolls to its end, where the newest lines are.
        /// </summary>
        public void UpdateLogText()
        {
            try
            {
                // FileShare.ReadWrite lets the open succeed while another process still has the
                // file open for writing.
                using (FileStream stream = new FileStream(_logFile.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                using (StreamReader reader = new StreamReader(stream))
                {
                    logTextBox.Text = reader.ReadToEnd();
                }
            }
            catch (Exception ex)
            {
                // The error text takes the log's place, so the dialog still shows something
                // explaining the empty view.
                logTextBox.Text = ex.Message;
            }
            // Moving the caret to the end and scrolling there shows the newest lines after every
            // load.
            logTextBox.SelectionStart = logTextBox.TextLength;
            logTextBox.ScrollToCaret();
        }

        private void refreshButton_Click(object sender, EventArgs e)
        {
            UpdateLogText();
        }

        #region Windows Form Designer generated code
        private System.Windows.Forms.TextBox logTextBox;
        private System.Windows.Forms.Button refreshButton;
        private System.Windows.Forms.Button closeButton;

        private void InitializeComponent()
        {
            this.logTextBox = new System.Windows.Forms.TextBox();
            this.refreshButton = new System.Windows.Forms.Button();
            this.closeButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // logTextBox
            // 
            this.logTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.logTextBox.Location = new System.Drawing.Point(12, 12);
            this.logTextBox.Multiline = true;
            this.logTextBox.Name = "logTextBox";
            this.logTextBox.ReadOnly = true;
            this.logTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.logTextBox.Size = new System.Drawing.Size(560, 300);
            this.logTextBox.TabIndex = 0;
            this.logTextBox.WordWrap = false;
            // 
            // refreshButton
            // 
            this.refreshButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.refreshButton.Location = new System.Drawing.Point(416, 322);
            this.refreshButton.Name = "refreshButton";
            this.refreshButton.Size = new System.Drawing.Size(75, 23);
            this.refreshButton.TabIndex = 1;
            this.refreshButton.Text = "Refresh";
            this.refreshButton.UseVisualStyleBackColor = true;
            this.refreshButton.Click += new System.EventHandler(this.refreshButton_Click);
            // 
            // closeButton
            // 
            this.closeButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.closeButton.Location = new System.Drawing.Point(497, 322);
            this.closeButton.Name = "closeButton";
            this.closeButton.Size = new System.Drawing.Size(75, 23);
            this.closeButton.TabIndex = 2;
            this.closeButton.Text = "Close";
            this.closeButton.UseVisualStyleBackColor = true;
            // 
            // LogViewerDialog
            // 
            this.CancelButton = this.closeButton;
            this.ClientSize = new System.Drawing.Size(584, 357);
            this.Controls.Add(this.logTextBox);
            this.Controls.Add(this.refreshButton);
            this.Controls.Add(this.closeButton);
            this.Name = "LogViewerDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Log";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
