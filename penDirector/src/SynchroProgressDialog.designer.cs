namespace penDirector
{
    partial class SynchroProgressDialog
    {
        /// <summary>
        ///  Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.ProgressBar synchronizationProgressBar;
        private System.Windows.Forms.Label statusLabel;
        private System.Windows.Forms.Button closeButton;
        private System.Windows.Forms.Button gotoTHButton;

        /// <summary>
        ///  Clean up any resources being used.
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
        ///  Required method for Designer support - do not modify
        ///  the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SynchroProgressDialog));
            this.synchronizationProgressBar = new System.Windows.Forms.ProgressBar();
            this.statusLabel = new System.Windows.Forms.Label();
            this.closeButton = new System.Windows.Forms.Button();
            this.gotoTHButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // synchronizationProgressBar
            // 
            this.synchronizationProgressBar.Location = new System.Drawing.Point(12, 41);
            this.synchronizationProgressBar.Name = "synchronizationProgressBar";
            this.synchronizationProgressBar.Size = new System.Drawing.Size(650, 23);
            this.synchronizationProgressBar.TabIndex = 0;
            // 
            // statusLabel
            // 
            this.statusLabel.AutoSize = true;
            this.statusLabel.Location = new System.Drawing.Point(12, 19);
            this.statusLabel.Name = "statusLabel";
            this.statusLabel.Size = new System.Drawing.Size(0, 13);
            this.statusLabel.TabIndex = 1;
            // 
            // closeButton
            // 
            this.closeButton.Location = new System.Drawing.Point(587, 70);
            this.closeButton.Name = "closeButton";
            this.closeButton.Size = new System.Drawing.Size(75, 23);
            this.closeButton.TabIndex = 2;
            this.closeButton.Text = "Close";
            this.closeButton.UseVisualStyleBackColor = true;
            this.closeButton.Click += new System.EventHandler(this.closeButton_Click);
            // 
            // gotoTHButton
            // 
            this.gotoTHButton.Location = new System.Drawing.Point(12, 70);
            this.gotoTHButton.Name = "gotoTHButton";
            this.gotoTHButton.Size = new System.Drawing.Size(198, 23);
            this.gotoTHButton.TabIndex = 3;
            this.gotoTHButton.Text = "Show in transaction history";
            this.gotoTHButton.UseVisualStyleBackColor = true;
            this.gotoTHButton.Click += new System.EventHandler(this.gotoTHButton_Click);
            // 
            // SynchroProgressDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(674, 97);
            this.Controls.Add(this.gotoTHButton);
            this.Controls.Add(this.closeButton);
            this.Controls.Add(this.statusLabel);
            this.Controls.Add(this.synchronizationProgressBar);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SynchroProgressDialog";
            this.Text = "SynchroProgressDialog";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.SynchroProgressDialog_FormClosed);
            this.Load += new System.EventHandler(this.SynchroProgressDialog_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
