/*
 * Edits a paired pen's display name in a dialog filled with the current name. OK trims the text,
 * stores it in the device and hands the device by ref to BluetoothManager, then closes with OK.
 * Cancel never touches the device. OK is disabled while the text is blank.
 */
using System;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Renames a paired Bluetooth pen. OK stores the new name in the device name list
    /// (obexNames.xml) through BluetoothManager; the caller reads the list again after OK.
    /// </summary>
    public class RenameDevice : PersistentForm
    {
        private LanguageManager _localizationManager = penDirectorApp.LocalizationManager;
        private PenDirectorBTDevice _device;

        public RenameDevice(ref PenDirectorBTDevice device)
        {
            InitializeComponent();
            _device = device;
            // Setting the text after InitializeComponent fires TextChanged when the name is not
            // empty, and that sets OK's enabled state.
            nameTextBox.Text = device.Name;

            Text = _localizationManager.GetString("ID_RENAMEPEN_TITLE");
            nameLabel.Text = _localizationManager.GetString("IDS_NAME");
            okButton.Text = _localizationManager.GetString("ID_RENAMEPEN_OK");
            cancelButton.Text = _localizationManager.GetString("ID_RENAMEPEN_CANCEL");

            InitializePosition();
        }

        private void nameTextBox_TextChanged(object sender, EventArgs e)
        {
            // A pen needs a name other than blanks.
            okButton.Enabled = nameTextBox.Text.Trim().Length > 0;
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            // Trimming here matches the blank check, so "  Pen 1 " is stored as "Pen 1".
            _device.Name = nameTextBox.Text.Trim();
            // If RenameDevice throws, DialogResult is never set and the dialog stays open.
            BluetoothManager.Instance.RenameDevice(ref _device);
            DialogResult = DialogResult.OK;
        }

        #region Windows Form Designer generated code
        private System.Windows.Forms.Label nameLabel;
        private System.Windows.Forms.TextBox nameTextBox;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Button cancelButton;

        private void InitializeComponent()
        {
            this.nameLabel = new System.Windows.Forms.Label();
            this.nameTextBox = new System.Windows.Forms.TextBox();
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // nameLabel
            // 
            this.nameLabel.Location = new System.Drawing.Point(12, 15);
            this.nameLabel.Name = "nameLabel";
            this.nameLabel.Size = new System.Drawing.Size(80, 20);
            this.nameLabel.Text = "Name";
            // 
            // nameTextBox
            // 
            this.nameTextBox.Location = new System.Drawing.Point(98, 12);
            this.nameTextBox.MaxLength = 248;
            this.nameTextBox.Name = "nameTextBox";
            this.nameTextBox.Size = new System.Drawing.Size(230, 20);
            this.nameTextBox.TabIndex = 0;
            this.nameTextBox.TextChanged += new System.EventHandler(this.nameTextBox_TextChanged);
            // 
            // okButton
            // 
            this.okButton.Location = new System.Drawing.Point(172, 44);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 1;
            this.okButton.Text = "OK";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.okButton_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(253, 44);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 2;
            this.cancelButton.Text = "Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // RenameDevice
            // 
            this.AcceptButton = this.okButton;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(340, 79);
            this.Controls.Add(this.nameLabel);
            this.Controls.Add(this.nameTextBox);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.cancelButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RenameDevice";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Rename pen";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
