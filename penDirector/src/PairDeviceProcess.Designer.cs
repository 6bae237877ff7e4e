namespace penDirector
{
    partial class PairDeviceProcess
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.m_listBoxDevices = new System.Windows.Forms.ListBox();
            this.buttonRefresh = new System.Windows.Forms.Button();
            this.buttonPair = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // m_listBoxDevices
            // 
            this.m_listBoxDevices.FormattingEnabled = true;
            this.m_listBoxDevices.Location = new System.Drawing.Point(3, 6);
            this.m_listBoxDevices.Name = "m_listBoxDevices";
            this.m_listBoxDevices.Size = new System.Drawing.Size(402, 108);
            this.m_listBoxDevices.TabIndex = 0;
            // 
            // buttonRefresh
            // 
            this.buttonRefresh.Location = new System.Drawing.Point(4, 120);
            this.buttonRefresh.Name = "buttonRefresh";
            this.buttonRefresh.Size = new System.Drawing.Size(135, 23);
            this.buttonRefresh.TabIndex = 1;
            this.buttonRefresh.Text = "...";
            this.buttonRefresh.UseVisualStyleBackColor = true;
            this.buttonRefresh.Click += new System.EventHandler(this.buttonRefresh_Click);
            // 
            // buttonPair
            // 
            this.buttonPair.Location = new System.Drawing.Point(249, 120);
            this.buttonPair.Name = "buttonPair";
            this.buttonPair.Size = new System.Drawing.Size(75, 23);
            this.buttonPair.TabIndex = 2;
            this.buttonPair.Text = "...";
            this.buttonPair.UseVisualStyleBackColor = true;
            this.buttonPair.Click += new System.EventHandler(this.buttonPair_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.Location = new System.Drawing.Point(330, 120);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 3;
            this.buttonCancel.Text = "...";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // PairDeviceProcess
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(409, 152);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonPair);
            this.Controls.Add(this.buttonRefresh);
            this.Controls.Add(this.m_listBoxDevices);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PairDeviceProcess";
            this.Text = "Scan bluetooth devices";
            this.Load += new System.EventHandler(this.PairDeviceProcess_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PairDeviceProcess_FormClosing);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ListBox m_listBoxDevices;
        private System.Windows.Forms.Button buttonRefresh;
        private System.Windows.Forms.Button buttonPair;
        private System.Windows.Forms.Button buttonCancel;
    }
}
