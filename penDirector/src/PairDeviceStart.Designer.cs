namespace penDirector
{
    partial class PairDeviceStart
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
            this.buttonSearch = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.labelTip = new System.Windows.Forms.Label();
            this.buttonSetDiscoverable = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // buttonSearch
            // 
            this.buttonSearch.Location = new System.Drawing.Point(335, 58);
            this.buttonSearch.Margin = new System.Windows.Forms.Padding(4);
            this.buttonSearch.Name = "buttonSearch";
            this.buttonSearch.Size = new System.Drawing.Size(100, 28);
            this.buttonSearch.TabIndex = 1;
            this.buttonSearch.Text = "...";
            this.buttonSearch.UseVisualStyleBackColor = true;
            this.buttonSearch.Click += new System.EventHandler(this.buttonSearch_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.Location = new System.Drawing.Point(443, 58);
            this.buttonCancel.Margin = new System.Windows.Forms.Padding(4);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(100, 28);
            this.buttonCancel.TabIndex = 2;
            this.buttonCancel.Text = "...";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // labelTip
            // 
            this.labelTip.AutoSize = true;
            this.labelTip.Location = new System.Drawing.Point(16, 10);
            this.labelTip.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labelTip.MaximumSize = new System.Drawing.Size(533, 0);
            this.labelTip.Name = "labelTip";
            this.labelTip.Size = new System.Drawing.Size(20, 17);
            this.labelTip.TabIndex = 3;
            this.labelTip.Text = "...";
            // 
            // buttonSetDiscoverable
            // 
            this.buttonSetDiscoverable.Location = new System.Drawing.Point(4, 58);
            this.buttonSetDiscoverable.Margin = new System.Windows.Forms.Padding(4);
            this.buttonSetDiscoverable.Name = "buttonSetDiscoverable";
            this.buttonSetDiscoverable.Size = new System.Drawing.Size(198, 28);
            this.buttonSetDiscoverable.TabIndex = 4;
            this.buttonSetDiscoverable.Text = "Set pens to discoverable";
            this.buttonSetDiscoverable.UseVisualStyleBackColor = true;
            this.buttonSetDiscoverable.Click += new System.EventHandler(this.buttonSetDiscoverable_Click);
            // 
            // PairDeviceStart
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(545, 90);
            this.Controls.Add(this.buttonSetDiscoverable);
            this.Controls.Add(this.labelTip);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonSearch);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PairDeviceStart";
            this.Text = "Search for pens";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PairDeviceStart_FormClosing);
            this.Load += new System.EventHandler(this.PairDeviceStart_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button buttonSearch;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Label labelTip;
        private System.Windows.Forms.Button buttonSetDiscoverable;
    }
}
