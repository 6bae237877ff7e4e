/*
 * Supplies the authentication-key panel: editable combo boxes for a domain and a key name, and a
 * read-only PUK box. The lists and the PUK come from AuthenticationKeyStore, which is loaded fresh
 * on every update and every text change, so the panel never holds a cached copy.
 * penKeyLoaderControl wraps LoadAuthControl and exposes the trimmed domain and key name as new
 * small objects. ValidateData requires both of them to be non-empty.
 */
using System;
using System.Windows.Forms;

namespace penDirector
{
    /// <summary>
    /// Combo box that takes typed text as well as a choice from its list.
    /// </summary>
    public class freeComboBox : ComboBox
    {
        public freeComboBox()
        {
            // DropDown lets the user type, so Text can hold a name that is not in the list.
            DropDownStyle = ComboBoxStyle.DropDown;
        }
    }

    /// <summary>
    /// The prototype certificate's domain, whose authentication key is loaded.
    /// </summary>
    internal class PrototypeCertificate
    {
        public string domainName;
    }

    /// <summary>
    /// The name of the authentication key loaded to the pen.
    /// </summary>
    internal class AuthenticationKey
    {
        public string authKeyName;
    }

    /// <summary>
    /// Domain, key name and the key's PUK code (shown when the key exists in the store).
    /// </summary>
    internal class LoadAuthControl : UserControl
    {
        internal freeComboBox domainComboBox;
        internal freeComboBox keyNameComboBox;
        internal TextBox pukCodeTextBox;
        private Label domainLabel;
        private Label keyNameLabel;
        private Label pukLabel;

        public LoadAuthControl()
        {
            InitializeComponent();
            LanguageChanged();
            // Starts with an empty domain and key name, while the domain list is filled from the
            // store.
            UpdateLoadAuthControl(new KeyPair("", ""));
        }

        public void LanguageChanged()
        {
            domainLabel.Text = penDirectorApp.LocalizationManager.GetString("ID_PENKEYLOADER_DOMAIN");
            keyNameLabel.Text = penDirectorApp.LocalizationManager.GetString("ID_PENKEYLOADER_KEY_NAME");
            pukLabel.Text = penDirectorApp.LocalizationManager.GetString("ID_PENKEYLOADER_PUK");
        }

        /// <summary>
        /// Fills the lists from the key store and shows the given domain and key with its PUK.
        /// </summary>
        public void UpdateLoadAuthControl(KeyPair keyPair)
        {
            AuthenticationKeyStore store = AuthenticationKeyStore.Load();
            domainComboBox.Items.Clear();
            domainComboBox.Items.AddRange(store.Domains.ToArray());
            // Setting Text raises TextChanged when the value changes, so the key list and the PUK
            // refresh once here. They refresh again on the next two lines, after the key name is
            // in place.
            domainComboBox.Text = keyPair.DomainName;
            keyNameComboBox.Text = keyPair.KeyName;
            UpdateKeys(store);
        }

        public void Clear()
        {
            UpdateLoadAuthControl(new KeyPair("", ""));
        }

        private void UpdateKeys(AuthenticationKeyStore store)
        {
            // The typed key name is saved and put back around the list refresh, so a name that is
            // not in the list is kept.
            string keyName = keyNameComboBox.Text;
            keyNameComboBox.Items.Clear();
            keyNameComboBox.Items.AddRange(store.KeyNames(domainComboBox.Text).ToArray());
            keyNameComboBox.Text = keyName;
            // GetPuk returns null for an unknown domain and key pair, and the box then shows
            // empty.
            pukCodeTextBox.Text = store.GetPuk(domainComboBox.Text, keyNameComboBox.Text) ?? "";
        }

        private void domainComboBox_TextChanged(object sender, EventArgs e)
        {
            UpdateKeys(AuthenticationKeyStore.Load());
        }

        private void keyNameComboBox_TextChanged(object sender, EventArgs e)
        {
            // Only the PUK follows a key-name edit; the lists are left as they are.
            pukCodeTextBox.Text = AuthenticationKeyStore.Load().GetPuk(domainComboBox.Text, keyNameComboBox.Text) ?? "";
        }

        private void InitializeComponent()
        {
            this.domainLabel = new System.Windows.Forms.Label();
            this.keyNameLabel = new System.Windows.Forms.Label();
            this.pukLabel = new System.Windows.Forms.Label();
            this.domainComboBox = new penDirector.freeComboBox();
            this.keyNameComboBox = new penDirector.freeComboBox();
            this.pukCodeTextBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            this.domainLabel.Location = new System.Drawing.Point(0, 3);
            this.domainLabel.Size = new System.Drawing.Size(120, 20);
            this.domainLabel.Text = "Domain";
            this.domainComboBox.Location = new System.Drawing.Point(126, 0);
            this.domainComboBox.Name = "domainComboBox";
            this.domainComboBox.Size = new System.Drawing.Size(250, 21);
            this.domainComboBox.TabIndex = 0;
            this.domainComboBox.TextChanged += new System.EventHandler(this.domainComboBox_TextChanged);
            this.keyNameLabel.Location = new System.Drawing.Point(0, 30);
            this.keyNameLabel.Size = new System.Drawing.Size(120, 20);
            this.keyNameLabel.Text = "Key name";
            this.keyNameComboBox.Location = new System.Drawing.Point(126, 27);
            this.keyNameComboBox.Name = "keyNameComboBox";
            this.keyNameComboBox.Size = new System.Drawing.Size(250, 21);
            this.keyNameComboBox.TabIndex = 1;
            this.keyNameComboBox.TextChanged += new System.EventHandler(this.keyNameComboBox_TextChanged);
            this.pukLabel.Location = new System.Drawing.Point(0, 57);
            this.pukLabel.Size = new System.Drawing.Size(120, 20);
            this.pukLabel.Text = "PUK code";
            this.pukCodeTextBox.Location = new System.Drawing.Point(126, 54);
            this.pukCodeTextBox.Name = "pukCodeTextBox";
            this.pukCodeTextBox.ReadOnly = true;
            this.pukCodeTextBox.Size = new System.Drawing.Size(250, 20);
            this.pukCodeTextBox.TabIndex = 2;
            this.Controls.Add(this.domainLabel);
            this.Controls.Add(this.domainComboBox);
            this.Controls.Add(this.keyNameLabel);
            this.Controls.Add(this.keyNameComboBox);
            this.Controls.Add(this.pukLabel);
            this.Controls.Add(this.pukCodeTextBox);
            this.Name = "LoadAuthControl";
            this.Size = new System.Drawing.Size(380, 78);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }

    /// <summary>
    /// penKeyLoader's panel for the authentication modes: info text and the key to load. A key
    /// without a PUK code is made by SettingsForm before the job starts.
    /// </summary>
    internal class penKeyLoaderControl : UserControl
    {
        internal Label labelInfo;
        internal LoadAuthControl loadAuthControl;

        public penKeyLoaderControl()
        {
            this.labelInfo = new System.Windows.Forms.Label();
            this.loadAuthControl = new LoadAuthControl();
            this.SuspendLayout();
            this.labelInfo.Location = new System.Drawing.Point(8, 4);
            this.labelInfo.Size = new System.Drawing.Size(380, 32);
            this.loadAuthControl.Location = new System.Drawing.Point(8, 40);
            this.Controls.Add(this.labelInfo);
            this.Controls.Add(this.loadAuthControl);
            this.Name = "penKeyLoaderControl";
            this.Size = new System.Drawing.Size(392, 122);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Returns the inner text box itself, so callers read and write the real PUK field.
        /// </summary>
        internal TextBox pukCode
        {
            get { return loadAuthControl.pukCodeTextBox; }
        }

        internal PrototypeCertificate certificate
        {
            // Each read builds a new object from the trimmed text, so " abc " becomes "abc".
            get { return new PrototypeCertificate { domainName = loadAuthControl.domainComboBox.Text.Trim() }; }
        }

        internal AuthenticationKey authentication
        {
            get { return new AuthenticationKey { authKeyName = loadAuthControl.keyNameComboBox.Text.Trim() }; }
        }

        /// <summary>
        /// A domain and a key name are needed.
        /// </summary>
        public bool ValidateData()
        {
            // Because of the trimming, a domain of "  " has length 0 and fails here, as does an
            // empty key name.
            if (certificate.domainName.Length == 0 || authentication.authKeyName.Length == 0)
            {
                MessageBox.Show(penDirectorApp.LocalizationManager.GetString("ID_PENKEYLOADER_NO_KEY"));
                return false;
            }
            return true;
        }
    }
}
