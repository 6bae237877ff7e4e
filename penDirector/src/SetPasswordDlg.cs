/*
 * Takes a new password twice, plus a hint, and writes them to the pen held by the base dialog,
 * giving an empty string as the current password. Save is enabled only when both entries match,
 * are not empty and pass CheckPasswordLength on their UTF-8 byte count. DisableDataChange and
 * EnableDataChange let the base class switch Save off and back on. Texts follow language changes,
 * and closing calls Unsubscribe and removes the language handler.
 */
using System;
using System.Text;
using System.Windows.Forms;
using Evmetix.Live.PenAccess.Client;
using Evmetix.LocalizationLibrary;
using CommonLogging;
using penDirectorLogic;

namespace penDirector
{
	/// <summary>
	/// Sets a password on a pen that has none: new password, its confirmation and a hint.
	/// </summary>
	internal class SetPasswordDlg : penDirector.PasswordBaseDlg
	{
		public SetPasswordDlg()
		{
			InitializeComponent();

			_localizationManager = penDirectorApp.LocalizationManager;
			_localizationManager.ChangeLanguage += new ChangeLanguageEvent(this.localizationManager_ChangeLanguage);
			// Called once directly so the texts are localized before any language change happens.
			localizationManager_ChangeLanguage();

			// MaxLength counts characters, while the Save check counts UTF-8 bytes: 31 copies of
			// "é" are 62 bytes.
			edtNewPassword.MaxLength = 31;
			edtConformPassword.MaxLength = 31;

			CancelButton = btnCancel;
			AcceptButton = btnOK;
			// Both boxes start empty, so Save starts off until OnEditChange finds valid input.
			btnOK.Enabled = false;

			this.InitializePosition();
		}

		public override void DisableDataChange()
		{
			btnOK.Enabled = false;
		}

		public override void EnableDataChange()
		{
			// Re-runs the full check instead of simply enabling Save, so re-enabling cannot turn
			// Save on for mismatched or too-short entries.
			OnEditChange(null, null);
		}

		private void localizationManager_ChangeLanguage()
		{
			this.Text = _localizationManager.GetString("ID_SETPASSW_TITLE");
			lblNewPassword.Text = _localizationManager.GetString("ID_CHANGEPASSW_NEW_PASSWORD");
			lblConformPassword.Text = _localizationManager.GetString("ID_CHANGEPASSW_CONFIRM_PASS");
			lblPasswordHint.Text = _localizationManager.GetString("ID_CHANGEPASSW_HINT_PASS");
			btnOK.Text = _localizationManager.GetString("ID_CHANGEPASSW_SAVE");
			btnCancel.Text = _localizationManager.GetString("ID_SETPASSW_BUTTON_CLOSE");
		}

		/// <summary>
		/// Save is on when both entries match, are not empty and are long enough
		/// (PasswordLengthCheck, counted in UTF-8 bytes).
		/// </summary>
		private void OnEditChange(Object sender, System.EventArgs e)
		{
			// For example, "abc" gives 3 bytes and "äbc" gives 4, because "ä" takes two bytes in
			// UTF-8.
			int iLength = Encoding.UTF8.GetBytes(edtNewPassword.Text).Length;
			btnOK.Enabled = (edtNewPassword.Text == edtConformPassword.Text) && iLength > 0 && CheckPasswordLength(iLength);
		}

		private void OnBnClickedButtonSave(object sender, System.EventArgs e)
		{
			// Repeats the match check before anything is written to the pen.
			if (edtNewPassword.Text != edtConformPassword.Text)
			{
				MessageBox.Show(_localizationManager.GetString("IDS_PASS_NOT_CONFIRMED"));
				return;
			}
			try
			{
				// Without a pen nothing is written, yet the dialog still closes with OK.
				if (this.m_Pen != null)
				{
					// No password is set yet, so the current one is empty.
					this.m_Pen.SetPassword("", edtNewPassword.Text, edtPasswordHint.Text);
				}
			}
			catch (Exception ex)
			{
				// The failure is logged with its exception and the method returns early, so the
				// dialog stays open to retry or close.
				FileLoggerImpl.Instance.error("Error when setting pen password.", ex);
				MessageBox.Show(_localizationManager.GetString("IDS_STATUS_FAILED"));
				return;
			}
			DialogResult = DialogResult.OK;
		}

		private void SetPasswordDlg_FormClosing(object sender, FormClosingEventArgs e)
		{
			Unsubscribe();
			// A new delegate removes the handler because delegates for the same method on the same
			// object compare equal.
			_localizationManager.ChangeLanguage -= new ChangeLanguageEvent(localizationManager_ChangeLanguage);
		}

		#region Windows Form Designer generated code
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.TextBox edtPasswordHint;
		private System.Windows.Forms.TextBox edtConformPassword;
		private System.Windows.Forms.TextBox edtNewPassword;
		private System.Windows.Forms.Label lblNewPassword;
		private System.Windows.Forms.Label lblConformPassword;
		private System.Windows.Forms.Label lblPasswordHint;

		private void InitializeComponent()
		{
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.edtPasswordHint = new System.Windows.Forms.TextBox();
			this.edtConformPassword = new System.Windows.Forms.TextBox();
			this.edtNewPassword = new System.Windows.Forms.TextBox();
			this.lblNewPassword = new System.Windows.Forms.Label();
			this.lblConformPassword = new System.Windows.Forms.Label();
			this.lblPasswordHint = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(226, 103);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 4;
			this.btnOK.Text = "Save";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.OnBnClickedButtonSave);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(313, 103);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "Close";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// edtNewPassword
			// 
			this.edtNewPassword.Location = new System.Drawing.Point(160, 16);
			this.edtNewPassword.Name = "edtNewPassword";
			this.edtNewPassword.PasswordChar = '*';
			this.edtNewPassword.Size = new System.Drawing.Size(228, 20);
			this.edtNewPassword.TabIndex = 1;
			this.edtNewPassword.TextChanged += new System.EventHandler(this.OnEditChange);
			// 
			// edtConformPassword
			// 
			this.edtConformPassword.Location = new System.Drawing.Point(160, 41);
			this.edtConformPassword.Name = "edtConformPassword";
			this.edtConformPassword.PasswordChar = '*';
			this.edtConformPassword.Size = new System.Drawing.Size(228, 20);
			this.edtConformPassword.TabIndex = 2;
			this.edtConformPassword.TextChanged += new System.EventHandler(this.OnEditChange);
			// 
			// edtPasswordHint
			// 
			this.edtPasswordHint.Location = new System.Drawing.Point(160, 66);
			this.edtPasswordHint.Name = "edtPasswordHint";
			this.edtPasswordHint.Size = new System.Drawing.Size(228, 20);
			this.edtPasswordHint.TabIndex = 3;
			// 
			// lblNewPassword
			// 
			this.lblNewPassword.Location = new System.Drawing.Point(14, 17);
			this.lblNewPassword.Name = "lblNewPassword";
			this.lblNewPassword.Size = new System.Drawing.Size(130, 19);
			this.lblNewPassword.Text = "New password";
			// 
			// lblConformPassword
			// 
			this.lblConformPassword.Location = new System.Drawing.Point(14, 42);
			this.lblConformPassword.Name = "lblConformPassword";
			this.lblConformPassword.Size = new System.Drawing.Size(130, 19);
			this.lblConformPassword.Text = "Confirm password";
			// 
			// lblPasswordHint
			// 
			this.lblPasswordHint.Location = new System.Drawing.Point(14, 67);
			this.lblPasswordHint.Name = "lblPasswordHint";
			this.lblPasswordHint.Size = new System.Drawing.Size(130, 19);
			this.lblPasswordHint.Text = "Password hint";
			// 
			// SetPasswordDlg
			// 
			this.ClientSize = new System.Drawing.Size(402, 140);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.edtPasswordHint);
			this.Controls.Add(this.edtConformPassword);
			this.Controls.Add(this.edtNewPassword);
			this.Controls.Add(this.lblNewPassword);
			this.Controls.Add(this.lblConformPassword);
			this.Controls.Add(this.lblPasswordHint);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SetPasswordDlg";
			this.ShowIcon = false;
			this.Text = "Set password";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SetPasswordDlg_FormClosing);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
