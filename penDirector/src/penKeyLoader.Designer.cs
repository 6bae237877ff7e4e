namespace penDirector
{
    partial class penKeyLoader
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

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(penKeyLoader));
            this.pensComboBox = new UnhandledExceptionFreeComboBox();
            this.selectPenLabel = new System.Windows.Forms.Label();
            this.applyButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.modeComboBox = new System.Windows.Forms.ComboBox();
            this.modeLabel = new System.Windows.Forms.Label();
            this.panelControls = new System.Windows.Forms.Panel();
            this.applyInfoLabel = new System.Windows.Forms.Label();
            this.infoLabel = new System.Windows.Forms.Label();
            this.noteLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // pensComboBox
            // 
            this.pensComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.pensComboBox.FormattingEnabled = true;
            this.pensComboBox.Location = new System.Drawing.Point(119, 23);
            this.pensComboBox.Name = "pensComboBox";
            this.pensComboBox.Size = new System.Drawing.Size(278, 21);
            this.pensComboBox.TabIndex = 1;
            this.pensComboBox.SelectedIndexChanged += new System.EventHandler(this.pensComboBox_SelectedIndexChanged);
            // 
            // selectPenLabel
            // 
            this.selectPenLabel.AutoSize = true;
            this.selectPenLabel.Location = new System.Drawing.Point(18, 26);
            this.selectPenLabel.Name = "selectPenLabel";
            this.selectPenLabel.Size = new System.Drawing.Size(80, 13);
            this.selectPenLabel.TabIndex = 0;
            this.selectPenLabel.Text = "selectPenLabel";
            // 
            // applyButton
            // 
            this.applyButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.applyButton.Location = new System.Drawing.Point(179, 265);
            this.applyButton.Name = "applyButton";
            this.applyButton.Size = new System.Drawing.Size(106, 23);
            this.applyButton.TabIndex = 8;
            this.applyButton.Text = "applyButton";
            this.applyButton.UseVisualStyleBackColor = true;
            this.applyButton.Click += new System.EventHandler(this.applyButton_Click);
            // 
            // cancelButton
            // 
            this.cancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cancelButton.Location = new System.Drawing.Point(291, 265);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Size = new System.Drawing.Size(106, 23);
            this.cancelButton.TabIndex = 9;
            this.cancelButton.Text = "cancelButton";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new System.EventHandler(this.cancelButton_Click);
            // 
            // modeComboBox
            // 
            this.modeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.modeComboBox.FormattingEnabled = true;
            this.modeComboBox.Location = new System.Drawing.Point(119, 50);
            this.modeComboBox.Name = "modeComboBox";
            this.modeComboBox.Size = new System.Drawing.Size(278, 21);
            this.modeComboBox.TabIndex = 3;
            this.modeComboBox.SelectedIndexChanged += new System.EventHandler(this.modeComboBox_SelectedIndexChanged);
            // 
            // modeLabel
            // 
            this.modeLabel.AutoSize = true;
            this.modeLabel.Location = new System.Drawing.Point(18, 53);
            this.modeLabel.Name = "modeLabel";
            this.modeLabel.Size = new System.Drawing.Size(59, 13);
            this.modeLabel.TabIndex = 2;
            this.modeLabel.Text = "modeLabel";
            // 
            // panelControls
            // 
            this.panelControls.Location = new System.Drawing.Point(12, 231);
            this.panelControls.Name = "panelControls";
            this.panelControls.Size = new System.Drawing.Size(385, 10);
            this.panelControls.TabIndex = 6;
            // 
            // applyInfoLabel
            // 
            this.applyInfoLabel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.applyInfoLabel.Location = new System.Drawing.Point(18, 245);
            this.applyInfoLabel.Name = "applyInfoLabel";
            this.applyInfoLabel.Size = new System.Drawing.Size(377, 13);
            this.applyInfoLabel.TabIndex = 7;
            this.applyInfoLabel.Text = "To start, click Apply and follow instructions. ";
            // 
            // infoLabel
            // 
            this.infoLabel.Location = new System.Drawing.Point(18, 100);
            this.infoLabel.Name = "infoLabel";
            this.infoLabel.Size = new System.Drawing.Size(379, 124);
            this.infoLabel.TabIndex = 5;
            // 
            // noteLabel
            // 
            this.noteLabel.AutoSize = true;
            this.noteLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.noteLabel.Location = new System.Drawing.Point(18, 76);
            this.noteLabel.Name = "noteLabel";
            this.noteLabel.Size = new System.Drawing.Size(38, 13);
            this.noteLabel.TabIndex = 4;
            this.noteLabel.Text = "Note:";
            // 
            // penKeyLoader
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(404, 293);
            this.Controls.Add(this.noteLabel);
            this.Controls.Add(this.infoLabel);
            this.Controls.Add(this.applyInfoLabel);
            this.Controls.Add(this.panelControls);
            this.Controls.Add(this.modeLabel);
            this.Controls.Add(this.modeComboBox);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.applyButton);
            this.Controls.Add(this.selectPenLabel);
            this.Controls.Add(this.pensComboBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "penKeyLoader";
            this.Text = "penKeyLoader";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.penKeyLoader_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.penKeyLoader_FormClosed);
            this.Load += new System.EventHandler(this.penKeyLoader_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label selectPenLabel;
        private System.Windows.Forms.Button applyButton;
        private System.Windows.Forms.Button cancelButton;
        private System.Windows.Forms.ComboBox modeComboBox;
        private System.Windows.Forms.Label modeLabel;
        private System.Windows.Forms.Panel panelControls;
        private System.Windows.Forms.Label applyInfoLabel;
        private System.Windows.Forms.Label infoLabel;
        private System.Windows.Forms.Label noteLabel;
        private UnhandledExceptionFreeComboBox pensComboBox;
    }
}
