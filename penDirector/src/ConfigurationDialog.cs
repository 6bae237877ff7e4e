/*
 * Shows and edits a penDirectorConfiguration in a fixed dialog. Assigning Configuration copies its
 * name, transfer properties and subscribed addresses into the controls. While it does so, _loading
 * keeps those assignments from counting as edits, and it disables each control whose value is
 * read-only. Any later change in a control sets _modified. OK validates the trimmed input with
 * CheckValues and writes it back into the same configuration object, while an unmodified OK closes
 * at once. WasModified then lets the opener tell a stored change from Cancel or an unchanged OK.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using CommonLogging;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Edits one pen data transfer configuration: name, storage folder, store file, URL, transfer
    /// type and subscribed page addresses. OK writes the values into the configuration, hands it
    /// to ConfigurationManager (a new one is added, an edited one replaces its old name) and
    /// saves the configuration file.
    /// </summary>
    public class ConfigurationDialog : PersistentForm
    {
        private LanguageManager _localizationManager = penDirectorApp.LocalizationManager;
        private penDirectorConfiguration _configuration;
        /// <summary>
        /// Set by user edits or by SetModified; while false, OK closes without checking or saving
        /// anything.
        /// </summary>
        private bool _modified;
        /// <summary>
        /// True only while the Configuration setter fills the controls, so the change events it
        /// triggers are not taken as edits.
        /// </summary>
        private bool _loading;

        public ConfigurationDialog()
        {
            InitializeComponent();

            // The enum values themselves are the items, so okButton_Click casts SelectedItem
            // straight back, and typeComboBox_Format supplies the shown text.
            typeComboBox.Items.Add(TransferProperties.TransferType.simplePost);
            typeComboBox.Items.Add(TransferProperties.TransferType.adppPost);

            localizationManager_ChangeLanguage();
            InitializePosition();
        }

        /// <summary>
        /// The configuration shown. Setting it fills the controls; after OK it holds the saved
        /// values.
        /// </summary>
        public penDirectorConfiguration Configuration
        {
            get { return _configuration; }
            set
            {
                _configuration = value;
                _loading = true;
                TransferProperties transfer = _configuration.TransferData;
                nameTextBox.Text = _configuration.Name;
                storagePathTextBox.Text = transfer.StorageFolder.StringValue;
                storeFileCheckBox.Checked = transfer.StoreFile.BoolValue;
                urlTextBox.Text = transfer.Url.StringValue;
                // The boxed enum value is matched by equality against the two items added in the
                // constructor.
                typeComboBox.SelectedItem = transfer.Type;
                // Each address goes on its own line; okButton_Click splits them back by line.
                addressesTextBox.Lines = _configuration.SubscribedAdressesData.StringAdresses;

                // A read-only configuration is shown but cannot be changed; single read-only
                // values lock their own control.
                bool readOnly = _configuration.ReadOnly;
                nameTextBox.Enabled = !readOnly;
                // The chained assignment gives the browse button the same enabled state as the
                // folder box.
                storagePathTextBox.Enabled = browseButton.Enabled = !readOnly && !transfer.StorageFolder.ReadOnly;
                storeFileCheckBox.Enabled = !readOnly && !transfer.StoreFile.ReadOnly;
                urlTextBox.Enabled = !readOnly && !transfer.Url.ReadOnly;
                typeComboBox.Enabled = !readOnly && !transfer.RawType.ReadOnly;
                addressesTextBox.Enabled = !readOnly && !_configuration.SubscribedAdressesData.ReadOnly;
                // Cleared only after every control is filled, so edits from here on count.
                _loading = false;
            }
        }

        /// <summary>
        /// Marks the dialog modified, so OK stores the configuration even with no edit (a new
        /// configuration).
        /// </summary>
        public void SetModified(bool modified)
        {
            _modified = modified;
        }

        /// <summary>
        /// True when the dialog was closed with OK and the configuration was stored.
        /// </summary>
        public bool WasModified()
        {
            // Cancel, or an OK that found nothing modified, gives false.
            return _modified && DialogResult == DialogResult.OK;
        }

        private void localizationManager_ChangeLanguage()
        {
            Text = _localizationManager.GetString("ID_CONFIGURATION_TITLE");
            nameLabel.Text = _localizationManager.GetString("ID_PEN_DATA_TRANSFER_NAME");
            storagePathLabel.Text = _localizationManager.GetString("ID_CONFIGURATION_STORAGE_PATH");
            browseButton.Text = _localizationManager.GetString("ID_BROWSE_LABEL");
            storeFileCheckBox.Text = _localizationManager.GetString("ID_CONFIGURATION_STORE_FILE");
            urlLabel.Text = _localizationManager.GetString("ID_CONFIGURATION_URL");
            typeLabel.Text = _localizationManager.GetString("ID_CONFIGURATION_TYPE");
            addressesLabel.Text = _localizationManager.GetString("ID_CONFIGURATION_ADDRESSES");
            okButton.Text = _localizationManager.GetString("ID_MAIN_OK");
            cancelButton.Text = _localizationManager.GetString("ID_MAIN_CANCEL");
        }

        private void Control_Changed(object sender, EventArgs e)
        {
            // Only ever sets the flag; once true, it goes back to false only through SetModified.
            if (!_loading)
            {
                _modified = true;
            }
        }

        private void browseButton_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dialog = new FolderBrowserDialog())
            {
                // The folder dialog opens at the current folder text. Only a confirmed choice
                // replaces that text, which in turn sets _modified through TextChanged.
                dialog.SelectedPath = storagePathTextBox.Text;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    storagePathTextBox.Text = dialog.SelectedPath;
                }
            }
        }

        /// <summary>
        /// Returns the id of the text telling what is wrong, or null when the values can be
        /// stored: a name is needed and must not name another configuration, a stored file needs
        /// a folder, the URL must be absolute and every address must parse.
        /// </summary>
        private string CheckValues(string[] addresses)
        {
            string name = nameTextBox.Text.Trim();
            if (name.Length == 0)
            {
                return "ID_CONFIGURATION_NO_NAME";
            }
            // The configuration being edited is skipped by reference, so it may keep its own name;
            // names are compared exactly, so a difference in case counts as a different name.
            foreach (penDirectorConfiguration conf in ConfigurationManager.Instance.ModifiedConfigurations)
            {
                if (conf != _configuration && conf.Name == name)
                {
                    return "ID_CONFIGURATION_NAME_EXISTS";
                }
            }
            // A folder is required only when files are to be stored there.
            if (storeFileCheckBox.Checked && storagePathTextBox.Text.Trim().Length == 0)
            {
                return "ID_CONFIGURATION_NO_STORAGE_PATH";
            }
            string url = urlTextBox.Text.Trim();
            if (url.Length > 0 && !Uri.IsWellFormedUriString(url, UriKind.Absolute))
            {
                return "ID_CONFIGURATION_WRONG_URL";
            }
            try
            {
                // The list is built only to check the addresses. A malformed address throws
                // WrongPageAddressException; other exceptions are not caught here.
                new PageAddressesList(addresses);
            }
            catch (WrongPageAddressException)
            {
                return "ID_CONFIGURATION_WRONG_ADDRESS";
            }
            return null;
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            // With no edit and no SetModified(true), this closes as accepted and skips validation
            // and the save, so WasModified returns false.
            if (!_modified)
            {
                DialogResult = DialogResult.OK;
                return;
            }

            // Lines are trimmed and blank ones dropped, so lines ' x ', '' and 'y' become x and y,
            // both for checking and for storing.
            List<string> addresses = new List<string>();
            foreach (string line in addressesTextBox.Lines)
            {
                if (line.Trim().Length > 0)
                {
                    addresses.Add(line.Trim());
                }
            }

            // Validation runs before any field of the configuration is written, so a rejected
            // entry leaves it unchanged and the dialog open.
            string error = CheckValues(addresses.ToArray());
            if (error != null)
            {
                MessageBox.Show(_localizationManager.GetString(error));
                return;
            }

            // The previous name is read before the new one is written, because ChangeConfiguration
            // is given both.
            string oldName = _configuration.Name;
            TransferProperties transfer = _configuration.TransferData;
            _configuration.Name = nameTextBox.Text.Trim();
            transfer.StorageFolder.StringValue = storagePathTextBox.Text.Trim();
            transfer.StoreFile.BoolValue = storeFileCheckBox.Checked;
            transfer.Url.StringValue = urlTextBox.Text.Trim();
            transfer.Type = (TransferProperties.TransferType)typeComboBox.SelectedItem;
            List<ReadOnlyElement> elements = new List<ReadOnlyElement>();
            foreach (string address in addresses)
            {
                elements.Add(new ReadOnlyElement() { StringValue = address });
            }
            // The whole address list is replaced by new elements built from the cleaned lines.
            _configuration.SubscribedAdressesData.Addresses = elements.ToArray();

            ConfigurationManager.Instance.ChangeConfiguration(oldName, _configuration);
            ConfigurationManager.Instance.Save();
            FileLoggerImpl.Instance.info(string.Format("Configuration {0} saved", _configuration.Name));

            DialogResult = DialogResult.OK;
        }

        private void typeComboBox_Format(object sender, ListControlConvertEventArgs e)
        {
            // Any type other than simplePost is shown with the ADPP text.
            e.Value = _localizationManager.GetString((TransferProperties.TransferType)e.ListItem == TransferProperties.TransferType.simplePost
                ? "ID_CONFIGURATION_TYPE_SIMPLE" : "ID_CONFIGURATION_TYPE_ADPP");
        }

        #region Windows Form Designer generated code
        private System.Windows.Forms.Label nameLabel;
        private System.Windows.Forms.TextBox nameTextBox;
        private System.Windows.Forms.Label storagePathLabel;
        private System.Windows.Forms.TextBox storagePathTextBox;
        private System.Windows.Forms.Button browseButton;
        private System.Windows.Forms.CheckBox storeFileCheckBox;
        private System.Windows.Forms.Label urlLabel;
        private System.Windows.Forms.TextBox urlTextBox;
        private System.Windows.Forms.Label typeLabel;
        private System.Windows.Forms.ComboBox typeComboBox;
        private System.Windows.Forms.Label addressesLabel;
        private System.Windows.Forms.TextBox addressesTextBox;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Button cancelButton;

        private void InitializeComponent()
        {
            this.nameLabel = new System.Windows.Forms.Label();
            this.nameTextBox = new System.Windows.Forms.TextBox();
            this.storagePathLabel = new System.Windows.Forms.Label();
            this.storagePathTextBox = new System.Windows.Forms.TextBox();
            this.browseButton = new System.Windows.Forms.Button();
            this.storeFileCheckBox = new System.Windows.Forms.CheckBox();
            this.urlLabel = new System.Windows.Forms.Label();
            this.urlTextBox = new System.Windows.Forms.TextBox();
            this.typeLabel = new System.Windows.Forms.Label();
            this.typeComboBox = new System.Windows.Forms.ComboBox();
            this.addressesLabel = new System.Windows.Forms.Label();
            this.addressesTextBox = new System.Windows.Forms.TextBox();
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // nameLabel
            // 
            this.nameLabel.Location = new System.Drawing.Point(12, 15);
            this.nameLabel.Name = "nameLabel";
            this.nameLabel.Size = new System.Drawing.Size(110, 20);
            this.nameLabel.Text = "Name";
            // 
            // nameTextBox
            // 
            this.nameTextBox.Location = new System.Drawing.Point(128, 12);
            this.nameTextBox.Name = "nameTextBox";
            this.nameTextBox.Size = new System.Drawing.Size(300, 20);
            this.nameTextBox.TabIndex = 0;
            this.nameTextBox.TextChanged += new System.EventHandler(this.Control_Changed);
            // 
            // storagePathLabel
            // 
            this.storagePathLabel.Location = new System.Drawing.Point(12, 43);
            this.storagePathLabel.Name = "storagePathLabel";
            this.storagePathLabel.Size = new System.Drawing.Size(110, 20);
            this.storagePathLabel.Text = "Storage folder";
            // 
            // storagePathTextBox
            // 
            this.storagePathTextBox.Location = new System.Drawing.Point(128, 40);
            this.storagePathTextBox.Name = "storagePathTextBox";
            this.storagePathTextBox.Size = new System.Drawing.Size(219, 20);
            this.storagePathTextBox.TabIndex = 1;
            this.storagePathTextBox.TextChanged += new System.EventHandler(this.Control_Changed);
            // 
            // browseButton
            // 
            this.browseButton.Location = new System.Drawing.Point(353, 38);
            this.browseButton.Name = "browseButton";
            this.browseButton.Size = new System.Drawing.Size(75, 23);
            this.browseButton.TabIndex = 2;
            this.browseButton.Text = "Browse...";
            this.browseButton.UseVisualStyleBackColor = true;
            this.browseButton.Click += new System.EventHandler(this.browseButton_Click);
            // 
            // storeFileCheckBox
            // 
            this.storeFileCheckBox.Location = new System.Drawing.Point(128, 66);
            this.storeFileCheckBox.Name = "storeFileCheckBox";
            this.storeFileCheckBox.Size = new System.Drawing.Size(300, 20);
            this.storeFileCheckBox.TabIndex = 3;
            this.storeFileCheckBox.Text = "Store files in the folder";
            this.storeFileCheckBox.CheckedChanged += new System.EventHandler(this.Control_Changed);
            // 
            // urlLabel
            // 
            this.urlLabel.Location = new System.Drawing.Point(12, 95);
            this.urlLabel.Name = "urlLabel";
            this.urlLabel.Size = new System.Drawing.Size(110, 20);
            this.urlLabel.Text = "URL";
            // 
            // urlTextBox
            // 
            this.urlTextBox.Location = new System.Drawing.Point(128, 92);
            this.urlTextBox.Name = "urlTextBox";
            this.urlTextBox.Size = new System.Drawing.Size(300, 20);
            this.urlTextBox.TabIndex = 4;
            this.urlTextBox.TextChanged += new System.EventHandler(this.Control_Changed);
            // 
            // typeLabel
            // 
            this.typeLabel.Location = new System.Drawing.Point(12, 123);
            this.typeLabel.Name = "typeLabel";
            this.typeLabel.Size = new System.Drawing.Size(110, 20);
            this.typeLabel.Text = "Transfer type";
            // 
            // typeComboBox
            // 
            this.typeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.typeComboBox.FormattingEnabled = true;
            this.typeComboBox.Location = new System.Drawing.Point(128, 120);
            this.typeComboBox.Name = "typeComboBox";
            this.typeComboBox.Size = new System.Drawing.Size(300, 21);
            this.typeComboBox.TabIndex = 5;
            this.typeComboBox.Format += new System.Windows.Forms.ListControlConvertEventHandler(this.typeComboBox_Format);
            this.typeComboBox.SelectedIndexChanged += new System.EventHandler(this.Control_Changed);
            // 
            // addressesLabel
            // 
            this.addressesLabel.Location = new System.Drawing.Point(12, 151);
            this.addressesLabel.Name = "addressesLabel";
            this.addressesLabel.Size = new System.Drawing.Size(110, 40);
            this.addressesLabel.Text = "Page addresses";
            // 
            // addressesTextBox
            // 
            this.addressesTextBox.Location = new System.Drawing.Point(128, 148);
            this.addressesTextBox.Multiline = true;
            this.addressesTextBox.Name = "addressesTextBox";
            this.addressesTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.addressesTextBox.Size = new System.Drawing.Size(300, 80);
            this.addressesTextBox.TabIndex = 6;
            this.addressesTextBox.TextChanged += new System.EventHandler(this.Control_Changed);
            // 
            // okButton
            // 
            this.okButton.Location = new System.Drawing.Point(272, 240);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(75, 23);
            this.okButton.TabIndex = 7;
            this.okButton.Text = "OK";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.okButton_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(353, 240);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 8;
            this.cancelButton.Text = "Cancel";
            this.cancelButton.UseVisualStyleBackColor = true;
            // 
            // ConfigurationDialog
            // 
            this.AcceptButton = this.okButton;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(440, 275);
            this.Controls.Add(this.nameLabel);
            this.Controls.Add(this.nameTextBox);
            this.Controls.Add(this.storagePathLabel);
            this.Controls.Add(this.storagePathTextBox);
            this.Controls.Add(this.browseButton);
            this.Controls.Add(this.storeFileCheckBox);
            this.Controls.Add(this.urlLabel);
            this.Controls.Add(this.urlTextBox);
            this.Controls.Add(this.typeLabel);
            this.Controls.Add(this.typeComboBox);
            this.Controls.Add(this.addressesLabel);
            this.Controls.Add(this.addressesTextBox);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.cancelButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ConfigurationDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Configuration";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
