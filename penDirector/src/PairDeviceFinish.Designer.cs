namespace penDirector
{
  partial class PairDeviceFinish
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
        this.buttonCancel = new System.Windows.Forms.Button();
        this.buttonNext = new System.Windows.Forms.Button();
        this.labelStatus = new System.Windows.Forms.Label();
        this.labelName = new System.Windows.Forms.Label();
        this.textBoxPin = new System.Windows.Forms.MaskedTextBox();
        this.SuspendLayout();
        // 
        // buttonCancel
        // 
        this.buttonCancel.Location = new System.Drawing.Point(331, 30);
        this.buttonCancel.Name = "buttonCancel";
        this.buttonCancel.Size = new System.Drawing.Size(75, 23);
        this.buttonCancel.TabIndex = 3;
        this.buttonCancel.Text = "...";
        this.buttonCancel.UseVisualStyleBackColor = true;
        this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
        // 
        // buttonNext
        // 
        this.buttonNext.Enabled = false;
        this.buttonNext.Location = new System.Drawing.Point(250, 30);
        this.buttonNext.Name = "buttonNext";
        this.buttonNext.Size = new System.Drawing.Size(75, 23);
        this.buttonNext.TabIndex = 2;
        this.buttonNext.Text = "...";
        this.buttonNext.UseVisualStyleBackColor = true;
        this.buttonNext.Click += new System.EventHandler(this.buttonNext_Click);
        // 
        // labelStatus
        // 
        this.labelStatus.AutoSize = true;
        this.labelStatus.Location = new System.Drawing.Point(4, 7);
        this.labelStatus.Name = "labelStatus";
        this.labelStatus.Size = new System.Drawing.Size(16, 13);
        this.labelStatus.TabIndex = 5;
        this.labelStatus.Text = "...";
        // 
        // labelName
        // 
        this.labelName.AutoSize = true;
        this.labelName.Location = new System.Drawing.Point(4, 35);
        this.labelName.Name = "labelName";
        this.labelName.Size = new System.Drawing.Size(16, 13);
        this.labelName.TabIndex = 4;
        this.labelName.Text = "...";
        // 
        // textBoxPin
        // 
        this.textBoxPin.Location = new System.Drawing.Point(47, 32);
        this.textBoxPin.Name = "textBoxPin";
        this.textBoxPin.ShortcutsEnabled = false;
        this.textBoxPin.Size = new System.Drawing.Size(197, 20);
        this.textBoxPin.TabIndex = 1;
        this.textBoxPin.KeyDown += new System.Windows.Forms.KeyEventHandler(this.textBoxPin_KeyDown);
        this.textBoxPin.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBoxPin_KeyPressed);
        this.textBoxPin.TextChanged += new System.EventHandler(this.textBoxPin_TextChanged);
        // 
        // PairDeviceFinish
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange;
        this.ClientSize = new System.Drawing.Size(409, 60);
        this.Controls.Add(this.textBoxPin);
        this.Controls.Add(this.labelName);
        this.Controls.Add(this.labelStatus);
        this.Controls.Add(this.buttonNext);
        this.Controls.Add(this.buttonCancel);
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "PairDeviceFinish";
        this.Text = "PairDeviceFinish";
        this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PairDeviceFinish_FormClosing);
        this.ResumeLayout(false);
        this.PerformLayout();

    }

    #endregion

    private System.Windows.Forms.Button buttonCancel;
    private System.Windows.Forms.Button buttonNext;
    private System.Windows.Forms.Label labelStatus;
    private System.Windows.Forms.Label labelName;
    private System.Windows.Forms.MaskedTextBox textBoxPin;
  }
}
