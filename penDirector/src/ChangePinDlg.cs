/*
 * Collects a new Bluetooth PIN twice and, on Save, passes it through SetPin to the pen given by
 * SetPen. Key filtering and disabled shortcuts keep both boxes digit-only. Save is enabled only
 * while both entries match and have at least four digits. A failing SetPin is logged and reported,
 * and the dialog stays open.
 */
using System;
using System.Windows.Forms;
using Evmetix.Live.PenAccess.Client;
using Evmetix.LocalizationLibrary;
using CommonLogging;
using penDirectorLogic;

namespace penDirector
{
	/// <summary>
	/// Changes the Bluetooth PIN of a pen: the new PIN (4 to 16 digits) entered twice, masked when
	/// BTPinCodeMask is set.
	/// </summary>
	internal class ChangePinDlg : PersistentForm
	{
		private LanguageManager _localizationManager = penDirectorApp.LocalizationManager;
		private IPenBluetooth _pen;

		public ChangePinDlg()
		{
			InitializeComponent();

			Text = _localizationManager.GetString("ID_CHANGEPIN_TITLE");
			lblNewPin.Text = _localizationManager.GetString("ID_CHANGEPIN_NEW_PIN");
			lblConfirmPin.Text = _localizationManager.GetString("ID_CHANGEPIN_CONFIRM_PIN");
			btnOK.Text = _localizationManager.GetString("ID_CHANGEPASSW_SAVE");
			btnCancel.Text = _localizationManager.GetString("ID_SETPASSW_BUTTON_CLOSE");

			// GetProperty must return a boxed bool here; any other value makes this cast throw.
			if ((bool)penDirectorSettings.Instance.GetProperty("BTPinCodeMask"))
			{
				edtNewPin.PasswordChar = '*';
				edtConfirmPin.PasswordChar = '*';
			}
			btnOK.Enabled = false;

			InitializePosition();
		}

		public void SetPen(IPenBluetooth pen)
		{
			_pen = pen;
		}

		/// <summary>
		/// Only digits are typed into the PIN boxes; Backspace stays usable.
		/// </summary>
		private void edtPin_KeyPress(object sender, KeyPressEventArgs e)
		{
			// With ShortcutsEnabled false in both boxes, paste and the context menu are off, so
			// typed keys are the only user input this filter has to guard.
			if (!char.IsDigit(e.KeyChar) && e.KeyChar != (char)Keys.Back)
			{
				e.Handled = true;
			}
		}

		private void edtPin_TextChanged(object sender, EventArgs e)
		{
			// Both boxes run this handler: 1234 twice enables Save, while 123 twice or 1234
			// against 1243 does not.
			btnOK.Enabled = edtNewPin.Text.Length >= 4 && edtNewPin.Text == edtConfirmPin.Text;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			try
			{
				// Without SetPen nothing is sent, yet the dialog still closes with OK.
				if (_pen != null)
				{
					_pen.SetPin(edtNewPin.Text);
				}
			}
			catch (Exception ex)
			{
				// Returning here skips DialogResult, so the dialog stays open for another try or
				// Close.
				FileLoggerImpl.Instance.error("Failed to change the pen PIN", ex);
				MessageBox.Show(_localizationManager.GetString("IDS_STATUS_FAILED"));
				return;
			}
			DialogResult = DialogResult.OK;
		}

		#region Windows Form Designer generated code
		private System.Windows.Forms.Label lblNewPin;
		private System.Windows.Forms.Label lblConfirmPin;
		private System.Windows.Forms.TextBox edtNewPin;
		private System.Windows.Forms.TextBox edtConfirmPin;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		private void InitializeComponent()
		{
			this.lblNewPin = new System.Windows.Forms.Label();
			this.lblConfirmPin = new System.Windows.Forms.Label();
			this.edtNewPin = new System.Windows.Forms.TextBox();
			this.edtConfirmPin = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblNewPin
			// 
			this.lblNewPin.Location = new System.Drawing.Point(14, 17);
			this.lblNewPin.Name = "lblNewPin";
			this.lblNewPin.Size = new System.Drawing.Size(130, 19);
			this.lblNewPin.Text = "New PIN";
			// 
			// lblConfirmPin
			// 
			this.lblConfirmPin.Location = new System.Drawing.Point(14, 42);
			this.lblConfirmPin.Name = "lblConfirmPin";
			this.lblConfirmPin.Size = new System.Drawing.Size(130, 19);
			this.lblConfirmPin.Text = "Confirm PIN";
			// 
			// edtNewPin
			// 
			this.edtNewPin.Location = new System.Drawing.Point(160, 16);
			this.edtNewPin.MaxLength = 16;
			this.edtNewPin.Name = "edtNewPin";
			this.edtNewPin.ShortcutsEnabled = false;
			this.edtNewPin.Size = new System.Drawing.Size(140, 20);
			this.edtNewPin.TabIndex = 1;
			this.edtNewPin.TextChanged += new System.EventHandler(this.edtPin_TextChanged);
			this.edtNewPin.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.edtPin_KeyPress);
			// 
			// edtConfirmPin
			// 
			this.edtConfirmPin.Location = new System.Drawing.Point(160, 41);
			this.edtConfirmPin.MaxLength = 16;
			this.edtConfirmPin.Name = "edtConfirmPin";
			this.edtConfirmPin.ShortcutsEnabled = false;
			this.edtConfirmPin.Size = new System.Drawing.Size(140, 20);
			this.edtConfirmPin.TabIndex = 2;
			this.edtConfirmPin.TextChanged += new System.EventHandler(this.edtPin_TextChanged);
			this.edtConfirmPin.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.edtPin_KeyPress);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(144, 74);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 3;
			this.btnOK.Text = "Save";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(225, 74);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 4;
			this.btnCancel.Text = "Close";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// ChangePinDlg
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(314, 110);
			this.Controls.Add(this.lblNewPin);
			this.Controls.Add(this.lblConfirmPin);
			this.Controls.Add(this.edtNewPin);
			this.Controls.Add(this.edtConfirmPin);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ChangePinDlg";
			this.ShowIcon = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Change PIN";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
