/*
 * A dialog for changing or removing the password of the pen held in m_Pen. OnEditChange runs on
 * every edit in the four text boxes and sets which buttons are enabled and which button Enter
 * triggers. Save and remove send the request to the pen, then delete the locally saved password
 * for that pen's id, and close with OK on success. A PenException is shown as a wrong-password
 * message and keeps the dialog open. Any other error is only logged. Closing detaches the language
 * handler.
 */
using System;

using System.Windows.Forms;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;

using penDirectorLogic;
using Evmetix.LocalizationLibrary;
using CommonLogging;
using System.Text;

namespace penDirector
{
	/// <summary>
	/// Summary description For ChangePasswordDlg.
	/// </summary>
	internal class ChangePasswordDlg : penDirector.PasswordBaseDlg
	{
		#region Constructor/Destructor
		public ChangePasswordDlg()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
			try
			{
				_localizationManager = penDirectorApp.LocalizationManager;
				_localizationManager.ChangeLanguage += new ChangeLanguageEvent(this.localizationManager_ChangeLanguage);
			
				// A LanguageException during setup is shown in a message box, and the dialog still
				// opens with its designer captions.
				localizationManager_ChangeLanguage();
			}
			catch (LanguageException exp)
			{
				MessageBox.Show(exp.Message);
			}

			// Each box is limited to 31 characters. OnEditChange also checks the UTF-8 byte length
			// through CheckPasswordLength, because a non-ASCII character can take several bytes.
			edtCurrentPassword.MaxLength = 31;
			edtConformPassword.MaxLength = 31;
			edtNewPassword.MaxLength = 31;

			CancelButton = btnCancel;
			// Until a current password is typed, Enter triggers the close button.
			AcceptButton = btnCancel;

			btnOK.Enabled = false;

			this.InitializePosition();
            EvmetixBanner evmetixBanner = new EvmetixBanner(this, (string)penDirectorSettings.Instance.GetProperty("PathToLogo"), penDirector.Properties.Resources.Evmetix_penDirector_banner_408x36);
            evmetixBanner.Apply();

		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Interface functions
		/// <summary>
		/// Turns off both buttons that would change the pen. EnableDataChange does not just turn
		/// them back on; it reruns OnEditChange, which recomputes their state from the current
		/// text.
		/// </summary>
		public override void DisableDataChange()
		{
			this.btnOK.Enabled = false;
			this.btnRemovePassword.Enabled = false;
		}

		public override void EnableDataChange()
		{
			OnEditChange(null, null);
		}
		#endregion

		#region Localization functions
		// A new language has been chosen.
		private void localizationManager_ChangeLanguage()
		{
			this.Text = _localizationManager.GetString( "ID_CHANGEPASSW_TITLE" );
			lblCurrentPassword.Text = _localizationManager.GetString( "ID_CHANGEPASSW_CURRENT_PASS" );
			lblNewPassword.Text = _localizationManager.GetString( "ID_CHANGEPASSW_NEW_PASSWORD" );
			lblConformPassword.Text = _localizationManager.GetString( "ID_CHANGEPASSW_CONFIRM_PASS" );
			lblPasswordHint.Text = _localizationManager.GetString( "ID_CHANGEPASSW_HINT_PASS" );
			btnOK.Text = _localizationManager.GetString( "ID_CHANGEPASSW_SAVE" );
			btnCancel.Text = _localizationManager.GetString( "ID_CHANGEPASSW_CLOSE" );
			btnRemovePassword.Text = _localizationManager.GetString( "ID_CHANGEPASSW_REMOVEPASSW" );
		}
		#endregion

		#region Event functions
		/// <summary>
		/// There are three states. If the current password is empty, only close is available and
		/// Enter closes. If new and confirm match, are non-empty and pass the length check, save
		/// and remove are enabled and Enter saves. Otherwise only remove is enabled and Enter
		/// removes. For example, current "x", new "abc" and confirm "ab" gives the third state.
		/// </summary>
		private void OnEditChange( Object sender, System.EventArgs e )
		{
			// no current password - close button...
			if( edtCurrentPassword.Text.Length==0)
			{
				btnCancel.Text = _localizationManager.GetString(  "IDS_BT_NAME_CLOSE" );
				btnOK.Enabled = false;
				btnRemovePassword.Enabled = false;
				AcceptButton = btnCancel;
				return;
			}

			// check if any changes and enable Save 

			int iLength = Encoding.UTF8.GetBytes(edtNewPassword.Text).Length;
			if( (edtNewPassword.Text == edtConformPassword.Text) && 
				iLength > 0 &&
				CheckPasswordLength(iLength)
				)
			{
				btnCancel.Text = _localizationManager.GetString(  "IDS_BT_NAME_CANCEL" );
				btnOK.Enabled = true;
				btnRemovePassword.Enabled = true;
				AcceptButton = btnOK;
			}
			else
			{
				btnOK.Enabled = false;
				btnRemovePassword.Enabled = true;
				AcceptButton = btnRemovePassword;
			}
		}

		/// <summary>
		/// The checks are repeated here regardless of button state. If m_Pen is null, nothing is
		/// sent and the dialog still closes with OK.
		/// </summary>
		private void OnBnClickedButtonSave(object sender, System.EventArgs e)
		{
			// check current pass
			if( edtCurrentPassword.Text.Length==0)
			{
				MessageBox.Show( _localizationManager.GetString( "IDS_WRONG_PASSWORD" ) );
				return ;
			}
			if( edtNewPassword.Text != edtConformPassword.Text)
			{
				MessageBox.Show( _localizationManager.GetString( "IDS_PASS_NOT_CONFIRMED" ) );
				return;
			}

			try
			{
				
				// make the call
				if( this.m_Pen != null )
				{
					this.m_Pen.SetPassword( edtCurrentPassword.Text, edtNewPassword.Text, edtPasswordHint.Text );
					// The saved entry for this pen's id is removed from the local app-data file
					// once the pen accepts the new password.
					penDirectorLogic.Utils.RemoveSavedPasswordFromFile(
						Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) +
						"\\Evmetix\\penDirector\\appdata.dat", ((IPen)m_Pen).GetId());
				}
			}
			catch (PenException)
			{
				// Any PenException is reported as a wrong current password, and the dialog stays
				// open for another try.
				MessageBox.Show( _localizationManager.GetString( "IDS_WRONG_PASSWORD" ) );
				return;
			}
			catch (System.Exception ex)
			{
				// Other failures are logged without a message, and the dialog stays open.
				FileLoggerImpl.Instance.error("Error when setting pen password.", ex);
				return;
			}
			DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Only the current password is needed here; the new and confirm fields are ignored.
		/// </summary>
		private void onRemovePassword(object sender, System.EventArgs e)
		{
			
				// check current pass
			if( edtCurrentPassword.Text.Length==0)
			{
				MessageBox.Show( _localizationManager.GetString( "IDS_WRONG_PASSWORD" ) );
				return ;
			}
			try
			{
				// make the call
				if( this.m_Pen != null )
				{
					this.m_Pen.RemovePassword( edtCurrentPassword.Text );
					penDirectorLogic.Utils.RemoveSavedPasswordFromFile(
						Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) +
						"\\Evmetix\\penDirector\\appdata.dat", ((IPen)m_Pen).GetId());
				}
			}
			catch (PenException)
			{
				MessageBox.Show( _localizationManager.GetString( "IDS_WRONG_PASSWORD" ) );
				return;
			}
			catch (System.Exception ex)
			{
				FileLoggerImpl.Instance.error("Error when removing pen password", ex);
				return ;
			}
			DialogResult = DialogResult.OK;
		}

		protected void OnBnClickedButtonClose(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// The hint box is filled from the pen when the dialog loads; if that fails, the error is
		/// logged and the box keeps its text.
		/// </summary>
		private void ChangePasswordDlg_Load(object sender, EventArgs e)
		{
			try
			{
				if( this.m_Pen != null )
				{
					// password hint
					edtPasswordHint.Text = m_Pen.GetPasswordHint();	
				}
			}
			catch (Exception exp)
			{
				FileLoggerImpl.Instance.error("Failed to get password hint", exp);
			}
		}
		/// <summary>
		/// Removing the handler stops the shared localization manager from calling into this closed
		/// dialog.
		/// </summary>
		private void ChangePasswordDlg_FormClosing(object sender, FormClosingEventArgs e)
		{
			Unsubscribe();
			_localizationManager.ChangeLanguage -= new ChangeLanguageEvent(localizationManager_ChangeLanguage);
		}
		#endregion

		#region Data memebers
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button btnRemovePassword;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.TextBox edtPasswordHint;
		private System.Windows.Forms.TextBox edtConformPassword;
		private System.Windows.Forms.TextBox edtNewPassword;
		private System.Windows.Forms.TextBox edtCurrentPassword;
		private System.Windows.Forms.Label lblNewPassword;
		private System.Windows.Forms.Label lblConformPassword;
		private System.Windows.Forms.Label lblPasswordHint;
		private System.Windows.Forms.Label lblCurrentPassword;
		#endregion

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChangePasswordDlg));
			this.btnRemovePassword = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.edtPasswordHint = new System.Windows.Forms.TextBox();
			this.edtConformPassword = new System.Windows.Forms.TextBox();
			this.edtNewPassword = new System.Windows.Forms.TextBox();
			this.edtCurrentPassword = new System.Windows.Forms.TextBox();
			this.lblNewPassword = new System.Windows.Forms.Label();
			this.lblConformPassword = new System.Windows.Forms.Label();
			this.lblPasswordHint = new System.Windows.Forms.Label();
			this.lblCurrentPassword = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// btnRemovePassword
			// 
			this.btnRemovePassword.Location = new System.Drawing.Point(17, 128);
			this.btnRemovePassword.Name = "btnRemovePassword";
			this.btnRemovePassword.Size = new System.Drawing.Size(127, 23);
			this.btnRemovePassword.TabIndex = 7;
			this.btnRemovePassword.Text = "Remove password";
			this.btnRemovePassword.UseVisualStyleBackColor = true;
			this.btnRemovePassword.Click += new System.EventHandler(this.onRemovePassword);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(226, 128);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 5;
			this.btnOK.Text = "OK";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.OnBnClickedButtonSave);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(313, 128);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 6;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.OnBnClickedButtonClose);
			// 
			// edtPasswordHint
			// 
			this.edtPasswordHint.Location = new System.Drawing.Point(160, 91);
			this.edtPasswordHint.Name = "edtPasswordHint";
			this.edtPasswordHint.Size = new System.Drawing.Size(228, 20);
			this.edtPasswordHint.TabIndex = 4;
			this.edtPasswordHint.TextChanged += new System.EventHandler(this.OnEditChange);
			// 
			// edtConformPassword
			// 
			this.edtConformPassword.Location = new System.Drawing.Point(160, 66);
			this.edtConformPassword.Name = "edtConformPassword";
			this.edtConformPassword.PasswordChar = '*';
			this.edtConformPassword.Size = new System.Drawing.Size(228, 20);
			this.edtConformPassword.TabIndex = 3;
			this.edtConformPassword.TextChanged += new System.EventHandler(this.OnEditChange);
			// 
			// edtNewPassword
			// 
			this.edtNewPassword.Location = new System.Drawing.Point(160, 41);
			this.edtNewPassword.Name = "edtNewPassword";
			this.edtNewPassword.PasswordChar = '*';
			this.edtNewPassword.Size = new System.Drawing.Size(228, 20);
			this.edtNewPassword.TabIndex = 2;
			this.edtNewPassword.TextChanged += new System.EventHandler(this.OnEditChange);
			// 
			// edtCurrentPassword
			// 
			this.edtCurrentPassword.Location = new System.Drawing.Point(160, 16);
			this.edtCurrentPassword.Name = "edtCurrentPassword";
			this.edtCurrentPassword.PasswordChar = '*';
			this.edtCurrentPassword.Size = new System.Drawing.Size(228, 20);
			this.edtCurrentPassword.TabIndex = 1;
			this.edtCurrentPassword.TextChanged += new System.EventHandler(this.OnEditChange);
			// 
			// lblNewPassword
			// 
			this.lblNewPassword.Location = new System.Drawing.Point(14, 42);
			this.lblNewPassword.Name = "lblNewPassword";
			this.lblNewPassword.Size = new System.Drawing.Size(130, 19);
			this.lblNewPassword.TabIndex = 13;
			this.lblNewPassword.Text = "New password";
			// 
			// lblConformPassword
			// 
			this.lblConformPassword.Location = new System.Drawing.Point(14, 67);
			this.lblConformPassword.Name = "lblConformPassword";
			this.lblConformPassword.Size = new System.Drawing.Size(130, 19);
			this.lblConformPassword.TabIndex = 15;
			this.lblConformPassword.Text = "Confirm password";
			// 
			// lblPasswordHint
			// 
			this.lblPasswordHint.Location = new System.Drawing.Point(14, 92);
			this.lblPasswordHint.Name = "lblPasswordHint";
			this.lblPasswordHint.Size = new System.Drawing.Size(130, 19);
			this.lblPasswordHint.TabIndex = 17;
			this.lblPasswordHint.Text = "Password hint";
			// 
			// lblCurrentPassword
			// 
			this.lblCurrentPassword.Location = new System.Drawing.Point(14, 17);
			this.lblCurrentPassword.Name = "lblCurrentPassword";
			this.lblCurrentPassword.Size = new System.Drawing.Size(130, 19);
			this.lblCurrentPassword.TabIndex = 11;
			this.lblCurrentPassword.Text = "Current password";
			// 
			// ChangePasswordDlg
			// 
			this.ClientSize = new System.Drawing.Size(402, 167);
			this.Controls.Add(this.btnRemovePassword);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.edtPasswordHint);
			this.Controls.Add(this.edtConformPassword);
			this.Controls.Add(this.edtNewPassword);
			this.Controls.Add(this.edtCurrentPassword);
			this.Controls.Add(this.lblNewPassword);
			this.Controls.Add(this.lblConformPassword);
			this.Controls.Add(this.lblPasswordHint);
			this.Controls.Add(this.lblCurrentPassword);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ChangePasswordDlg";
			this.Text = "Change password";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ChangePasswordDlg_FormClosing);
			this.Load += new System.EventHandler(this.ChangePasswordDlg_Load);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
