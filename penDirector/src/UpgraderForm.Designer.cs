namespace penDirector
{
    partial class UpgraderForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UpgraderForm));
            this.selectPenLabel = new System.Windows.Forms.Label();
            this.pensComboBox = new System.Windows.Forms.ComboBox();
            this.openDfuFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.lblFirmware = new System.Windows.Forms.Label();
            this.btnBrowse = new System.Windows.Forms.Button();
            this.edtFirmware = new System.Windows.Forms.TextBox();
            this.pbProgress = new System.Windows.Forms.ProgressBar();
            this.btnDownload = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.lblPenInfo = new System.Windows.Forms.Label();
            this.btnAbort = new System.Windows.Forms.Button();
            this.lblMessage = new System.Windows.Forms.Label();
            this.showLogButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // selectPenLabel
            // 
            this.selectPenLabel.AutoSize = true;
            this.selectPenLabel.Location = new System.Drawing.Point(20, 25);
            this.selectPenLabel.Name = "selectPenLabel";
            this.selectPenLabel.Size = new System.Drawing.Size(80, 13);
            this.selectPenLabel.TabIndex = 0;
            this.selectPenLabel.Text = "selectPenLabel";
            // 
            // pensComboBox
            // 
            this.pensComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.pensComboBox.FormattingEnabled = true;
            this.pensComboBox.Location = new System.Drawing.Point(146, 17);
            this.pensComboBox.Name = "pensComboBox";
            this.pensComboBox.Size = new System.Drawing.Size(246, 21);
            this.pensComboBox.TabIndex = 1;
            this.pensComboBox.SelectedIndexChanged += new System.EventHandler(this.pensComboBox_SelectedIndexChanged);
            // 
            // openDfuFileDialog
            // 
            this.openDfuFileDialog.Filter = "Dfu files|*.dfu|Bin files|*.bin";
            this.openDfuFileDialog.Title = "Browse for Firmware file";
            // 
            // lblFirmware
            // 
            this.lblFirmware.AutoSize = true;
            this.lblFirmware.Location = new System.Drawing.Point(20, 101);
            this.lblFirmware.Name = "lblFirmware";
            this.lblFirmware.Size = new System.Drawing.Size(52, 13);
            this.lblFirmware.TabIndex = 3;
            this.lblFirmware.Text = "Firmware:";
            // 
            // btnBrowse
            // 
            this.btnBrowse.Location = new System.Drawing.Point(320, 95);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Size = new System.Drawing.Size(75, 23);
            this.btnBrowse.TabIndex = 5;
            this.btnBrowse.Text = "Browse";
            this.btnBrowse.UseVisualStyleBackColor = true;
            this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // edtFirmware
            // 
            this.edtFirmware.Location = new System.Drawing.Point(106, 97);
            this.edtFirmware.Name = "edtFirmware";
            this.edtFirmware.ReadOnly = true;
            this.edtFirmware.Size = new System.Drawing.Size(208, 20);
            this.edtFirmware.TabIndex = 4;
            // 
            // pbProgress
            // 
            this.pbProgress.Location = new System.Drawing.Point(23, 139);
            this.pbProgress.Name = "pbProgress";
            this.pbProgress.Size = new System.Drawing.Size(291, 23);
            this.pbProgress.Step = 5;
            this.pbProgress.TabIndex = 6;
            // 
            // btnDownload
            // 
            this.btnDownload.Location = new System.Drawing.Point(320, 139);
            this.btnDownload.Name = "btnDownload";
            this.btnDownload.Size = new System.Drawing.Size(75, 23);
            this.btnDownload.TabIndex = 7;
            this.btnDownload.Text = "Download";
            this.btnDownload.UseVisualStyleBackColor = true;
            this.btnDownload.Click += new System.EventHandler(this.btnDownload_Click);
            // 
            // btnClose
            // 
            this.btnClose.Location = new System.Drawing.Point(320, 204);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 11;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // lblPenInfo
            // 
            this.lblPenInfo.AutoSize = true;
            this.lblPenInfo.Location = new System.Drawing.Point(20, 58);
            this.lblPenInfo.Name = "lblPenInfo";
            this.lblPenInfo.Size = new System.Drawing.Size(0, 13);
            this.lblPenInfo.TabIndex = 2;
            this.lblPenInfo.Visible = false;
            // 
            // btnAbort
            // 
            this.btnAbort.Location = new System.Drawing.Point(231, 204);
            this.btnAbort.Name = "btnAbort";
            this.btnAbort.Size = new System.Drawing.Size(75, 23);
            this.btnAbort.TabIndex = 10;
            this.btnAbort.Text = "Abort";
            this.btnAbort.UseVisualStyleBackColor = true;
            this.btnAbort.Visible = false;
            this.btnAbort.Click += new System.EventHandler(this.btnAbort_Click);
            // 
            // lblMessage
            // 
            this.lblMessage.AutoSize = true;
            this.lblMessage.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblMessage.Location = new System.Drawing.Point(20, 175);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(190, 13);
            this.lblMessage.TabIndex = 8;
            this.lblMessage.Text = "Do not remove the pen during upgrade";
            // 
            // showLogButton
            // 
            this.showLogButton.Location = new System.Drawing.Point(23, 204);
            this.showLogButton.Name = "showLogButton";
            this.showLogButton.Size = new System.Drawing.Size(156, 23);
            this.showLogButton.TabIndex = 9;
            this.showLogButton.Text = "...";
            this.showLogButton.UseVisualStyleBackColor = true;
            this.showLogButton.Click += new System.EventHandler(this.showLogButton_Click);
            // 
            // UpgraderForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(404, 235);
            this.Controls.Add(this.showLogButton);
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.btnAbort);
            this.Controls.Add(this.lblPenInfo);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnDownload);
            this.Controls.Add(this.pbProgress);
            this.Controls.Add(this.edtFirmware);
            this.Controls.Add(this.btnBrowse);
            this.Controls.Add(this.lblFirmware);
            this.Controls.Add(this.selectPenLabel);
            this.Controls.Add(this.pensComboBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UpgraderForm";
            this.Text = "penUpgrader";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.UpgraderForm_FormClosing);
            this.Load += new System.EventHandler(this.UpgraderForm_Load);
            this.Shown += new System.EventHandler(this.UpgraderForm_Shown);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label selectPenLabel;
        private System.Windows.Forms.ComboBox pensComboBox;
        private System.Windows.Forms.OpenFileDialog openDfuFileDialog;
        private System.Windows.Forms.Label lblFirmware;
        private System.Windows.Forms.Button btnBrowse;
        private System.Windows.Forms.TextBox edtFirmware;
        private System.Windows.Forms.ProgressBar pbProgress;
        private System.Windows.Forms.Button btnDownload;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Label lblPenInfo;
        private System.Windows.Forms.Button btnAbort;
        private System.Windows.Forms.Label lblMessage;
        private System.Windows.Forms.Button showLogButton;
    }
}
