namespace penDirector
{
	partial class UsbPenSettingsCtrl
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			this.grbPenStatus = new System.Windows.Forms.GroupBox();
			this.chbBluetoothDiscovery = new System.Windows.Forms.CheckBox();
			this.cmbBatteryNotifyLevel = new System.Windows.Forms.ComboBox();
			this.lblPenClockValue = new System.Windows.Forms.Label();
			this.lblUsedMemoryValue = new System.Windows.Forms.Label();
			this.cmbAutoPowerOff = new System.Windows.Forms.ComboBox();
			this.lblBatteryStatusValue = new System.Windows.Forms.Label();
			this.btnClearPenMemory = new System.Windows.Forms.Button();
			this.btnSetPenClock = new System.Windows.Forms.Button();
			this.cmbBluetoothEnabled = new System.Windows.Forms.CheckBox();
			this.lblAutoPowerOff = new System.Windows.Forms.Label();
			this.lblPenClock = new System.Windows.Forms.Label();
			this.lblUsedMemory = new System.Windows.Forms.Label();
			this.lblLowBattery = new System.Windows.Forms.Label();
			this.lblBatteryStatus = new System.Windows.Forms.Label();
			this.btnChangePassword = new System.Windows.Forms.Button();
			this.grbPenAccess = new System.Windows.Forms.GroupBox();
			this.btnUnlockPen = new System.Windows.Forms.Button();
			this.edtCurrentPIN = new System.Windows.Forms.TextBox();
			this.btnChangePIN = new System.Windows.Forms.Button();
			this.lblCurrentPIN = new System.Windows.Forms.Label();
			this.lblFirstName = new System.Windows.Forms.Label();
			this.edtFirstName = new System.Windows.Forms.TextBox();
			this.lblLastName = new System.Windows.Forms.Label();
			this.grbPenOwnerData = new System.Windows.Forms.GroupBox();
			this.edtMobilePhoneNo = new System.Windows.Forms.TextBox();
			this.lblMobilePhoneNo = new System.Windows.Forms.Label();
			this.edtEmailAddress = new System.Windows.Forms.TextBox();
			this.lblEmailAddress = new System.Windows.Forms.Label();
			this.edtlLastName = new System.Windows.Forms.TextBox();
			this.grbPenStatus.SuspendLayout();
			this.grbPenAccess.SuspendLayout();
			this.grbPenOwnerData.SuspendLayout();
			this.SuspendLayout();
			// 
			// grbPenStatus
			// 
			this.grbPenStatus.Controls.Add(this.chbBluetoothDiscovery);
			this.grbPenStatus.Controls.Add(this.cmbBatteryNotifyLevel);
			this.grbPenStatus.Controls.Add(this.lblPenClockValue);
			this.grbPenStatus.Controls.Add(this.lblUsedMemoryValue);
			this.grbPenStatus.Controls.Add(this.cmbAutoPowerOff);
			this.grbPenStatus.Controls.Add(this.lblBatteryStatusValue);
			this.grbPenStatus.Controls.Add(this.btnClearPenMemory);
			this.grbPenStatus.Controls.Add(this.btnSetPenClock);
			this.grbPenStatus.Controls.Add(this.cmbBluetoothEnabled);
			this.grbPenStatus.Controls.Add(this.lblAutoPowerOff);
			this.grbPenStatus.Controls.Add(this.lblPenClock);
			this.grbPenStatus.Controls.Add(this.lblUsedMemory);
			this.grbPenStatus.Controls.Add(this.lblLowBattery);
			this.grbPenStatus.Controls.Add(this.lblBatteryStatus);
			this.grbPenStatus.Location = new System.Drawing.Point(0, 3);
			this.grbPenStatus.Name = "grbPenStatus";
			this.grbPenStatus.Size = new System.Drawing.Size(370, 169);
			this.grbPenStatus.TabIndex = 28;
			this.grbPenStatus.TabStop = false;
			this.grbPenStatus.Text = "Pen status";
			// 
			// chbBluetoothDiscovery
			// 
			this.chbBluetoothDiscovery.AutoSize = true;
			this.chbBluetoothDiscovery.Location = new System.Drawing.Point(198, 144);
			this.chbBluetoothDiscovery.Name = "chbBluetoothDiscovery";
			this.chbBluetoothDiscovery.Size = new System.Drawing.Size(119, 17);
			this.chbBluetoothDiscovery.TabIndex = 22;
			this.chbBluetoothDiscovery.Text = "Bluetooth discovery";
			this.chbBluetoothDiscovery.UseVisualStyleBackColor = true;
			// 
			// cmbBatteryNotifyLevel
			// 
			this.cmbBatteryNotifyLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbBatteryNotifyLevel.Location = new System.Drawing.Point(294, 34);
			this.cmbBatteryNotifyLevel.Name = "cmbBatteryNotifyLevel";
			this.cmbBatteryNotifyLevel.Size = new System.Drawing.Size(59, 21);
			this.cmbBatteryNotifyLevel.TabIndex = 2;
			// 
			// lblPenClockValue
			// 
			this.lblPenClockValue.AutoSize = true;
			this.lblPenClockValue.Location = new System.Drawing.Point(121, 97);
			this.lblPenClockValue.Name = "lblPenClockValue";
			this.lblPenClockValue.Size = new System.Drawing.Size(0, 13);
			this.lblPenClockValue.TabIndex = 12;
			// 
			// lblUsedMemoryValue
			// 
			this.lblUsedMemoryValue.AutoSize = true;
			this.lblUsedMemoryValue.Location = new System.Drawing.Point(121, 73);
			this.lblUsedMemoryValue.Name = "lblUsedMemoryValue";
			this.lblUsedMemoryValue.Size = new System.Drawing.Size(0, 13);
			this.lblUsedMemoryValue.TabIndex = 9;
			// 
			// cmbAutoPowerOff
			// 
			this.cmbAutoPowerOff.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbAutoPowerOff.Location = new System.Drawing.Point(198, 118);
			this.cmbAutoPowerOff.Name = "cmbAutoPowerOff";
			this.cmbAutoPowerOff.Size = new System.Drawing.Size(155, 21);
			this.cmbAutoPowerOff.TabIndex = 5;
			// 
			// lblBatteryStatusValue
			// 
			this.lblBatteryStatusValue.AutoSize = true;
			this.lblBatteryStatusValue.Location = new System.Drawing.Point(121, 17);
			this.lblBatteryStatusValue.Name = "lblBatteryStatusValue";
			this.lblBatteryStatusValue.Size = new System.Drawing.Size(0, 13);
			this.lblBatteryStatusValue.TabIndex = 1;
			// 
			// btnClearPenMemory
			// 
			this.btnClearPenMemory.Location = new System.Drawing.Point(198, 62);
			this.btnClearPenMemory.Name = "btnClearPenMemory";
			this.btnClearPenMemory.Size = new System.Drawing.Size(155, 25);
			this.btnClearPenMemory.TabIndex = 3;
			this.btnClearPenMemory.Text = "Clear pen memory";
			this.btnClearPenMemory.UseVisualStyleBackColor = true;
			// 
			// btnSetPenClock
			// 
			this.btnSetPenClock.Location = new System.Drawing.Point(198, 90);
			this.btnSetPenClock.Name = "btnSetPenClock";
			this.btnSetPenClock.Size = new System.Drawing.Size(155, 25);
			this.btnSetPenClock.TabIndex = 4;
			this.btnSetPenClock.Text = "Set pen clock";
			this.btnSetPenClock.UseVisualStyleBackColor = true;
			// 
			// cmbBluetoothEnabled
			// 
			this.cmbBluetoothEnabled.AutoSize = true;
			this.cmbBluetoothEnabled.Location = new System.Drawing.Point(12, 144);
			this.cmbBluetoothEnabled.Name = "cmbBluetoothEnabled";
			this.cmbBluetoothEnabled.Size = new System.Drawing.Size(112, 17);
			this.cmbBluetoothEnabled.TabIndex = 6;
			this.cmbBluetoothEnabled.Text = "Bluetooth enabled";
			this.cmbBluetoothEnabled.UseVisualStyleBackColor = true;
			// 
			// lblAutoPowerOff
			// 
			this.lblAutoPowerOff.AutoSize = true;
			this.lblAutoPowerOff.Location = new System.Drawing.Point(8, 122);
			this.lblAutoPowerOff.Name = "lblAutoPowerOff";
			this.lblAutoPowerOff.Size = new System.Drawing.Size(79, 13);
			this.lblAutoPowerOff.TabIndex = 21;
			this.lblAutoPowerOff.Text = "Auto power off:";
			// 
			// lblPenClock
			// 
			this.lblPenClock.AutoSize = true;
			this.lblPenClock.Location = new System.Drawing.Point(8, 97);
			this.lblPenClock.Name = "lblPenClock";
			this.lblPenClock.Size = new System.Drawing.Size(58, 13);
			this.lblPenClock.TabIndex = 20;
			this.lblPenClock.Text = "Pen clock:";
			// 
			// lblUsedMemory
			// 
			this.lblUsedMemory.AutoSize = true;
			this.lblUsedMemory.Location = new System.Drawing.Point(8, 73);
			this.lblUsedMemory.Name = "lblUsedMemory";
			this.lblUsedMemory.Size = new System.Drawing.Size(74, 13);
			this.lblUsedMemory.TabIndex = 19;
			this.lblUsedMemory.Text = "Used memory:";
			// 
			// lblLowBattery
			// 
			this.lblLowBattery.AutoSize = true;
			this.lblLowBattery.Location = new System.Drawing.Point(8, 38);
			this.lblLowBattery.Name = "lblLowBattery";
			this.lblLowBattery.Size = new System.Drawing.Size(144, 13);
			this.lblLowBattery.TabIndex = 16;
			this.lblLowBattery.Text = "Low battery notification level:";
			// 
			// lblBatteryStatus
			// 
			this.lblBatteryStatus.AutoSize = true;
			this.lblBatteryStatus.Location = new System.Drawing.Point(8, 17);
			this.lblBatteryStatus.Name = "lblBatteryStatus";
			this.lblBatteryStatus.Size = new System.Drawing.Size(74, 13);
			this.lblBatteryStatus.TabIndex = 0;
			this.lblBatteryStatus.Text = "Battery status:";
			// 
			// grbPenAccess
			// 
			this.grbPenAccess.Controls.Add(this.btnChangePassword);
			this.grbPenAccess.Controls.Add(this.btnUnlockPen);
			this.grbPenAccess.Controls.Add(this.edtCurrentPIN);
			this.grbPenAccess.Controls.Add(this.btnChangePIN);
			this.grbPenAccess.Controls.Add(this.lblCurrentPIN);
			this.grbPenAccess.Location = new System.Drawing.Point(0, 318);
			this.grbPenAccess.Name = "grbPenAccess";
			this.grbPenAccess.Size = new System.Drawing.Size(370, 84);
			this.grbPenAccess.TabIndex = 30;
			this.grbPenAccess.TabStop = false;
			this.grbPenAccess.Text = "Pen access";
			// 
			// btnChangePassword
			// 
			this.btnChangePassword.Location = new System.Drawing.Point(232, 45);
			this.btnChangePassword.Name = "btnChangePassword";
			this.btnChangePassword.Size = new System.Drawing.Size(121, 25);
			this.btnChangePassword.TabIndex = 3;
			this.btnChangePassword.Text = "Change password";
			this.btnChangePassword.UseVisualStyleBackColor = true;
			// 
			// btnUnlockPen
			// 
			this.btnUnlockPen.Location = new System.Drawing.Point(104, 45);
			this.btnUnlockPen.Name = "btnUnlockPen";
			this.btnUnlockPen.Size = new System.Drawing.Size(103, 25);
			this.btnUnlockPen.TabIndex = 2;
			this.btnUnlockPen.Text = "Unlock pen";
			this.btnUnlockPen.UseVisualStyleBackColor = true;
			// 
			// edtCurrentPIN
			// 
			this.edtCurrentPIN.Location = new System.Drawing.Point(104, 16);
			this.edtCurrentPIN.Name = "edtCurrentPIN";
			this.edtCurrentPIN.ReadOnly = true;
			this.edtCurrentPIN.Size = new System.Drawing.Size(103, 20);
			this.edtCurrentPIN.TabIndex = 0;
			// 
			// btnChangePIN
			// 
			this.btnChangePIN.Location = new System.Drawing.Point(232, 14);
			this.btnChangePIN.Name = "btnChangePIN";
			this.btnChangePIN.Size = new System.Drawing.Size(121, 25);
			this.btnChangePIN.TabIndex = 1;
			this.btnChangePIN.Text = "Change PIN";
			this.btnChangePIN.UseVisualStyleBackColor = true;
			// 
			// lblCurrentPIN
			// 
			this.lblCurrentPIN.AutoSize = true;
			this.lblCurrentPIN.Location = new System.Drawing.Point(8, 20);
			this.lblCurrentPIN.Name = "lblCurrentPIN";
			this.lblCurrentPIN.Size = new System.Drawing.Size(65, 13);
			this.lblCurrentPIN.TabIndex = 28;
			this.lblCurrentPIN.Text = "Current PIN:";
			// 
			// lblFirstName
			// 
			this.lblFirstName.AutoSize = true;
			this.lblFirstName.Location = new System.Drawing.Point(8, 23);
			this.lblFirstName.Name = "lblFirstName";
			this.lblFirstName.Size = new System.Drawing.Size(58, 13);
			this.lblFirstName.TabIndex = 23;
			this.lblFirstName.Text = "First name:";
			// 
			// edtFirstName
			// 
			this.edtFirstName.Location = new System.Drawing.Point(104, 19);
			this.edtFirstName.Name = "edtFirstName";
			this.edtFirstName.Size = new System.Drawing.Size(249, 20);
			this.edtFirstName.TabIndex = 7;
			// 
			// lblLastName
			// 
			this.lblLastName.AutoSize = true;
			this.lblLastName.Location = new System.Drawing.Point(8, 51);
			this.lblLastName.Name = "lblLastName";
			this.lblLastName.Size = new System.Drawing.Size(59, 13);
			this.lblLastName.TabIndex = 24;
			this.lblLastName.Text = "Last name:";
			// 
			// grbPenOwnerData
			// 
			this.grbPenOwnerData.Controls.Add(this.edtMobilePhoneNo);
			this.grbPenOwnerData.Controls.Add(this.lblMobilePhoneNo);
			this.grbPenOwnerData.Controls.Add(this.edtEmailAddress);
			this.grbPenOwnerData.Controls.Add(this.lblEmailAddress);
			this.grbPenOwnerData.Controls.Add(this.edtlLastName);
			this.grbPenOwnerData.Controls.Add(this.lblLastName);
			this.grbPenOwnerData.Controls.Add(this.edtFirstName);
			this.grbPenOwnerData.Controls.Add(this.lblFirstName);
			this.grbPenOwnerData.Location = new System.Drawing.Point(0, 178);
			this.grbPenOwnerData.Name = "grbPenOwnerData";
			this.grbPenOwnerData.Size = new System.Drawing.Size(370, 134);
			this.grbPenOwnerData.TabIndex = 29;
			this.grbPenOwnerData.TabStop = false;
			this.grbPenOwnerData.Text = "Pen owner data";
			// 
			// edtMobilePhoneNo
			// 
			this.edtMobilePhoneNo.Location = new System.Drawing.Point(104, 103);
			this.edtMobilePhoneNo.Name = "edtMobilePhoneNo";
			this.edtMobilePhoneNo.Size = new System.Drawing.Size(249, 20);
			this.edtMobilePhoneNo.TabIndex = 10;
			// 
			// lblMobilePhoneNo
			// 
			this.lblMobilePhoneNo.AutoSize = true;
			this.lblMobilePhoneNo.Location = new System.Drawing.Point(8, 107);
			this.lblMobilePhoneNo.Name = "lblMobilePhoneNo";
			this.lblMobilePhoneNo.Size = new System.Drawing.Size(89, 13);
			this.lblMobilePhoneNo.TabIndex = 26;
			this.lblMobilePhoneNo.Text = "Mobile phone no:";
			// 
			// edtEmailAddress
			// 
			this.edtEmailAddress.Location = new System.Drawing.Point(104, 75);
			this.edtEmailAddress.Name = "edtEmailAddress";
			this.edtEmailAddress.Size = new System.Drawing.Size(249, 20);
			this.edtEmailAddress.TabIndex = 9;
			// 
			// lblEmailAddress
			// 
			this.lblEmailAddress.AutoSize = true;
			this.lblEmailAddress.Location = new System.Drawing.Point(8, 79);
			this.lblEmailAddress.Name = "lblEmailAddress";
			this.lblEmailAddress.Size = new System.Drawing.Size(75, 13);
			this.lblEmailAddress.TabIndex = 25;
			this.lblEmailAddress.Text = "Email address:";
			// 
			// edtlLastName
			// 
			this.edtlLastName.Location = new System.Drawing.Point(104, 47);
			this.edtlLastName.Name = "edtlLastName";
			this.edtlLastName.Size = new System.Drawing.Size(249, 20);
			this.edtlLastName.TabIndex = 8;
			// 
			// UsbPenSettingsCtrl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grbPenStatus);
			this.Controls.Add(this.grbPenAccess);
			this.Controls.Add(this.grbPenOwnerData);
			this.Name = "UsbPenSettingsCtrl";
			this.Size = new System.Drawing.Size(370, 409);
			this.grbPenStatus.ResumeLayout(false);
			this.grbPenStatus.PerformLayout();
			this.grbPenAccess.ResumeLayout(false);
			this.grbPenAccess.PerformLayout();
			this.grbPenOwnerData.ResumeLayout(false);
			this.grbPenOwnerData.PerformLayout();
			this.ResumeLayout(false);
		}

		#endregion

		private System.Windows.Forms.GroupBox grbPenStatus;
		private System.Windows.Forms.ComboBox cmbBatteryNotifyLevel;
		private System.Windows.Forms.Label lblPenClockValue;
		private System.Windows.Forms.Label lblUsedMemoryValue;
		private System.Windows.Forms.ComboBox cmbAutoPowerOff;
		private System.Windows.Forms.Label lblBatteryStatusValue;
		private System.Windows.Forms.Button btnClearPenMemory;
		private System.Windows.Forms.Button btnSetPenClock;
		private System.Windows.Forms.CheckBox cmbBluetoothEnabled;
		private System.Windows.Forms.Label lblAutoPowerOff;
		private System.Windows.Forms.Label lblPenClock;
		private System.Windows.Forms.Label lblUsedMemory;
		private System.Windows.Forms.Label lblLowBattery;
		private System.Windows.Forms.Label lblBatteryStatus;
		private System.Windows.Forms.Button btnChangePassword;
		private System.Windows.Forms.GroupBox grbPenAccess;
		private System.Windows.Forms.Button btnUnlockPen;
		private System.Windows.Forms.TextBox edtCurrentPIN;
		private System.Windows.Forms.Button btnChangePIN;
		private System.Windows.Forms.Label lblCurrentPIN;
		private System.Windows.Forms.Label lblFirstName;
		private System.Windows.Forms.TextBox edtFirstName;
		private System.Windows.Forms.Label lblLastName;
		private System.Windows.Forms.GroupBox grbPenOwnerData;
		private System.Windows.Forms.TextBox edtMobilePhoneNo;
		private System.Windows.Forms.Label lblMobilePhoneNo;
		private System.Windows.Forms.TextBox edtEmailAddress;
		private System.Windows.Forms.Label lblEmailAddress;
		private System.Windows.Forms.TextBox edtlLastName;
		private System.Windows.Forms.CheckBox chbBluetoothDiscovery;
	}
}
