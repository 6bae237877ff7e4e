/*
 * Shows a modal prompt that asks for a pen's password, unlocks the pen through its security
 * interface, and can save the serial and password to an encrypted local file. The constructor
 * wires localization, reads the save-password settings, fills the title and hint from the pen, and
 * subscribes to pen disconnection. A successful unlock can notify the settings tab and start
 * synchronization. Closing the form, whether by a button, a disconnect or otherwise, removes both
 * event subscriptions and tells the main form the dialog is gone.
 */
using System;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using MelnoRel;
using penDirectorLogic;
using PenManager = penDirectorLogic.PenManager;

namespace penDirector
{
	/// <summary>
	/// Any close of the form reaches UnlockPenDlg_FormClosing, so cleanup belongs there and not in
	/// the button handlers.
	/// </summary>
	public class UnlockPenDlg : PersistentForm
	{
        protected Evmetix.LocalizationLibrary.LanguageManager _localizationManager;
        protected IPenSecurity _penSecurity;
        protected string _penSerial;
        /// <summary>
        /// Kept so that Unsubscribe removes the same delegate instance that Subscribe added, and so
        /// that a second Unsubscribe does nothing.
        /// </summary>
        private PenDisconnectHandler DisconnectHandler;
        /// <summary>
        /// Localization id for the extra reason text shown after the warning; empty or null adds
        /// nothing.
        /// </summary>
        private string _unlockReasonIdStr;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label lblWarning;
        private System.Windows.Forms.Label lblPasswordHint;
        private System.Windows.Forms.Label lblPassword;
        private System.Windows.Forms.CheckBox chbSavePassword;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblPasswordHintValue;
        private System.Windows.Forms.TextBox edtPassword;
		/// <summary>
		/// When false, a successful unlock skips the settings tab notification and the
		/// synchronization run.
		/// </summary>
		private bool _synchronize = true;

        public UnlockPenDlg(IPen pen, bool synchronize)
        {
            InitializeComponent();
            _synchronize = synchronize;
            try
            {
                // add language change capability
                _localizationManager = penDirectorApp.LocalizationManager;
                _localizationManager.ChangeLanguage += localizationManager_ChangeLanguage;
                // Called once by hand so the labels are localized before the first language change
                // event.
                localizationManager_ChangeLanguage();
            }
            catch (LanguageException e)
            {
                MessageBox.Show(e.Message);
            }
            CheckSavePasswordSettings();
            try
            {
                // A failure anywhere in this block is logged and the dialog still opens; Subscribe
                // runs only if every earlier step here succeeded.
                _penSecurity = pen as IPenSecurity; //need to have access to IPenSecurity interface
                _penSerial = pen.GetId();
                SetUnlockDlgTitle();
                lblPasswordHintValue.Text = _penSecurity.GetPasswordHint();
                Subscribe();
            }
            catch (Exception e)
            {
                CommonLogging.FileLoggerImpl.Instance.error("Failed to get pen serial and password hint", e);
            }
            // OK stays disabled until edtPassword_TextChanged sees at least one character.
            btnOK.Enabled = false;
            CancelButton = btnCancel;
            // With an empty password, Enter closes the dialog; edtPassword_TextChanged switches it
            // to OK once text is typed.
            AcceptButton = btnCancel;
            InitializePosition();
            EvmetixBanner banner = new EvmetixBanner(this, (string)penDirectorSettings.Instance.GetProperty("PathToLogo"), penDirector.Properties.Resources.Evmetix_penDirector_banner_408x36);
            banner.Apply();
        }

        protected void CheckSavePasswordSettings()
        {
            chbSavePassword.Enabled = (bool)penDirectorSettings.Instance.GetProperty("SavePenPasswordEnabled");
            chbSavePassword.Checked = (bool)penDirectorSettings.Instance.GetProperty("SavePenPassword");
        }

        /// <summary>
        /// Returns true when the pen may be used: protection is overridden, the pen is not locked
        /// or has no security interface, or the user unlocked it in the dialog.
        /// </summary>
        public static bool CanProceedWithPasswordProtection(Evmetix.Live.PenAccess.Client.IPen penToProcess, bool checkProperty)
        {
            Property OverridePasswordProtectionEnabled = penDirectorSettings.Instance.GetProperty("OverridePasswordProtectionEnabled");
            // With checkProperty true and the setting missing or true, the pen is not even
            // queried.
            if (checkProperty && ((object)OverridePasswordProtectionEnabled == null || (bool)OverridePasswordProtectionEnabled))
            {
                return true;
            }
			var penSecurity = penToProcess as IPenSecurity;
            if (penSecurity != null && penSecurity.IsLocked())
            {
                UnlockPenDlg dlg = new UnlockPenDlg(penToProcess, false);
                // Blocks until the dialog closes; synchronization is off here because the caller
                // continues with the pen itself.
                dlg.ShowDialog();
            }
            else
            {
                return true;
            }
            // Asks the pen again, so a cancelled dialog or failed unlock returns false.
            return !penSecurity.IsLocked();
        }

        private void localizationManager_ChangeLanguage()
        {
            SetUnlockDlgTitle();
            // With no reason id the text ends in a trailing space, e.g. "<TEXT1> ".
            lblWarning.Text = _localizationManager.GetString("ID_UNLOCK_UNLOCK_TEXT1") + " " + (String.IsNullOrEmpty(_unlockReasonIdStr) ? String.Empty : _localizationManager.GetString(_unlockReasonIdStr));
            lblPasswordHint.Text = _localizationManager.GetString("ID_UNLOCK_PASSWORD_HINT"); 
            lblPassword.Text = _localizationManager.GetString("ID_UNLOCK_PASSWORD");
            chbSavePassword.Text = _localizationManager.GetString("ID_UNLOCK_CHECK_REMEMBER");
            btnOK.Text = _localizationManager.GetString("ID_UNLOCK_BUTTON_UNLOCK");
            btnCancel.Text = _localizationManager.GetString("ID_UNLOCK_BUTTON_CLOSE");
        }

        private void SetUnlockDlgTitle()
        {
            // E.g. a localized title "Unlock pen" and serial "A1" give "Unlock pen A1"; an empty
            // serial leaves a trailing space.
            Text = String.Format("{0} {1}", _localizationManager.GetString("ID_UNLOCK_TITLE"), _penSerial);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            try
            {
                // Any exception here skips saving, synchronization and closing, so the dialog
                // stays open for another try.
                _penSecurity.Unlock(edtPassword.Text);
                if (chbSavePassword.Checked)
                {
                    // The plain text is "serial:password", e.g. "A1:secret", encrypted and then
                    // added to the file under local application data.
                    byte[] arrEnc = penDirectorLogic.Utils.EncryptString(_penSerial + ":" + edtPassword.Text);
                    Utils.AddByteArrayToFile(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\Evmetix\penDirector\appdata.dat",arrEnc);
                }
            }
            catch (PenException penEx)
            {
                // Both not-connected codes get their own message; every other pen error is
                // reported as a wrong password.
                if (penEx.ErrorCode == Evmetix.Live.PenAccess.Common.PEN_ERROR.PEN_ERROR_NOT_CONNECTED
                    || penEx.ErrorCode == Evmetix.Live.PenAccess.Common.PEN_ERROR.PEN_ERROR_EVMETIX_E_PEN_NOT_CONNECTED)
                {
                    MessageBox.Show(_localizationManager.GetString("IDS_EVMETIX_E_PEN_NOT_CONNECTED"));
                }
                else
                {
                    MessageBox.Show(_localizationManager.GetString("IDS_WRONG_PASSWORD"));
                }
                // Selecting the text lets the user type over the rejected password at once.
                edtPassword.SelectAll();
                edtPassword.Focus();
                return;
            }
            catch (Exception exc)
            {
                CommonLogging.FileLoggerImpl.Instance.error("Unexpected exception in UnlockPenDlg.btnOK_Click", exc);
                return;
            }
            
			// Runs only after Unlock returned without an exception.
			if(_synchronize)
			{
                if (penDirectorApp.MainForm.PageSheet != null)
                {
                    penDirectorApp.MainForm.PageSheet.NotifyTab(typeof(PenSettingsTab), new SheetPageNotifyArgs(SheetPageNotifyArgs.SheetPageEvent.SheetPageUnlocked, _penSerial));
                }
                // The pen was stored as IPenSecurity, so it is cast back to reach the
                // synchronization call.
                var pen = _penSecurity as IPen;
				if (pen != null)
				{
                    penDirectorApp.MainForm.RunSynchronizationForPen(pen);
				}
			}
                
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void edtPassword_TextChanged(object sender, EventArgs e)
        {
            // Keeps the Enter key and the cancel caption in step with whether a password has been
            // typed.
            if (edtPassword.Text.Length == 0)
            {
                btnOK.Enabled = false;
                AcceptButton = btnCancel;
                btnCancel.Text = _localizationManager.GetString("IDS_BT_NAME_CLOSE");
            }
            else
            {
                btnOK.Enabled = true;
                AcceptButton = btnOK;
                btnCancel.Text = _localizationManager.GetString("IDS_BT_NAME_CANCEL");
            }
        }

        protected void Subscribe()
        {
            //subscribe to pen disconnected event
            DisconnectHandler = new PenDisconnectHandler(PenDisconnectedHandler);
            // PenManager.PenDisconnected is a static event, so the handler must be removed on
            // close or the closed form stays reachable.
            PenManager.PenDisconnected += DisconnectHandler;
        }

        protected void Unsubscribe()
        {
            if (DisconnectHandler != null)
            {
                // Set to null so a repeated call does not try to remove the handler twice.
                PenManager.PenDisconnected -= DisconnectHandler;
                DisconnectHandler = null;
            }
        }

        private void PenDisconnectedHandler(IPen pen)
        {
            // The disconnect event can arrive on another thread; the form is touched only through
            // this invoke helper.
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                // Reference comparison; disconnects of other pens are ignored.
                if (pen == _penSecurity)
                {
                    DialogResult = DialogResult.Cancel;
                    Close();
                }
            }));
        }

        private void UnlockPenDlg_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Both subscriptions point back at this form and are removed here on every close.
            Unsubscribe();
            _localizationManager.ChangeLanguage -= localizationManager_ChangeLanguage;
            // Tracked by serial, so the main form can drop its entry for this pen.
            penDirectorApp.MainForm.RemoveUnlockDialogFromTrackList(_penSerial); //alert main form that unlock dialog was removed
        }

        public string UnlockReasonIdStr
        {
            set
            {
                // Set after construction, so the warning is rebuilt here as well as on language
                // change.
                _unlockReasonIdStr = value;
                lblWarning.Text = _localizationManager.GetString("ID_UNLOCK_UNLOCK_TEXT1") + " " + (String.IsNullOrEmpty(_unlockReasonIdStr) ? String.Empty :  _localizationManager.GetString(_unlockReasonIdStr));
            }
        }
		
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				// Releases designer components when the form is disposed explicitly.
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		#region Windows Defined Elements
		/// <summary>
		/// Designer layout; edtPassword has tab index 1, so the password box gets focus first.
		/// </summary>
		private void InitializeComponent()
		{
		    var resources = new System.ComponentModel.ComponentResourceManager(typeof(UnlockPenDlg));
            lblWarning = new System.Windows.Forms.Label();
            lblPasswordHint = new System.Windows.Forms.Label();
            lblPassword = new System.Windows.Forms.Label();
            chbSavePassword = new System.Windows.Forms.CheckBox();
            btnOK = new System.Windows.Forms.Button();
            btnCancel = new System.Windows.Forms.Button();
            lblPasswordHintValue = new System.Windows.Forms.Label();
            edtPassword = new System.Windows.Forms.TextBox();
            SuspendLayout();
            // 
            // lblWarning
            // 
            lblWarning.Location = new System.Drawing.Point(9, 23);
            lblWarning.Name = "lblWarning";
            lblWarning.Size = new System.Drawing.Size(379, 41);
            lblWarning.TabIndex = 5;
            lblWarning.Text = "Pen is password protected. Enter password";
            // 
            // lblPasswordHint
            // 
            lblPasswordHint.Location = new System.Drawing.Point(9, 64);
            lblPasswordHint.Name = "lblPasswordHint";
            lblPasswordHint.Size = new System.Drawing.Size(120, 23);
            lblPasswordHint.TabIndex = 6;
            lblPasswordHint.Text = "Password hint:";
            // 
            // lblPassword
            // 
            lblPassword.Location = new System.Drawing.Point(9, 91);
            lblPassword.Name = "lblPassword";
            lblPassword.Size = new System.Drawing.Size(117, 20);
            lblPassword.TabIndex = 7;
            lblPassword.Text = "Password:";
            // 
            // chbSavePassword
            // 
            chbSavePassword.AutoSize = true;
            chbSavePassword.Location = new System.Drawing.Point(9, 129);
            chbSavePassword.Name = "chbSavePassword";
            chbSavePassword.Size = new System.Drawing.Size(131, 17);
            chbSavePassword.TabIndex = 2;
            chbSavePassword.Text = "Save password on PC";
            chbSavePassword.UseVisualStyleBackColor = true;
            // 
            // btnOK
            // 
            btnOK.Location = new System.Drawing.Point(230, 126);
            btnOK.Name = "btnOK";
            btnOK.Size = new System.Drawing.Size(75, 23);
            btnOK.TabIndex = 3;
            btnOK.Text = "OK";
            btnOK.UseVisualStyleBackColor = true;
            btnOK.Click += btnOK_Click;
            // 
            // btnCancel
            // 
            btnCancel.Location = new System.Drawing.Point(318, 126);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 4;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // 
            // lblPasswordHintValue
            // 
            lblPasswordHintValue.Location = new System.Drawing.Point(137, 64);
            lblPasswordHintValue.Name = "lblPasswordHintValue";
            lblPasswordHintValue.Size = new System.Drawing.Size(256, 23);
            lblPasswordHintValue.TabIndex = 6;
            // 
            // edtPassword
            // 
            edtPassword.Location = new System.Drawing.Point(137, 90);
            edtPassword.Name = "edtPassword";
            edtPassword.PasswordChar = '*';
            edtPassword.Size = new System.Drawing.Size(256, 20);
            edtPassword.TabIndex = 1;
            edtPassword.TextChanged += edtPassword_TextChanged;
            // 
            // UnlockPenDlg
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(400, 163);
            Controls.Add(edtPassword);
            Controls.Add(lblPasswordHintValue);
            Controls.Add(btnCancel);
            Controls.Add(btnOK);
            Controls.Add(chbSavePassword);
            Controls.Add(lblPassword);
            Controls.Add(lblPasswordHint);
            Controls.Add(lblWarning);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "UnlockPenDlg";
            Text = "Unlock pen";
            FormClosing += UnlockPenDlg_FormClosing;
            ResumeLayout(false);
            PerformLayout();

        }
		#endregion
	}
}
