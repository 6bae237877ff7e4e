/*
 * Settings page that picks the interface language and opens the support information dialog,
 * penUpgrader, penKeyLoader and the transaction history. The constructor sets the button texts,
 * hides or disables parts according to settings, and fills the language list. A language change
 * only marks the page modified; ApplyData is what switches languages and stores the choice, and
 * Cancel refills the list from the current language. The static ShowSyncHistoryForm methods keep a
 * single history window for all callers, and the tool windows are reused while they stay open.
 */
using System;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using CommonLogging;
using MelnoRel;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// General settings page: the interface language, support information export, penUpgrader,
    /// penKeyLoader and the transaction history. Each part is shown or enabled by its setting.
    /// </summary>
    public class GeneralTab : UserControl, ISheetPage
    {
        /// <summary>
        /// Settings key that ApplyData writes the chosen language's culture code to.
        /// </summary>
        protected static readonly string GUI_LANGUAGE_PROPERTY = "GUILanguage";

        /// <summary>
        /// One transaction history window for the whole program; the tray menu, the balloon and
        /// the dialogs all bring up the same window.
        /// </summary>
        private static TransactionForm _transactionForm;

        private LanguageManager _localizationManager = penDirectorApp.LocalizationManager;

        /// <summary>
        /// Set only by a user change of the language choice and cleared by ApplyData and Cancel;
        /// IsModified reports it.
        /// </summary>
        private bool _isDataModified;
        /// <summary>
        /// Stays null until InitializeData runs, and the change handler skips SetModified while it
        /// is null.
        /// </summary>
        private IPagesSheet _pagesOwner;

        /// <summary>
        /// Each field holds the open tool window so a second click activates it rather than opening
        /// another.
        /// </summary>
        private UpgraderForm _upgraderForm;
        private penKeyLoader _penKeyLoaderForm;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.GroupBox languageBox;
        private System.Windows.Forms.Label languageLabel;
        private System.Windows.Forms.ComboBox languageComboBox;
        private System.Windows.Forms.Button supportInformationBtn;
        private System.Windows.Forms.Button penUpgraderBtn;
        private System.Windows.Forms.Button penKeyLoaderBtn;
        private System.Windows.Forms.Button transactionHistoryBtn;

        public GeneralTab()
        {
            InitializeComponent();

            // Subscribing first and then calling the handler once sets the texts now and again on
            // every later language switch.
            _localizationManager.ChangeLanguage += localizationManager_ChangeLanguage;
            localizationManager_ChangeLanguage();

            PropertyProvider provider = penDirectorSettings.Instance;
            // Unboxing casts: each setting must hold a bool, or the constructor throws
            // InvalidCastException.
            languageComboBox.Enabled = (bool)provider.GetProperty("GUILanguageEnabled");
            supportInformationBtn.Visible = (bool)provider.GetProperty("SupportInformationEnabled");
            penUpgraderBtn.Visible = (bool)provider.GetProperty("PenUpgraderEnabled");
            penKeyLoaderBtn.Visible = (bool)provider.GetProperty("PenKeyLoaderEnabled");

            initLanguages();
        }

        /// <summary>
        /// Opens the transaction history with no transaction highlighted.
        /// </summary>
        public static void ShowSyncHistoryForm()
        {
            ShowSyncHistoryForm(-1);
        }

        /// <summary>
        /// Opens the transaction history, or brings the open one to front, and highlights the
        /// transaction with the given id (-1 highlights none).
        /// </summary>
        public static void ShowSyncHistoryForm(int transactionId)
        {
            // A form that was closed after Show is disposed, so a new one is built in that case.
            if (_transactionForm == null || _transactionForm.IsDisposed)
            {
                _transactionForm = new TransactionForm();
            }
            // The id is set before either branch, so both a newly shown window and one already
            // open receive it.
            _transactionForm.HiglightedTrnsId = transactionId;
            if (_transactionForm.Visible)
            {
                // An already visible window is reconfigured and activated instead of shown again.
                _transactionForm.ConfigureUI();
                _transactionForm.Activate();
            }
            else
            {
                _transactionForm.Show();
            }
        }

        private void localizationManager_ChangeLanguage()
        {
            if (_localizationManager != null)
            {
                languageBox.Text = _localizationManager.GetString("ID_GENERAL_LANGUAGE_GROUP");
                languageLabel.Text = _localizationManager.GetString("ID_GENERAL_LANGUAGE");
                supportInformationBtn.Text = _localizationManager.GetString("ID_GENERAL_SUPPORT_INFO");
                penUpgraderBtn.Text = _localizationManager.GetString("ID_GENERAL_PENUPGRADER");
                penKeyLoaderBtn.Text = _localizationManager.GetString("ID_GENERAL_PENKEYLOADER");
                transactionHistoryBtn.Text = _localizationManager.GetString("IDS_TRANSACTION_HISTORY");
            }
        }

        /// <summary>
        /// Fills the choice with the languages found and selects the current one. The handler is
        /// detached meanwhile, so filling does not mark the page modified.
        /// </summary>
        private void initLanguages()
        {
            languageComboBox.SelectedIndexChanged -= languageComboBox_SelectedIndexChanged;
            languageComboBox.Items.Clear();
            // Languages are matched by CultureCode, not by reference; if current is null or has no
            // match, nothing stays selected after Clear.
            Language current = _localizationManager.GetCurrentLanguage();
            foreach (Language language in _localizationManager.GetLanguagesAvailable())
            {
                int index = languageComboBox.Items.Add(language);
                if (current != null && current.CultureCode == language.CultureCode)
                {
                    languageComboBox.SelectedIndex = index;
                }
            }
            // Reattaching only after the list is filled keeps the programmatic selection above
            // from counting as a user change.
            languageComboBox.SelectedIndexChanged += languageComboBox_SelectedIndexChanged;
        }

        private void languageComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            _isDataModified = true;
            if (_pagesOwner != null)
            {
                _pagesOwner.SetModified();
            }
        }

        private void supportInformationBtn_Click(object sender, EventArgs e)
        {
            // A form shown with ShowDialog is not disposed when it closes, so the using block
            // disposes it.
            using (SupportInformationForm form = new SupportInformationForm())
            {
                form.ShowDialog(this);
            }
        }

        /// <summary>
        /// The tool windows are modeless (penKeyLoader hides itself during batch mode); a second
        /// click brings the open window to front.
        /// </summary>
        private void penUpgraderBtn_Click(object sender, EventArgs e)
        {
            // Closing a modeless form disposes it, so IsDisposed tells whether the stored window
            // can still be reused.
            if (_upgraderForm == null || _upgraderForm.IsDisposed)
            {
                _upgraderForm = new UpgraderForm();
                _upgraderForm.Show();
            }
            // Runs for both a new and an existing window, so the tool window comes to front in
            // either case.
            _upgraderForm.Activate();
        }

        private void penKeyLoaderBtn_Click(object sender, EventArgs e)
        {
            if (_penKeyLoaderForm == null || _penKeyLoaderForm.IsDisposed)
            {
                _penKeyLoaderForm = new penKeyLoader();
                _penKeyLoaderForm.Show();
            }
            _penKeyLoaderForm.Activate();
        }

        private void transactionHistoryBtn_Click(object sender, EventArgs e)
        {
            ShowSyncHistoryForm();
        }

        #region ISheetPage Members

        public string GetName()
        {
            return "ID_GENERAL_TITLE";
        }

        public UserControl GetLayoutControl()
        {
            return this;
        }

        public bool InitializeData(IPagesSheet pagesOwner)
        {
            // Only the owner is stored here; the language list was already filled in the
            // constructor.
            _pagesOwner = pagesOwner;

            return true;
        }

        public bool VerifyData()
        {
            return true;
        }

        /// <summary>
        /// Switches the interface to the chosen language (ChangeLanguage reaches every open
        /// window) and stores it in GUILanguage.
        /// </summary>
        public bool ApplyData()
        {
            // The selection is null when nothing is selected, and then nothing is applied even if
            // the page is marked modified.
            Language language = languageComboBox.SelectedItem as Language;
            if (_isDataModified && language != null)
            {
                // The language is switched before it is saved, so the ChangeLanguage handlers
                // update the open windows at once.
                _localizationManager.SelectLanguage(language);
                penDirectorSettings.Instance.SetProperty(GUI_LANGUAGE_PROPERTY, language.CultureCode);
                FileLoggerImpl.Instance.info(string.Format("GUI language set to {0}", language.CultureCode));
            }
            // The flag is cleared even when nothing was applied, so the page no longer reports
            // itself modified.
            _isDataModified = false;

            return true;
        }

        public void Cancel()
        {
            _isDataModified = false;
            // Refilling the list brings the selection back to the current language and drops the
            // pending choice without marking the page modified.
            initLanguages();
        }

        public bool IsModified()
        {
            return _isDataModified;
        }

        public void ActivePage(IPagesSheet pageSheet)
        {
        }

        public object Notify(object sender, SheetPageNotifyArgs args)
        {
            // On destroy, the handler is removed so the shared LanguageManager no longer calls
            // into this page's controls.
            if (args != null && args.Event == SheetPageNotifyArgs.SheetPageEvent.SheetPageDestroy)
            {
                _localizationManager.ChangeLanguage -= localizationManager_ChangeLanguage;
            }
            return null;
        }

        #endregion

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// The language list's SelectedIndexChanged handler is not wired here; initLanguages
        /// attaches it after the list is filled.
        /// </summary>
        private void InitializeComponent()
        {
            this.languageBox = new System.Windows.Forms.GroupBox();
            this.languageLabel = new System.Windows.Forms.Label();
            this.languageComboBox = new System.Windows.Forms.ComboBox();
            this.supportInformationBtn = new System.Windows.Forms.Button();
            this.penUpgraderBtn = new System.Windows.Forms.Button();
            this.penKeyLoaderBtn = new System.Windows.Forms.Button();
            this.transactionHistoryBtn = new System.Windows.Forms.Button();
            this.languageBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // languageBox
            // 
            this.languageBox.Controls.Add(this.languageLabel);
            this.languageBox.Controls.Add(this.languageComboBox);
            this.languageBox.Location = new System.Drawing.Point(8, 8);
            this.languageBox.Name = "languageBox";
            this.languageBox.Size = new System.Drawing.Size(384, 56);
            this.languageBox.TabIndex = 0;
            this.languageBox.TabStop = false;
            this.languageBox.Text = "Language";
            // 
            // languageLabel
            // 
            this.languageLabel.Location = new System.Drawing.Point(12, 24);
            this.languageLabel.Name = "languageLabel";
            this.languageLabel.Size = new System.Drawing.Size(140, 20);
            this.languageLabel.TabIndex = 0;
            this.languageLabel.Text = "Interface language";
            // 
            // languageComboBox
            // 
            this.languageComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.languageComboBox.Location = new System.Drawing.Point(160, 21);
            this.languageComboBox.Name = "languageComboBox";
            this.languageComboBox.Size = new System.Drawing.Size(212, 21);
            this.languageComboBox.TabIndex = 1;
            // 
            // supportInformationBtn
            // 
            this.supportInformationBtn.Location = new System.Drawing.Point(8, 76);
            this.supportInformationBtn.Name = "supportInformationBtn";
            this.supportInformationBtn.Size = new System.Drawing.Size(188, 23);
            this.supportInformationBtn.TabIndex = 1;
            this.supportInformationBtn.Text = "Support information";
            this.supportInformationBtn.UseVisualStyleBackColor = true;
            this.supportInformationBtn.Click += new System.EventHandler(this.supportInformationBtn_Click);
            // 
            // transactionHistoryBtn
            // 
            this.transactionHistoryBtn.Location = new System.Drawing.Point(204, 76);
            this.transactionHistoryBtn.Name = "transactionHistoryBtn";
            this.transactionHistoryBtn.Size = new System.Drawing.Size(188, 23);
            this.transactionHistoryBtn.TabIndex = 2;
            this.transactionHistoryBtn.Text = "Transaction history";
            this.transactionHistoryBtn.UseVisualStyleBackColor = true;
            this.transactionHistoryBtn.Click += new System.EventHandler(this.transactionHistoryBtn_Click);
            // 
            // penUpgraderBtn
            // 
            this.penUpgraderBtn.Location = new System.Drawing.Point(8, 108);
            this.penUpgraderBtn.Name = "penUpgraderBtn";
            this.penUpgraderBtn.Size = new System.Drawing.Size(188, 23);
            this.penUpgraderBtn.TabIndex = 3;
            this.penUpgraderBtn.Text = "penUpgrader";
            this.penUpgraderBtn.UseVisualStyleBackColor = true;
            this.penUpgraderBtn.Click += new System.EventHandler(this.penUpgraderBtn_Click);
            // 
            // penKeyLoaderBtn
            // 
            this.penKeyLoaderBtn.Location = new System.Drawing.Point(204, 108);
            this.penKeyLoaderBtn.Name = "penKeyLoaderBtn";
            this.penKeyLoaderBtn.Size = new System.Drawing.Size(188, 23);
            this.penKeyLoaderBtn.TabIndex = 4;
            this.penKeyLoaderBtn.Text = "penKeyLoader";
            this.penKeyLoaderBtn.UseVisualStyleBackColor = true;
            this.penKeyLoaderBtn.Click += new System.EventHandler(this.penKeyLoaderBtn_Click);
            // 
            // GeneralTab
            // 
            this.Controls.Add(this.languageBox);
            this.Controls.Add(this.supportInformationBtn);
            this.Controls.Add(this.transactionHistoryBtn);
            this.Controls.Add(this.penUpgraderBtn);
            this.Controls.Add(this.penKeyLoaderBtn);
            this.Name = "GeneralTab";
            this.Size = new System.Drawing.Size(400, 300);
            this.languageBox.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
