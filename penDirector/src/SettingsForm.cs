/*
 * Adds a key to the authentication key store after the user picks a domain and a key name. The two
 * lists hold the stored entries plus the pair passed in. Adding reloads the store, creates a PUK
 * only if that pair has none, saves the file and ends with OK. No selection or any error ends with
 * Cancel. Calling SelectAddNewKey before the form loads makes the Load handler add the key without
 * the button.
 */
using System;
using System.Windows.Forms;
using CommonLogging;

namespace penDirector
{
    /// <summary>
    /// Adds an authentication key to the key store: the domain (domainNameBox) and key name
    /// (pukComboBox) chosen get a new PUK code. After SelectAddNewKey the key is added as soon
    /// as the form loads, and DialogResult tells whether it was.
    /// </summary>
    internal class SettingsForm : Form
    {
        private bool _addNewKey;

        public SettingsForm(KeyPair keyPair)
        {
            InitializeComponent();
            Text = penDirectorApp.LocalizationManager.GetString("ID_PENKEYLOADER_SETTINGS");
            addKeyButton.Text = penDirectorApp.LocalizationManager.GetString("ID_PENKEYLOADER_ADD_KEY");
            cancelButton.Text = penDirectorApp.LocalizationManager.GetString("ID_MAIN_CANCEL");

            // The lists hold the stored domains and keys plus the pair asked for.
            AuthenticationKeyStore store = AuthenticationKeyStore.Load();
            // The key-name list holds only the names of the domain passed in, not of whichever
            // domain is picked later.
            foreach (string domain in store.Domains)
                domainNameBox.Items.Add(domain);
            // The Contains checks keep the passed pair from being listed twice when it is already
            // stored.
            if (!domainNameBox.Items.Contains(keyPair.DomainName))
                domainNameBox.Items.Add(keyPair.DomainName);
            foreach (string name in store.KeyNames(keyPair.DomainName))
                pukComboBox.Items.Add(name);
            if (!pukComboBox.Items.Contains(keyPair.KeyName))
                pukComboBox.Items.Add(keyPair.KeyName);
        }

        /// <summary>
        /// Makes the form add the selected key when it loads.
        /// </summary>
        public void SelectAddNewKey()
        {
            _addNewKey = true;
        }

        private void AddSelectedKey()
        {
            // SelectedIndex is -1 while nothing is chosen, so this ends with Cancel before any
            // null item reaches the store.
            if (domainNameBox.SelectedIndex < 0 || pukComboBox.SelectedIndex < 0)
            {
                DialogResult = DialogResult.Cancel;
                return;
            }
            try
            {
                // Reloading right before Save means the file written holds the entries as they are
                // now plus the new one.
                AuthenticationKeyStore store = AuthenticationKeyStore.Load();
                store.AddKey((string)domainNameBox.SelectedItem, (string)pukComboBox.SelectedItem);
                store.Save();
                DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                // Load and Save errors, such as a file that cannot be written, are logged and
                // reported as Cancel.
                FileLoggerImpl.Instance.error("Failed to add the authentication key", ex);
                DialogResult = DialogResult.Cancel;
            }
        }

        private void SettingsForm_Load(object sender, EventArgs e)
        {
            // The flag is set only by SelectAddNewKey, so a plain show waits for the button.
            if (_addNewKey)
            {
                AddSelectedKey();
            }
        }

        private void addKeyButton_Click(object sender, EventArgs e)
        {
            AddSelectedKey();
            // Close ends the form however it was shown, and DialogResult keeps the outcome of the
            // add.
            Close();
        }

        #region Windows Form Designer generated code
        private freeComboBox domainNameBox;
        private freeComboBox pukComboBox;
        private Button addKeyButton;
        private Button cancelButton;

        private void InitializeComponent()
        {
            this.domainNameBox = new penDirector.freeComboBox();
            this.pukComboBox = new penDirector.freeComboBox();
            this.addKeyButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.domainNameBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.domainNameBox.Location = new System.Drawing.Point(12, 12);
            this.domainNameBox.Name = "domainNameBox";
            this.domainNameBox.Size = new System.Drawing.Size(250, 21);
            this.domainNameBox.TabIndex = 0;
            this.pukComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.pukComboBox.Location = new System.Drawing.Point(12, 39);
            this.pukComboBox.Name = "pukComboBox";
            this.pukComboBox.Size = new System.Drawing.Size(250, 21);
            this.pukComboBox.TabIndex = 1;
            this.addKeyButton.Location = new System.Drawing.Point(106, 70);
            this.addKeyButton.Name = "addKeyButton";
            this.addKeyButton.Size = new System.Drawing.Size(75, 23);
            this.addKeyButton.TabIndex = 2;
            this.addKeyButton.Text = "Add key";
            this.addKeyButton.Click += new System.EventHandler(this.addKeyButton_Click);
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Location = new System.Drawing.Point(187, 70);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(75, 23);
            this.cancelButton.TabIndex = 3;
            this.cancelButton.Text = "Cancel";
            this.AcceptButton = this.addKeyButton;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(274, 105);
            this.Controls.Add(this.domainNameBox);
            this.Controls.Add(this.pukComboBox);
            this.Controls.Add(this.addKeyButton);
            this.Controls.Add(this.cancelButton);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SettingsForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "Authentication keys";
            this.Load += new System.EventHandler(this.SettingsForm_Load);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
