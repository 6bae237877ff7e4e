/*
 * Lets the user answer a licence request for one pen. The constructor localizes the texts and
 * fills the key box from ConfigHelper.ProlinkKey. Add is enabled only while that box holds
 * non-blank text, and it sends the trimmed key with the pen's id to CheckKey before closing. Each
 * button stores its choice in _result, which Result exposes after the form closes; the Cancel
 * button only sets DialogResult.
 */
using System;
using System.Windows.Forms;
using Evmetix.Live.PenAccess.Client;
using Evmetix.LocalizationLibrary;
using CommonLogging;
using HttpUtils;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Asked during a sync when pages of the pen need a licence. The key typed in is checked
    /// with the licence server (restUrl in the program's configuration); only an accepted key
    /// gives LicenseAdded. The user may instead skip or remove the licensed pages, or cancel.
    /// </summary>
    public class AddProlinkKeyDlg : PersistentForm
    {
        private LanguageManager _localizationManager = penDirectorApp.LocalizationManager;
        private IPen _pen;
        /// <summary>
        /// Starts as Cancel, so closing by the Cancel button, Escape or the window frame reports
        /// Cancel.
        /// </summary>
        private InterupResult _result = InterupResult.Cancel;

        public AddProlinkKeyDlg(IPen pen)
        {
            InitializeComponent();
            _pen = pen;

            // The localized texts replace the designer's English defaults, so this has to run
            // after InitializeComponent.
            Text = _localizationManager.GetString("ID_PROLINK_TITLE");
            infoLabel.Text = _localizationManager.GetString("ID_PROLINK_INFO");
            keyLabel.Text = _localizationManager.GetString("ID_PROLINK_KEY");
            addButton.Text = _localizationManager.GetString("ID_PROLINK_ADD");
            ignoreButton.Text = _localizationManager.GetString("ID_PROLINK_IGNORE");
            removeButton.Text = _localizationManager.GetString("ID_PROLINK_REMOVE");
            cancelButton.Text = _localizationManager.GetString("ID_MAIN_CANCEL");

            // Assigning a non-empty stored key raises TextChanged, which enables Add; with no
            // stored key Add stays disabled as the designer left it.
            keyTextBox.Text = ConfigHelper.ProlinkKey;
            InitializePosition();
        }

        /// <summary>
        /// What the sync does with the licensed pages; Cancel unless a button said otherwise.
        /// </summary>
        public InterupResult Result
        {
            get { return _result; }
        }

        /// <summary>
        /// True when the licence server accepts the key for this pen: status code 0, licence
        /// status 1 and the reply naming the same pen. Any other reply, or no reply, refuses.
        /// </summary>
        internal static bool CheckKey(string penId, string key)
        {
            try
            {
                // The key is sent when Init runs; any exception from the factory or the request
                // lands in the catch below and refuses the key.
                IProlinkMessages reply = new ConnectFactory(penId, key).Init();
                FileLoggerImpl.Instance.info(string.Format("Licence server reply for pen {0}: code {1}, status {2}, {3}", penId, reply.Code, reply.ProlinkStatus, reply.Message));
                // The pen id must match exactly, so a key issued for another pen is refused even
                // when code and status say accepted.
                return reply.Code == 0 && reply.ProlinkStatus == 1 && reply.ProlinkPenId == penId;
            }
            catch (Exception ex)
            {
                FileLoggerImpl.Instance.error("Licence key check failed", ex);
                return false;
            }
        }

        private void keyTextBox_TextChanged(object sender, EventArgs e)
        {
            addButton.Enabled = keyTextBox.Text.Trim().Length > 0;
        }

        private void addButton_Click(object sender, EventArgs e)
        {
            bool accepted;
            // The check runs on the UI thread while the server is asked, so the wait cursor is the
            // only feedback; finally restores it on every path.
            Cursor = Cursors.WaitCursor;
            try
            {
                accepted = CheckKey(_pen.GetId(), keyTextBox.Text.Trim());
            }
            finally
            {
                Cursor = Cursors.Default;
            }

            // A refused key keeps the dialog open with Result unchanged, so the user can retype,
            // skip, remove or cancel.
            if (!accepted)
            {
                MessageBox.Show(_localizationManager.GetString("ID_PROLINK_REFUSED"));
                return;
            }
            _result = InterupResult.LicenseAdded;
            // Result is set before DialogResult, so it is ready once the form closes.
            DialogResult = DialogResult.OK;
        }

        private void ignoreButton_Click(object sender, EventArgs e)
        {
            _result = InterupResult.IgnoreLicensedStrokes;
            DialogResult = DialogResult.OK;
        }

        private void removeButton_Click(object sender, EventArgs e)
        {
            _result = InterupResult.RemoveLicensedStrokes;
            DialogResult = DialogResult.OK;
        }

        #region Windows Form Designer generated code
        private System.Windows.Forms.Label infoLabel;
        private System.Windows.Forms.Label keyLabel;
        private System.Windows.Forms.TextBox keyTextBox;
        private System.Windows.Forms.Button addButton;
        private System.Windows.Forms.Button ignoreButton;
        private System.Windows.Forms.Button removeButton;
        private System.Windows.Forms.Button cancelButton;

        private void InitializeComponent()
        {
            this.infoLabel = new System.Windows.Forms.Label();
            this.keyLabel = new System.Windows.Forms.Label();
            this.keyTextBox = new System.Windows.Forms.TextBox();
            this.addButton = new System.Windows.Forms.Button();
            this.ignoreButton = new System.Windows.Forms.Button();
            this.removeButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // infoLabel
            // 
            this.infoLabel.Location = new System.Drawing.Point(12, 9);
            this.infoLabel.Name = "infoLabel";
            this.infoLabel.Size = new System.Drawing.Size(396, 40);
            this.infoLabel.Text = "Some pages of this pen need a licence.";
            // 
            // keyLabel
            // 
            this.keyLabel.Location = new System.Drawing.Point(12, 57);
            this.keyLabel.Name = "keyLabel";
            this.keyLabel.Size = new System.Drawing.Size(90, 20);
            this.keyLabel.Text = "Licence key";
            // 
            // keyTextBox
            // 
            this.keyTextBox.Location = new System.Drawing.Point(108, 54);
            this.keyTextBox.Name = "keyTextBox";
            this.keyTextBox.Size = new System.Drawing.Size(300, 20);
            this.keyTextBox.TabIndex = 0;
            this.keyTextBox.TextChanged += new System.EventHandler(this.keyTextBox_TextChanged);
            // 
            // addButton
            // 
            this.addButton.Enabled = false;
            this.addButton.Location = new System.Drawing.Point(12, 88);
            this.addButton.Name = "addButton";
            this.addButton.Size = new System.Drawing.Size(96, 23);
            this.addButton.TabIndex = 1;
            this.addButton.Text = "Add key";
            this.addButton.UseVisualStyleBackColor = true;
            this.addButton.Click += new System.EventHandler(this.addButton_Click);
            // 
            // ignoreButton
            // 
            this.ignoreButton.Location = new System.Drawing.Point(112, 88);
            this.ignoreButton.Name = "ignoreButton";
            this.ignoreButton.Size = new System.Drawing.Size(96, 23);
            this.ignoreButton.TabIndex = 2;
            this.ignoreButton.Text = "Skip pages";
            this.ignoreButton.UseVisualStyleBackColor = true;
            this.ignoreButton.Click += new System.EventHandler(this.ignoreButton_Click);
            // 
            // removeButton
            // 
            this.removeButton.Location = new System.Drawing.Point(212, 88);
            this.removeButton.Name = "removeButton";
            this.removeButton.Size = new System.Drawing.Size(96, 23);
            this.removeButton.TabIndex = 3;
            this.removeButton.Text = "Remove pages";
            this.removeButton.UseVisualStyleBackColor = true;
            this.removeButton.Click += new System.EventHandler(this.removeButton_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(312, 88);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(96, 23);
            this.cancelButton.TabIndex = 4;
            this.cancelButton.Text = "Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // AddProlinkKeyDlg
            // 
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(420, 123);
            this.Controls.Add(this.infoLabel);
            this.Controls.Add(this.keyLabel);
            this.Controls.Add(this.keyTextBox);
            this.Controls.Add(this.addButton);
            this.Controls.Add(this.ignoreButton);
            this.Controls.Add(this.removeButton);
            this.Controls.Add(this.cancelButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AddProlinkKeyDlg";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Licence key";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
