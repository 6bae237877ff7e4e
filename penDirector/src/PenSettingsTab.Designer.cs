namespace penDirector
{
    partial class PenSettingsTab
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
            this.warningPicBox = new System.Windows.Forms.PictureBox();
            this.lblWarning = new System.Windows.Forms.Label();
            this.btnRecover = new System.Windows.Forms.Button();
            this.lblCurrentPen = new System.Windows.Forms.Label();
            this.warningPanel = new System.Windows.Forms.Panel();
            this.panel5 = new System.Windows.Forms.Panel();
            this.groupBoxInnerWarning = new System.Windows.Forms.GroupBox();
            this.panel4 = new System.Windows.Forms.Panel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panelTop = new System.Windows.Forms.Panel();
            this.cmbCurrentPen = new penDirector.UnhandledExceptionFreeComboBox();
            this.panelLeft = new System.Windows.Forms.Panel();
            this.panelRight = new System.Windows.Forms.Panel();
            this.penInfoPanel = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.warningPicBox)).BeginInit();
            this.warningPanel.SuspendLayout();
            this.panel5.SuspendLayout();
            this.groupBoxInnerWarning.SuspendLayout();
            this.panelTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // warningPicBox
            // 
            this.warningPicBox.Image = global::penDirector.Properties.Resources.Evmetix_warning_icon_24x24;
            this.warningPicBox.Location = new System.Drawing.Point(6, 8);
            this.warningPicBox.Name = "warningPicBox";
            this.warningPicBox.Size = new System.Drawing.Size(26, 26);
            this.warningPicBox.TabIndex = 5;
            this.warningPicBox.TabStop = false;
            this.warningPicBox.Visible = false;
            // 
            // lblWarning
            // 
            this.lblWarning.AutoSize = true;
            this.lblWarning.Location = new System.Drawing.Point(38, 14);
            this.lblWarning.Name = "lblWarning";
            this.lblWarning.Size = new System.Drawing.Size(0, 13);
            this.lblWarning.TabIndex = 3;
            this.lblWarning.Visible = false;
            // 
            // btnRecover
            // 
            this.btnRecover.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRecover.Location = new System.Drawing.Point(293, 8);
            this.btnRecover.Name = "btnRecover";
            this.btnRecover.Size = new System.Drawing.Size(75, 23);
            this.btnRecover.TabIndex = 4;
            this.btnRecover.Text = "Recover";
            this.btnRecover.UseVisualStyleBackColor = true;
            this.btnRecover.Click += new System.EventHandler(this.btnRecover_Click);
            // 
            // lblCurrentPen
            // 
            this.lblCurrentPen.AutoSize = true;
            this.lblCurrentPen.Location = new System.Drawing.Point(13, 12);
            this.lblCurrentPen.Name = "lblCurrentPen";
            this.lblCurrentPen.Size = new System.Drawing.Size(65, 13);
            this.lblCurrentPen.TabIndex = 0;
            this.lblCurrentPen.Text = "Current pen:";
            // 
            // warningPanel
            // 
            this.warningPanel.Controls.Add(this.panel5);
            this.warningPanel.Controls.Add(this.panel4);
            this.warningPanel.Controls.Add(this.panel3);
            this.warningPanel.Controls.Add(this.panel2);
            this.warningPanel.Controls.Add(this.panel1);
            this.warningPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.warningPanel.Location = new System.Drawing.Point(0, 0);
            this.warningPanel.Name = "warningPanel";
            this.warningPanel.Size = new System.Drawing.Size(394, 33);
            this.warningPanel.TabIndex = 6;
            this.warningPanel.Visible = false;
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.groupBoxInnerWarning);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel5.Location = new System.Drawing.Point(10, 2);
            this.panel5.Name = "panel5";
            this.panel5.Size = new System.Drawing.Size(374, 29);
            this.panel5.TabIndex = 10;
            // 
            // groupBoxInnerWarning
            // 
            this.groupBoxInnerWarning.Controls.Add(this.warningPicBox);
            this.groupBoxInnerWarning.Controls.Add(this.lblWarning);
            this.groupBoxInnerWarning.Controls.Add(this.btnRecover);
            this.groupBoxInnerWarning.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBoxInnerWarning.Location = new System.Drawing.Point(0, 0);
            this.groupBoxInnerWarning.Name = "groupBoxInnerWarning";
            this.groupBoxInnerWarning.Size = new System.Drawing.Size(374, 29);
            this.groupBoxInnerWarning.TabIndex = 6;
            this.groupBoxInnerWarning.TabStop = false;
            this.groupBoxInnerWarning.Enter += new System.EventHandler(this.groupBoxInnerWarning_Enter);
            // 
            // panel4
            // 
            this.panel4.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel4.Location = new System.Drawing.Point(10, 31);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(374, 2);
            this.panel4.TabIndex = 9;
            // 
            // panel3
            // 
            this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel3.Location = new System.Drawing.Point(10, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(374, 2);
            this.panel3.TabIndex = 8;
            // 
            // panel2
            // 
            this.panel2.Dock = System.Windows.Forms.DockStyle.Right;
            this.panel2.Location = new System.Drawing.Point(384, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(10, 33);
            this.panel2.TabIndex = 7;
            // 
            // panel1
            // 
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(10, 33);
            this.panel1.TabIndex = 6;
            // 
            // panelTop
            // 
            this.panelTop.Controls.Add(this.lblCurrentPen);
            this.panelTop.Controls.Add(this.cmbCurrentPen);
            this.panelTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelTop.Location = new System.Drawing.Point(0, 33);
            this.panelTop.Name = "panelTop";
            this.panelTop.Size = new System.Drawing.Size(394, 41);
            this.panelTop.TabIndex = 7;
            // 
            // cmbCurrentPen
            // 
            this.cmbCurrentPen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbCurrentPen.FormattingEnabled = true;
            this.cmbCurrentPen.Location = new System.Drawing.Point(144, 9);
            this.cmbCurrentPen.Name = "cmbCurrentPen";
            this.cmbCurrentPen.Size = new System.Drawing.Size(242, 21);
            this.cmbCurrentPen.TabIndex = 1;
            this.cmbCurrentPen.SelectedIndexChanged += new System.EventHandler(this.cmbCurrentPen_SelectedIndexChanged);
            // 
            // panelLeft
            // 
            this.panelLeft.Dock = System.Windows.Forms.DockStyle.Left;
            this.panelLeft.Location = new System.Drawing.Point(0, 74);
            this.panelLeft.Name = "panelLeft";
            this.panelLeft.Size = new System.Drawing.Size(10, 459);
            this.panelLeft.TabIndex = 8;
            // 
            // panelRight
            // 
            this.panelRight.Dock = System.Windows.Forms.DockStyle.Right;
            this.panelRight.Location = new System.Drawing.Point(384, 74);
            this.panelRight.Name = "panelRight";
            this.panelRight.Size = new System.Drawing.Size(10, 459);
            this.panelRight.TabIndex = 9;
            // 
            // penInfoPanel
            // 
            this.penInfoPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.penInfoPanel.Location = new System.Drawing.Point(10, 74);
            this.penInfoPanel.Name = "penInfoPanel";
            this.penInfoPanel.Size = new System.Drawing.Size(374, 459);
            this.penInfoPanel.TabIndex = 10;
            // 
            // PenSettingsTab
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.penInfoPanel);
            this.Controls.Add(this.panelRight);
            this.Controls.Add(this.panelLeft);
            this.Controls.Add(this.panelTop);
            this.Controls.Add(this.warningPanel);
            this.Name = "PenSettingsTab";
            this.Size = new System.Drawing.Size(394, 533);
            ((System.ComponentModel.ISupportInitialize)(this.warningPicBox)).EndInit();
            this.warningPanel.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.groupBoxInnerWarning.ResumeLayout(false);
            this.groupBoxInnerWarning.PerformLayout();
            this.panelTop.ResumeLayout(false);
            this.panelTop.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.PictureBox warningPicBox;
        private System.Windows.Forms.Label lblWarning;
        private System.Windows.Forms.Button btnRecover;
        private UnhandledExceptionFreeComboBox cmbCurrentPen;
        private System.Windows.Forms.Label lblCurrentPen;
        private System.Windows.Forms.Panel warningPanel;
        private System.Windows.Forms.Panel panelTop;
        private System.Windows.Forms.Panel panelLeft;
        private System.Windows.Forms.Panel panelRight;
        private System.Windows.Forms.Panel penInfoPanel;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.GroupBox groupBoxInnerWarning;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel2;
    }
}
