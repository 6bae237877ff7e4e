namespace PropertyUtil
{
    partial class PropertyUtilUI
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.GroupBox globalSettingsGroupBox;
        private System.Windows.Forms.GroupBox synchronizationSettingsGroupBox;
        private System.Windows.Forms.GroupBox penSettingsGroupBox;
        private System.Windows.Forms.GroupBox bluetoothSettingsGroupBox;
        private System.Windows.Forms.GroupBox generalAndSysTraySettigsGroupBox;
        private System.Windows.Forms.Button exitBtn;
        private System.Windows.Forms.Button saveBtn;
        private System.Windows.Forms.Button aboutBtn;
        private LabeledControl labeledControl1;
        private LabeledControl labeledControl3;
        private LabeledControl labeledControl6;
        private LabeledControl labeledControl4;
        private LabeledControl labeledControl5;
        private LabeledControl labeledControl7;
        private LabeledControl labeledControl13;
        private LabeledControl labeledControl14;
        private LabeledControl labeledControl12;
        private LabeledControl labeledControl11;
        private LabeledControl labeledControl10;
        private LabeledControl labeledControl9;
        private LabeledControl labeledControl8;
        private LabeledControl labeledControl20;
        private LabeledControl labeledControl19;
        private LabeledControl labeledControl17;
        private LabeledControl labeledControl16;
        private LabeledControl labeledControl23;
        private LabeledControl labeledControl22;
        private LabeledControl labeledControl24;
        private LabeledControl labeledControl21;
        private LabeledControl labeledControl25;
        private LabeledControl labeledControl26;
        private LabeledControl labeledControl32;
        private LabeledControl labeledControl29;
        private LabeledControl labeledControl15;
        private LabeledControl labeledControl27;
        private LabeledControl labeledControl18;
        private LabeledControl labeledControl36;
        private LabeledControl labeledControl35;
        private LabeledControl labeledControl34;
        private LabeledControl labeledControl33;
        private LabeledControl labeledControl39;
        private System.Windows.Forms.NumericUpDown LogFileSizeUpDown;
        private System.Windows.Forms.Button BrowsePathToLogoButton;
        private System.Windows.Forms.OpenFileDialog browseForLogoDlg;
        private System.Windows.Forms.NumericUpDown wakeUpTimeUpDwn;
        private System.Windows.Forms.Button syncOkSoundBrowseBtn;
        private System.Windows.Forms.OpenFileDialog browseForWavDlg;
        private System.Windows.Forms.Button obButton;
        private LabeledControl labeledControl2;
        private LabeledControl labeledControl31;
        private System.Windows.Forms.Button browseDFUButton;
        private System.Windows.Forms.OpenFileDialog browseForDFUDlg;
        private LabeledControl labeledControl28;
        private LabeledControl labeledControl30;
        private LabeledControl labeledControl37;
        private LabeledControl labeledControl38;
        private LabeledControl labeledControl40;
        private LabeledControl labeledControl41;
        private LabeledControl labeledControl42;
        private System.Windows.Forms.Button btnEnableLogs;
        private System.Windows.Forms.Button btnDisableLogs;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PropertyUtilUI));
            this.globalSettingsGroupBox = new System.Windows.Forms.GroupBox();
            this.labeledControl40 = new PropertyUtil.LabeledControl();
            this.LogFileSizeUpDown = new System.Windows.Forms.NumericUpDown();
            this.wakeUpTimeUpDwn = new System.Windows.Forms.NumericUpDown();
            this.labeledControl2 = new PropertyUtil.LabeledControl();
            this.browseDFUButton = new System.Windows.Forms.Button();
            this.BrowsePathToLogoButton = new System.Windows.Forms.Button();
            this.labeledControl27 = new PropertyUtil.LabeledControl();
            this.labeledControl15 = new PropertyUtil.LabeledControl();
            this.labeledControl36 = new PropertyUtil.LabeledControl();
            this.labeledControl35 = new PropertyUtil.LabeledControl();
            this.labeledControl34 = new PropertyUtil.LabeledControl();
            this.labeledControl33 = new PropertyUtil.LabeledControl();
            this.labeledControl13 = new PropertyUtil.LabeledControl();
            this.labeledControl6 = new PropertyUtil.LabeledControl();
            this.labeledControl4 = new PropertyUtil.LabeledControl();
            this.labeledControl3 = new PropertyUtil.LabeledControl();
            this.labeledControl5 = new PropertyUtil.LabeledControl();
            this.labeledControl1 = new PropertyUtil.LabeledControl();
            this.synchronizationSettingsGroupBox = new System.Windows.Forms.GroupBox();
            this.labeledControl38 = new PropertyUtil.LabeledControl();
            this.labeledControl28 = new PropertyUtil.LabeledControl();
            this.syncOkSoundBrowseBtn = new System.Windows.Forms.Button();
            this.labeledControl14 = new PropertyUtil.LabeledControl();
            this.labeledControl12 = new PropertyUtil.LabeledControl();
            this.labeledControl11 = new PropertyUtil.LabeledControl();
            this.labeledControl31 = new PropertyUtil.LabeledControl();
            this.labeledControl10 = new PropertyUtil.LabeledControl();
            this.labeledControl9 = new PropertyUtil.LabeledControl();
            this.labeledControl8 = new PropertyUtil.LabeledControl();
            this.labeledControl7 = new PropertyUtil.LabeledControl();
            this.penSettingsGroupBox = new System.Windows.Forms.GroupBox();
            this.labeledControl42 = new PropertyUtil.LabeledControl();
            this.labeledControl41 = new PropertyUtil.LabeledControl();
            this.labeledControl23 = new PropertyUtil.LabeledControl();
            this.labeledControl20 = new PropertyUtil.LabeledControl();
            this.labeledControl22 = new PropertyUtil.LabeledControl();
            this.labeledControl19 = new PropertyUtil.LabeledControl();
            this.labeledControl18 = new PropertyUtil.LabeledControl();
            this.labeledControl24 = new PropertyUtil.LabeledControl();
            this.labeledControl21 = new PropertyUtil.LabeledControl();
            this.labeledControl17 = new PropertyUtil.LabeledControl();
            this.labeledControl16 = new PropertyUtil.LabeledControl();
            this.bluetoothSettingsGroupBox = new System.Windows.Forms.GroupBox();
            this.labeledControl37 = new PropertyUtil.LabeledControl();
            this.labeledControl30 = new PropertyUtil.LabeledControl();
            this.labeledControl25 = new PropertyUtil.LabeledControl();
            this.labeledControl26 = new PropertyUtil.LabeledControl();
            this.generalAndSysTraySettigsGroupBox = new System.Windows.Forms.GroupBox();
            this.labeledControl32 = new PropertyUtil.LabeledControl();
            this.labeledControl39 = new PropertyUtil.LabeledControl();
            this.labeledControl29 = new PropertyUtil.LabeledControl();
            this.exitBtn = new System.Windows.Forms.Button();
            this.saveBtn = new System.Windows.Forms.Button();
            this.aboutBtn = new System.Windows.Forms.Button();
            this.browseForLogoDlg = new System.Windows.Forms.OpenFileDialog();
            this.browseForWavDlg = new System.Windows.Forms.OpenFileDialog();
            this.obButton = new System.Windows.Forms.Button();
            this.browseForDFUDlg = new System.Windows.Forms.OpenFileDialog();
            this.btnEnableLogs = new System.Windows.Forms.Button();
            this.btnDisableLogs = new System.Windows.Forms.Button();
            this.globalSettingsGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.LogFileSizeUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.wakeUpTimeUpDwn)).BeginInit();
            this.synchronizationSettingsGroupBox.SuspendLayout();
            this.penSettingsGroupBox.SuspendLayout();
            this.bluetoothSettingsGroupBox.SuspendLayout();
            this.generalAndSysTraySettigsGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // globalSettingsGroupBox
            // 
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl40);
            this.globalSettingsGroupBox.Controls.Add(this.LogFileSizeUpDown);
            this.globalSettingsGroupBox.Controls.Add(this.wakeUpTimeUpDwn);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl2);
            this.globalSettingsGroupBox.Controls.Add(this.browseDFUButton);
            this.globalSettingsGroupBox.Controls.Add(this.BrowsePathToLogoButton);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl27);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl15);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl36);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl35);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl34);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl33);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl13);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl6);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl4);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl3);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl5);
            this.globalSettingsGroupBox.Controls.Add(this.labeledControl1);
            this.globalSettingsGroupBox.Location = new System.Drawing.Point(12, 12);
            this.globalSettingsGroupBox.Name = "globalSettingsGroupBox";
            this.globalSettingsGroupBox.Size = new System.Drawing.Size(346, 418);
            this.globalSettingsGroupBox.TabIndex = 0;
            this.globalSettingsGroupBox.TabStop = false;
            this.globalSettingsGroupBox.Text = "Global settings";
            // 
            // labeledControl40
            // 
            this.labeledControl40.CheckBox.AutoSize = true;
            this.labeledControl40.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl40.CheckBox.Location = new System.Drawing.Point(230, 0);
            this.labeledControl40.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl40.CheckBox.Name = "checkBox";
            this.labeledControl40.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl40.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl40.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl40.CheckBox.TabIndex = 1;
            this.labeledControl40.CheckBox.Text = "Enabled";
            this.labeledControl40.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl40.ComboBox
            // 
            this.labeledControl40.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl40.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl40.ComboBox.FormattingEnabled = true;
            this.labeledControl40.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl40.ComboBox.Name = "comboBox";
            this.labeledControl40.ComboBox.TabIndex = 3;
            this.labeledControl40.ComboBox.Visible = false;
            this.labeledControl40.ControlTitle = "Help";
            this.labeledControl40.EnableCheckBox = true;
            this.labeledControl40.EnableComboBox = false;
            this.labeledControl40.EnableTextbox = false;
            this.labeledControl40.IsModified = true;
            this.labeledControl40.Location = new System.Drawing.Point(12, 389);
            this.labeledControl40.Name = "labeledControl40";
            this.labeledControl40.Size = new System.Drawing.Size(316, 23);
            this.labeledControl40.TabIndex = 17;
            // 
            // labeledControl40.TextBox
            // 
            this.labeledControl40.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl40.TextBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl40.TextBox.Name = "textBox";
            this.labeledControl40.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl40.TextBox.TabIndex = 2;
            this.labeledControl40.TextBox.Visible = false;
            // 
            // LogFileSizeUpDown
            // 
            this.LogFileSizeUpDown.Location = new System.Drawing.Point(196, 74);
            this.LogFileSizeUpDown.Maximum = new decimal(new int[] {
            2000,
            0,
            0,
            0});
            this.LogFileSizeUpDown.Minimum = new decimal(new int[] {
            50,
            0,
            0,
            0});
            this.LogFileSizeUpDown.Name = "LogFileSizeUpDown";
            this.LogFileSizeUpDown.Size = new System.Drawing.Size(122, 20);
            this.LogFileSizeUpDown.TabIndex = 3;
            this.LogFileSizeUpDown.Value = new decimal(new int[] {
            2000,
            0,
            0,
            0});
            this.LogFileSizeUpDown.ValueChanged += new System.EventHandler(this.LogFileSizeUpDown_ValueChanged);
            this.LogFileSizeUpDown.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.LogFileSizeUpDown_KeyPress);
            // 
            // wakeUpTimeUpDwn
            // 
            this.wakeUpTimeUpDwn.Location = new System.Drawing.Point(195, 159);
            this.wakeUpTimeUpDwn.Maximum = new decimal(new int[] {
            86400,
            0,
            0,
            0});
            this.wakeUpTimeUpDwn.Name = "wakeUpTimeUpDwn";
            this.wakeUpTimeUpDwn.Size = new System.Drawing.Size(123, 20);
            this.wakeUpTimeUpDwn.TabIndex = 8;
            this.wakeUpTimeUpDwn.ValueChanged += new System.EventHandler(this.wakeUpTimeUpDwn_ValueChanged);
            this.wakeUpTimeUpDwn.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.wakeUpTimeUpDwn_KeyPress);
            // 
            // labeledControl2
            // 
            this.labeledControl2.CheckBox.AutoSize = true;
            this.labeledControl2.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl2.CheckBox.Location = new System.Drawing.Point(230, 0);
            this.labeledControl2.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl2.CheckBox.Name = "checkBox";
            this.labeledControl2.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl2.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl2.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl2.CheckBox.TabIndex = 1;
            this.labeledControl2.CheckBox.Text = "Enabled";
            this.labeledControl2.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl2.ComboBox
            // 
            this.labeledControl2.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl2.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl2.ComboBox.FormattingEnabled = true;
            this.labeledControl2.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl2.ComboBox.Name = "comboBox";
            this.labeledControl2.ComboBox.TabIndex = 3;
            this.labeledControl2.ComboBox.Visible = false;
            this.labeledControl2.ControlTitle = "OverridePasswordProtection";
            this.labeledControl2.EnableCheckBox = true;
            this.labeledControl2.EnableComboBox = false;
            this.labeledControl2.EnableTextbox = false;
            this.labeledControl2.IsModified = true;
            this.labeledControl2.Location = new System.Drawing.Point(12, 362);
            this.labeledControl2.Name = "labeledControl2";
            this.labeledControl2.Size = new System.Drawing.Size(316, 23);
            this.labeledControl2.TabIndex = 16;
            // 
            // labeledControl2.TextBox
            // 
            this.labeledControl2.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl2.TextBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl2.TextBox.Name = "textBox";
            this.labeledControl2.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl2.TextBox.TabIndex = 2;
            this.labeledControl2.TextBox.Visible = false;
            // 
            // browseDFUButton
            // 
            this.browseDFUButton.Location = new System.Drawing.Point(113, 214);
            this.browseDFUButton.Name = "browseDFUButton";
            this.browseDFUButton.Size = new System.Drawing.Size(75, 23);
            this.browseDFUButton.TabIndex = 11;
            this.browseDFUButton.Text = "Browse";
            this.browseDFUButton.UseVisualStyleBackColor = true;
            this.browseDFUButton.Click += new System.EventHandler(this.browseDFUButton_Click);
            // 
            // BrowsePathToLogoButton
            // 
            this.BrowsePathToLogoButton.Location = new System.Drawing.Point(113, 101);
            this.BrowsePathToLogoButton.Name = "BrowsePathToLogoButton";
            this.BrowsePathToLogoButton.Size = new System.Drawing.Size(75, 23);
            this.BrowsePathToLogoButton.TabIndex = 5;
            this.BrowsePathToLogoButton.Text = "Browse";
            this.BrowsePathToLogoButton.UseVisualStyleBackColor = true;
            this.BrowsePathToLogoButton.Click += new System.EventHandler(this.BrowsePathToLogoButton_Click);
            // 
            // labeledControl27
            // 
            this.labeledControl27.CheckBox.AutoSize = true;
            this.labeledControl27.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl27.CheckBox.Location = new System.Drawing.Point(230, 0);
            this.labeledControl27.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl27.CheckBox.Name = "checkBox";
            this.labeledControl27.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl27.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl27.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl27.CheckBox.TabIndex = 1;
            this.labeledControl27.CheckBox.Text = "Enabled";
            this.labeledControl27.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl27.ComboBox
            // 
            this.labeledControl27.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl27.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl27.ComboBox.FormattingEnabled = true;
            this.labeledControl27.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl27.ComboBox.Name = "comboBox";
            this.labeledControl27.ComboBox.TabIndex = 3;
            this.labeledControl27.ComboBox.Visible = false;
            this.labeledControl27.ControlTitle = "PenPostUrl";
            this.labeledControl27.EnableCheckBox = true;
            this.labeledControl27.EnableComboBox = false;
            this.labeledControl27.EnableTextbox = true;
            this.labeledControl27.IsModified = true;
            this.labeledControl27.Location = new System.Drawing.Point(12, 333);
            this.labeledControl27.Name = "labeledControl27";
            this.labeledControl27.Size = new System.Drawing.Size(316, 23);
            this.labeledControl27.TabIndex = 15;
            // 
            // labeledControl27.TextBox
            // 
            this.labeledControl27.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl27.TextBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl27.TextBox.Name = "textBox";
            this.labeledControl27.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl27.TextBox.TabIndex = 2;
            // 
            // labeledControl15
            // 
            this.labeledControl15.CheckBox.AutoSize = true;
            this.labeledControl15.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl15.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl15.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl15.CheckBox.Name = "checkBox";
            this.labeledControl15.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl15.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl15.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl15.CheckBox.TabIndex = 1;
            this.labeledControl15.CheckBox.Text = "checkBox1";
            this.labeledControl15.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl15.CheckBox.Visible = false;
            // 
            // labeledControl15.ComboBox
            // 
            this.labeledControl15.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl15.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl15.ComboBox.FormattingEnabled = true;
            this.labeledControl15.ComboBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl15.ComboBox.Name = "comboBox";
            this.labeledControl15.ComboBox.TabIndex = 3;
            this.labeledControl15.ComboBox.Visible = false;
            this.labeledControl15.ControlTitle = "PathToDfu";
            this.labeledControl15.EnableCheckBox = false;
            this.labeledControl15.EnableComboBox = false;
            this.labeledControl15.EnableTextbox = true;
            this.labeledControl15.IsModified = true;
            this.labeledControl15.Location = new System.Drawing.Point(12, 217);
            this.labeledControl15.Name = "labeledControl15";
            this.labeledControl15.Size = new System.Drawing.Size(316, 23);
            this.labeledControl15.TabIndex = 10;
            // 
            // labeledControl15.TextBox
            // 
            this.labeledControl15.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl15.TextBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl15.TextBox.Name = "textBox";
            this.labeledControl15.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl15.TextBox.TabIndex = 2;
            // 
            // labeledControl36
            // 
            this.labeledControl36.CheckBox.AutoSize = true;
            this.labeledControl36.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl36.CheckBox.Location = new System.Drawing.Point(230, 0);
            this.labeledControl36.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl36.CheckBox.Name = "checkBox";
            this.labeledControl36.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl36.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl36.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl36.CheckBox.TabIndex = 1;
            this.labeledControl36.CheckBox.Text = "Enabled";
            this.labeledControl36.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl36.ComboBox
            // 
            this.labeledControl36.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl36.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl36.ComboBox.FormattingEnabled = true;
            this.labeledControl36.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl36.ComboBox.Name = "comboBox";
            this.labeledControl36.ComboBox.TabIndex = 3;
            this.labeledControl36.ComboBox.Visible = false;
            this.labeledControl36.ControlTitle = "PenKeyLoaderPro";
            this.labeledControl36.EnableCheckBox = true;
            this.labeledControl36.EnableComboBox = false;
            this.labeledControl36.EnableTextbox = false;
            this.labeledControl36.IsModified = true;
            this.labeledControl36.Location = new System.Drawing.Point(12, 304);
            this.labeledControl36.Name = "labeledControl36";
            this.labeledControl36.Size = new System.Drawing.Size(316, 23);
            this.labeledControl36.TabIndex = 14;
            // 
            // labeledControl36.TextBox
            // 
            this.labeledControl36.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl36.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl36.TextBox.Name = "textBox";
            this.labeledControl36.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl36.TextBox.TabIndex = 2;
            this.labeledControl36.TextBox.Visible = false;
            // 
            // labeledControl35
            // 
            this.labeledControl35.CheckBox.AutoSize = true;
            this.labeledControl35.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl35.CheckBox.Location = new System.Drawing.Point(230, 0);
            this.labeledControl35.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl35.CheckBox.Name = "checkBox";
            this.labeledControl35.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl35.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl35.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl35.CheckBox.TabIndex = 1;
            this.labeledControl35.CheckBox.Text = "Enabled";
            this.labeledControl35.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl35.ComboBox
            // 
            this.labeledControl35.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl35.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl35.ComboBox.FormattingEnabled = true;
            this.labeledControl35.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl35.ComboBox.Name = "comboBox";
            this.labeledControl35.ComboBox.TabIndex = 3;
            this.labeledControl35.ComboBox.Visible = false;
            this.labeledControl35.ControlTitle = "PenKeyLoader";
            this.labeledControl35.EnableCheckBox = true;
            this.labeledControl35.EnableComboBox = false;
            this.labeledControl35.EnableTextbox = false;
            this.labeledControl35.IsModified = true;
            this.labeledControl35.Location = new System.Drawing.Point(12, 275);
            this.labeledControl35.Name = "labeledControl35";
            this.labeledControl35.Size = new System.Drawing.Size(316, 23);
            this.labeledControl35.TabIndex = 13;
            // 
            // labeledControl35.TextBox
            // 
            this.labeledControl35.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl35.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl35.TextBox.Name = "textBox";
            this.labeledControl35.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl35.TextBox.TabIndex = 2;
            this.labeledControl35.TextBox.Visible = false;
            // 
            // labeledControl34
            // 
            this.labeledControl34.CheckBox.AutoSize = true;
            this.labeledControl34.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl34.CheckBox.Location = new System.Drawing.Point(230, 0);
            this.labeledControl34.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl34.CheckBox.Name = "checkBox";
            this.labeledControl34.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl34.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl34.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl34.CheckBox.TabIndex = 1;
            this.labeledControl34.CheckBox.Text = "Enabled";
            this.labeledControl34.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl34.ComboBox
            // 
            this.labeledControl34.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl34.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl34.ComboBox.FormattingEnabled = true;
            this.labeledControl34.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl34.ComboBox.Name = "comboBox";
            this.labeledControl34.ComboBox.TabIndex = 3;
            this.labeledControl34.ComboBox.Visible = false;
            this.labeledControl34.ControlTitle = "BrowseDFU";
            this.labeledControl34.EnableCheckBox = true;
            this.labeledControl34.EnableComboBox = false;
            this.labeledControl34.EnableTextbox = false;
            this.labeledControl34.IsModified = true;
            this.labeledControl34.Location = new System.Drawing.Point(12, 246);
            this.labeledControl34.Name = "labeledControl34";
            this.labeledControl34.Size = new System.Drawing.Size(316, 23);
            this.labeledControl34.TabIndex = 12;
            // 
            // labeledControl34.TextBox
            // 
            this.labeledControl34.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl34.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl34.TextBox.Name = "textBox";
            this.labeledControl34.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl34.TextBox.TabIndex = 2;
            this.labeledControl34.TextBox.Visible = false;
            // 
            // labeledControl33
            // 
            this.labeledControl33.CheckBox.AutoSize = true;
            this.labeledControl33.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl33.CheckBox.Location = new System.Drawing.Point(230, 0);
            this.labeledControl33.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl33.CheckBox.Name = "checkBox";
            this.labeledControl33.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl33.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl33.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl33.CheckBox.TabIndex = 1;
            this.labeledControl33.CheckBox.Text = "Enabled";
            this.labeledControl33.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl33.ComboBox
            // 
            this.labeledControl33.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl33.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl33.ComboBox.FormattingEnabled = true;
            this.labeledControl33.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl33.ComboBox.Name = "comboBox";
            this.labeledControl33.ComboBox.TabIndex = 3;
            this.labeledControl33.ComboBox.Visible = false;
            this.labeledControl33.ControlTitle = "PenUpgrader";
            this.labeledControl33.EnableCheckBox = true;
            this.labeledControl33.EnableComboBox = false;
            this.labeledControl33.EnableTextbox = false;
            this.labeledControl33.IsModified = true;
            this.labeledControl33.Location = new System.Drawing.Point(12, 188);
            this.labeledControl33.Name = "labeledControl33";
            this.labeledControl33.Size = new System.Drawing.Size(316, 23);
            this.labeledControl33.TabIndex = 9;
            // 
            // labeledControl33.TextBox
            // 
            this.labeledControl33.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl33.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl33.TextBox.Name = "textBox";
            this.labeledControl33.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl33.TextBox.TabIndex = 2;
            this.labeledControl33.TextBox.Visible = false;
            // 
            // labeledControl13
            // 
            this.labeledControl13.CheckBox.AutoSize = true;
            this.labeledControl13.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl13.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl13.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl13.CheckBox.Name = "checkBox";
            this.labeledControl13.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl13.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl13.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl13.CheckBox.TabIndex = 1;
            this.labeledControl13.CheckBox.Text = "checkBox1";
            this.labeledControl13.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl13.CheckBox.Visible = false;
            // 
            // labeledControl13.ComboBox
            // 
            this.labeledControl13.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl13.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl13.ComboBox.FormattingEnabled = true;
            this.labeledControl13.ComboBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl13.ComboBox.Name = "comboBox";
            this.labeledControl13.ComboBox.TabIndex = 3;
            this.labeledControl13.ComboBox.Visible = false;
            this.labeledControl13.ControlTitle = "WakeUpTime";
            this.labeledControl13.EnableCheckBox = false;
            this.labeledControl13.EnableComboBox = false;
            this.labeledControl13.EnableTextbox = true;
            this.labeledControl13.IsModified = true;
            this.labeledControl13.Location = new System.Drawing.Point(12, 159);
            this.labeledControl13.Name = "labeledControl13";
            this.labeledControl13.Size = new System.Drawing.Size(316, 23);
            this.labeledControl13.TabIndex = 7;
            // 
            // labeledControl13.TextBox
            // 
            this.labeledControl13.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl13.TextBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl13.TextBox.Name = "textBox";
            this.labeledControl13.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl13.TextBox.TabIndex = 2;
            // 
            // labeledControl6
            // 
            this.labeledControl6.CheckBox.AutoSize = true;
            this.labeledControl6.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl6.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl6.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl6.CheckBox.Name = "checkBox";
            this.labeledControl6.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl6.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl6.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl6.CheckBox.TabIndex = 1;
            this.labeledControl6.CheckBox.Text = "checkBox1";
            this.labeledControl6.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl6.CheckBox.Visible = false;
            // 
            // labeledControl6.ComboBox
            // 
            this.labeledControl6.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl6.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl6.ComboBox.FormattingEnabled = true;
            this.labeledControl6.ComboBox.Items.AddRange(new object[] {
            "0",
            "1"});
            this.labeledControl6.ComboBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl6.ComboBox.Name = "comboBox";
            this.labeledControl6.ComboBox.TabIndex = 3;
            this.labeledControl6.ControlTitle = "SetWakeUpTimeWhenDocked";
            this.labeledControl6.EnableCheckBox = false;
            this.labeledControl6.EnableComboBox = true;
            this.labeledControl6.EnableTextbox = false;
            this.labeledControl6.IsModified = true;
            this.labeledControl6.Location = new System.Drawing.Point(12, 130);
            this.labeledControl6.Name = "labeledControl6";
            this.labeledControl6.Size = new System.Drawing.Size(316, 23);
            this.labeledControl6.TabIndex = 6;
            // 
            // labeledControl6.TextBox
            // 
            this.labeledControl6.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl6.TextBox.Location = new System.Drawing.Point(195, 0);
            this.labeledControl6.TextBox.Name = "textBox";
            this.labeledControl6.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl6.TextBox.TabIndex = 2;
            this.labeledControl6.TextBox.Visible = false;
            // 
            // labeledControl4
            // 
            this.labeledControl4.CheckBox.AutoSize = true;
            this.labeledControl4.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl4.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl4.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl4.CheckBox.Name = "checkBox";
            this.labeledControl4.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl4.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl4.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl4.CheckBox.TabIndex = 1;
            this.labeledControl4.CheckBox.Text = "checkBox1";
            this.labeledControl4.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl4.CheckBox.Visible = false;
            // 
            // labeledControl4.ComboBox
            // 
            this.labeledControl4.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl4.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl4.ComboBox.FormattingEnabled = true;
            this.labeledControl4.ComboBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl4.ComboBox.Name = "comboBox";
            this.labeledControl4.ComboBox.TabIndex = 3;
            this.labeledControl4.ComboBox.Visible = false;
            this.labeledControl4.ControlTitle = "LogFileSize";
            this.labeledControl4.EnableCheckBox = false;
            this.labeledControl4.EnableComboBox = false;
            this.labeledControl4.EnableTextbox = true;
            this.labeledControl4.IsModified = true;
            this.labeledControl4.Location = new System.Drawing.Point(12, 74);
            this.labeledControl4.Name = "labeledControl4";
            this.labeledControl4.Size = new System.Drawing.Size(316, 23);
            this.labeledControl4.TabIndex = 2;
            // 
            // labeledControl4.TextBox
            // 
            this.labeledControl4.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl4.TextBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl4.TextBox.Name = "textBox";
            this.labeledControl4.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl4.TextBox.TabIndex = 2;
            // 
            // labeledControl3
            // 
            this.labeledControl3.CheckBox.AutoSize = true;
            this.labeledControl3.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl3.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl3.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl3.CheckBox.Name = "checkBox";
            this.labeledControl3.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl3.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl3.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl3.CheckBox.TabIndex = 1;
            this.labeledControl3.CheckBox.Text = "checkBox1";
            this.labeledControl3.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl3.CheckBox.Visible = false;
            // 
            // labeledControl3.ComboBox
            // 
            this.labeledControl3.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl3.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl3.ComboBox.FormattingEnabled = true;
            this.labeledControl3.ComboBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl3.ComboBox.Name = "comboBox";
            this.labeledControl3.ComboBox.TabIndex = 3;
            this.labeledControl3.ComboBox.Visible = false;
            this.labeledControl3.ControlTitle = "LogFileLocation";
            this.labeledControl3.EnableCheckBox = false;
            this.labeledControl3.EnableComboBox = false;
            this.labeledControl3.EnableTextbox = true;
            this.labeledControl3.IsModified = true;
            this.labeledControl3.Location = new System.Drawing.Point(12, 45);
            this.labeledControl3.Name = "labeledControl3";
            this.labeledControl3.Size = new System.Drawing.Size(316, 23);
            this.labeledControl3.TabIndex = 1;
            // 
            // labeledControl3.TextBox
            // 
            this.labeledControl3.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl3.TextBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl3.TextBox.Name = "textBox";
            this.labeledControl3.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl3.TextBox.TabIndex = 2;
            // 
            // labeledControl5
            // 
            this.labeledControl5.CheckBox.AutoSize = true;
            this.labeledControl5.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl5.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl5.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl5.CheckBox.Name = "checkBox";
            this.labeledControl5.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl5.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl5.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl5.CheckBox.TabIndex = 1;
            this.labeledControl5.CheckBox.Text = "checkBox1";
            this.labeledControl5.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl5.CheckBox.Visible = false;
            // 
            // labeledControl5.ComboBox
            // 
            this.labeledControl5.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl5.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl5.ComboBox.FormattingEnabled = true;
            this.labeledControl5.ComboBox.Items.AddRange(new object[] {
            "0",
            "1"});
            this.labeledControl5.ComboBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl5.ComboBox.Name = "comboBox";
            this.labeledControl5.ComboBox.TabIndex = 3;
            this.labeledControl5.ComboBox.Visible = false;
            this.labeledControl5.ControlTitle = "PathToLogo";
            this.labeledControl5.EnableCheckBox = false;
            this.labeledControl5.EnableComboBox = false;
            this.labeledControl5.EnableTextbox = true;
            this.labeledControl5.IsModified = true;
            this.labeledControl5.Location = new System.Drawing.Point(12, 103);
            this.labeledControl5.Name = "labeledControl5";
            this.labeledControl5.Size = new System.Drawing.Size(316, 23);
            this.labeledControl5.TabIndex = 4;
            // 
            // labeledControl5.TextBox
            // 
            this.labeledControl5.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl5.TextBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl5.TextBox.Name = "textBox";
            this.labeledControl5.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl5.TextBox.TabIndex = 2;
            // 
            // labeledControl1
            // 
            this.labeledControl1.CheckBox.AutoSize = true;
            this.labeledControl1.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl1.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl1.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl1.CheckBox.Name = "checkBox";
            this.labeledControl1.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl1.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl1.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl1.CheckBox.TabIndex = 1;
            this.labeledControl1.CheckBox.Text = "checkBox1";
            this.labeledControl1.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl1.CheckBox.Visible = false;
            // 
            // labeledControl1.ComboBox
            // 
            this.labeledControl1.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl1.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl1.ComboBox.FormattingEnabled = true;
            this.labeledControl1.ComboBox.Items.AddRange(new object[] {
            "0",
            "1"});
            this.labeledControl1.ComboBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl1.ComboBox.Name = "comboBox";
            this.labeledControl1.ComboBox.TabIndex = 3;
            this.labeledControl1.ControlTitle = "EnableObex";
            this.labeledControl1.EnableCheckBox = false;
            this.labeledControl1.EnableComboBox = true;
            this.labeledControl1.EnableTextbox = false;
            this.labeledControl1.IsModified = true;
            this.labeledControl1.Location = new System.Drawing.Point(12, 19);
            this.labeledControl1.Name = "labeledControl1";
            this.labeledControl1.Size = new System.Drawing.Size(316, 23);
            this.labeledControl1.TabIndex = 0;
            // 
            // labeledControl1.TextBox
            // 
            this.labeledControl1.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl1.TextBox.Location = new System.Drawing.Point(222, 0);
            this.labeledControl1.TextBox.Name = "textBox";
            this.labeledControl1.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl1.TextBox.TabIndex = 2;
            this.labeledControl1.TextBox.Visible = false;
            // 
            // synchronizationSettingsGroupBox
            // 
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl38);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl28);
            this.synchronizationSettingsGroupBox.Controls.Add(this.syncOkSoundBrowseBtn);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl14);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl12);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl11);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl31);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl10);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl9);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl8);
            this.synchronizationSettingsGroupBox.Controls.Add(this.labeledControl7);
            this.synchronizationSettingsGroupBox.Location = new System.Drawing.Point(366, 12);
            this.synchronizationSettingsGroupBox.Name = "synchronizationSettingsGroupBox";
            this.synchronizationSettingsGroupBox.Size = new System.Drawing.Size(372, 312);
            this.synchronizationSettingsGroupBox.TabIndex = 3;
            this.synchronizationSettingsGroupBox.TabStop = false;
            this.synchronizationSettingsGroupBox.Text = "Synchronization settings";
            // 
            // labeledControl38
            // 
            this.labeledControl38.CheckBox.AutoSize = true;
            this.labeledControl38.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl38.CheckBox.Location = new System.Drawing.Point(183, 0);
            this.labeledControl38.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl38.CheckBox.Name = "checkBox";
            this.labeledControl38.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl38.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl38.CheckBox.Size = new System.Drawing.Size(66, 23);
            this.labeledControl38.CheckBox.TabIndex = 1;
            this.labeledControl38.CheckBox.Text = "Visible";
            this.labeledControl38.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl38.ComboBox
            // 
            this.labeledControl38.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl38.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl38.ComboBox.FormattingEnabled = true;
            this.labeledControl38.ComboBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl38.ComboBox.Name = "comboBox";
            this.labeledControl38.ComboBox.TabIndex = 3;
            this.labeledControl38.ComboBox.Visible = false;
            this.labeledControl38.ControlTitle = "PenDataTransferTab";
            this.labeledControl38.EnableCheckBox = true;
            this.labeledControl38.EnableComboBox = false;
            this.labeledControl38.EnableTextbox = false;
            this.labeledControl38.IsModified = true;
            this.labeledControl38.Location = new System.Drawing.Point(12, 77);
            this.labeledControl38.Name = "labeledControl38";
            this.labeledControl38.Size = new System.Drawing.Size(260, 23);
            this.labeledControl38.TabIndex = 2;
            // 
            // labeledControl38.TextBox
            // 
            this.labeledControl38.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl38.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl38.TextBox.Name = "textBox";
            this.labeledControl38.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl38.TextBox.TabIndex = 2;
            this.labeledControl38.TextBox.Visible = false;
            // 
            // labeledControl28
            // 
            this.labeledControl28.CheckBox.AutoSize = true;
            this.labeledControl28.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl28.CheckBox.Location = new System.Drawing.Point(248, 0);
            this.labeledControl28.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl28.CheckBox.Name = "checkBox";
            this.labeledControl28.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl28.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl28.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl28.CheckBox.TabIndex = 1;
            this.labeledControl28.CheckBox.Text = "Enabled";
            this.labeledControl28.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl28.ComboBox
            // 
            this.labeledControl28.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl28.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl28.ComboBox.FormattingEnabled = true;
            this.labeledControl28.ComboBox.Items.AddRange(new object[] {
            "0",
            "1"});
            this.labeledControl28.ComboBox.Location = new System.Drawing.Point(127, 0);
            this.labeledControl28.ComboBox.Name = "comboBox";
            this.labeledControl28.ComboBox.TabIndex = 3;
            this.labeledControl28.ControlTitle = "ShowProgressBar";
            this.labeledControl28.EnableCheckBox = true;
            this.labeledControl28.EnableComboBox = true;
            this.labeledControl28.EnableTextbox = false;
            this.labeledControl28.IsModified = true;
            this.labeledControl28.Location = new System.Drawing.Point(12, 222);
            this.labeledControl28.Name = "labeledControl28";
            this.labeledControl28.Size = new System.Drawing.Size(334, 23);
            this.labeledControl28.TabIndex = 7;
            // 
            // labeledControl28.TextBox
            // 
            this.labeledControl28.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl28.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl28.TextBox.Name = "textBox";
            this.labeledControl28.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl28.TextBox.TabIndex = 2;
            this.labeledControl28.TextBox.Visible = false;
            // 
            // syncOkSoundBrowseBtn
            // 
            this.syncOkSoundBrowseBtn.Location = new System.Drawing.Point(279, 278);
            this.syncOkSoundBrowseBtn.Name = "syncOkSoundBrowseBtn";
            this.syncOkSoundBrowseBtn.Size = new System.Drawing.Size(75, 23);
            this.syncOkSoundBrowseBtn.TabIndex = 10;
            this.syncOkSoundBrowseBtn.Text = "Browse";
            this.syncOkSoundBrowseBtn.UseVisualStyleBackColor = true;
            this.syncOkSoundBrowseBtn.Click += new System.EventHandler(this.syncOkSoundBrowseBtn_Click);
            // 
            // labeledControl14
            // 
            this.labeledControl14.CheckBox.AutoSize = true;
            this.labeledControl14.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl14.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl14.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl14.CheckBox.Name = "checkBox";
            this.labeledControl14.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl14.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl14.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl14.CheckBox.TabIndex = 1;
            this.labeledControl14.CheckBox.Text = "checkBox1";
            this.labeledControl14.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl14.CheckBox.Visible = false;
            // 
            // labeledControl14.ComboBox
            // 
            this.labeledControl14.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl14.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl14.ComboBox.FormattingEnabled = true;
            this.labeledControl14.ComboBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl14.ComboBox.Name = "comboBox";
            this.labeledControl14.ComboBox.TabIndex = 3;
            this.labeledControl14.ComboBox.Visible = false;
            this.labeledControl14.ControlTitle = "SyncOkSound";
            this.labeledControl14.EnableCheckBox = false;
            this.labeledControl14.EnableComboBox = false;
            this.labeledControl14.EnableTextbox = true;
            this.labeledControl14.IsModified = true;
            this.labeledControl14.Location = new System.Drawing.Point(12, 280);
            this.labeledControl14.Name = "labeledControl14";
            this.labeledControl14.Size = new System.Drawing.Size(260, 23);
            this.labeledControl14.TabIndex = 9;
            // 
            // labeledControl14.TextBox
            // 
            this.labeledControl14.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl14.TextBox.Location = new System.Drawing.Point(128, 0);
            this.labeledControl14.TextBox.Name = "textBox";
            this.labeledControl14.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl14.TextBox.TabIndex = 2;
            // 
            // labeledControl12
            // 
            this.labeledControl12.CheckBox.AutoSize = true;
            this.labeledControl12.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl12.CheckBox.Location = new System.Drawing.Point(248, 0);
            this.labeledControl12.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl12.CheckBox.Name = "checkBox";
            this.labeledControl12.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl12.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl12.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl12.CheckBox.TabIndex = 1;
            this.labeledControl12.CheckBox.Text = "Enabled";
            this.labeledControl12.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl12.ComboBox
            // 
            this.labeledControl12.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl12.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl12.ComboBox.FormattingEnabled = true;
            this.labeledControl12.ComboBox.Items.AddRange(new object[] {
            "1",
            "2",
            "3"});
            this.labeledControl12.ComboBox.Location = new System.Drawing.Point(127, 0);
            this.labeledControl12.ComboBox.Name = "comboBox";
            this.labeledControl12.ComboBox.TabIndex = 3;
            this.labeledControl12.ControlTitle = "NotifyAction";
            this.labeledControl12.EnableCheckBox = true;
            this.labeledControl12.EnableComboBox = true;
            this.labeledControl12.EnableTextbox = false;
            this.labeledControl12.IsModified = true;
            this.labeledControl12.Location = new System.Drawing.Point(12, 193);
            this.labeledControl12.Name = "labeledControl12";
            this.labeledControl12.Size = new System.Drawing.Size(334, 23);
            this.labeledControl12.TabIndex = 6;
            // 
            // labeledControl12.TextBox
            // 
            this.labeledControl12.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl12.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl12.TextBox.Name = "textBox";
            this.labeledControl12.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl12.TextBox.TabIndex = 2;
            this.labeledControl12.TextBox.Visible = false;
            // 
            // labeledControl11
            // 
            this.labeledControl11.CheckBox.AutoSize = true;
            this.labeledControl11.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl11.CheckBox.Location = new System.Drawing.Point(342, 0);
            this.labeledControl11.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl11.CheckBox.Name = "checkBox";
            this.labeledControl11.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl11.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl11.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl11.CheckBox.TabIndex = 1;
            this.labeledControl11.CheckBox.Text = "Enabled";
            this.labeledControl11.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl11.CheckBox.Visible = false;
            // 
            // labeledControl11.ComboBox
            // 
            this.labeledControl11.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl11.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl11.ComboBox.FormattingEnabled = true;
            this.labeledControl11.ComboBox.Items.AddRange(new object[] {
            "1",
            "2"});
            this.labeledControl11.ComboBox.Location = new System.Drawing.Point(128, 0);
            this.labeledControl11.ComboBox.Name = "comboBox";
            this.labeledControl11.ComboBox.TabIndex = 3;
            this.labeledControl11.ControlTitle = "NotifyFailed";
            this.labeledControl11.EnableCheckBox = false;
            this.labeledControl11.EnableComboBox = true;
            this.labeledControl11.EnableTextbox = false;
            this.labeledControl11.IsModified = true;
            this.labeledControl11.Location = new System.Drawing.Point(12, 251);
            this.labeledControl11.Name = "labeledControl11";
            this.labeledControl11.Size = new System.Drawing.Size(260, 23);
            this.labeledControl11.TabIndex = 8;
            // 
            // labeledControl11.TextBox
            // 
            this.labeledControl11.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl11.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl11.TextBox.Name = "textBox";
            this.labeledControl11.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl11.TextBox.TabIndex = 2;
            this.labeledControl11.TextBox.Visible = false;
            // 
            // labeledControl31
            // 
            this.labeledControl31.CheckBox.AutoSize = true;
            this.labeledControl31.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl31.CheckBox.Location = new System.Drawing.Point(174, 0);
            this.labeledControl31.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl31.CheckBox.Name = "checkBox";
            this.labeledControl31.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl31.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl31.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl31.CheckBox.TabIndex = 1;
            this.labeledControl31.CheckBox.Text = "Enabled";
            this.labeledControl31.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl31.ComboBox
            // 
            this.labeledControl31.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl31.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl31.ComboBox.FormattingEnabled = true;
            this.labeledControl31.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl31.ComboBox.Name = "comboBox";
            this.labeledControl31.ComboBox.TabIndex = 3;
            this.labeledControl31.ComboBox.Visible = false;
            this.labeledControl31.ControlTitle = "SyncNow";
            this.labeledControl31.EnableCheckBox = true;
            this.labeledControl31.EnableComboBox = false;
            this.labeledControl31.EnableTextbox = false;
            this.labeledControl31.IsModified = true;
            this.labeledControl31.Location = new System.Drawing.Point(12, 22);
            this.labeledControl31.Name = "labeledControl31";
            this.labeledControl31.Size = new System.Drawing.Size(260, 23);
            this.labeledControl31.TabIndex = 0;
            // 
            // labeledControl31.TextBox
            // 
            this.labeledControl31.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl31.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl31.TextBox.Name = "textBox";
            this.labeledControl31.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl31.TextBox.TabIndex = 2;
            this.labeledControl31.TextBox.Visible = false;
            // 
            // labeledControl10
            // 
            this.labeledControl10.CheckBox.AutoSize = true;
            this.labeledControl10.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl10.CheckBox.Location = new System.Drawing.Point(248, 0);
            this.labeledControl10.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl10.CheckBox.Name = "checkBox";
            this.labeledControl10.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl10.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl10.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl10.CheckBox.TabIndex = 1;
            this.labeledControl10.CheckBox.Text = "Enabled";
            this.labeledControl10.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl10.ComboBox
            // 
            this.labeledControl10.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl10.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl10.ComboBox.FormattingEnabled = true;
            this.labeledControl10.ComboBox.Items.AddRange(new object[] {
            "1",
            "2",
            "3"});
            this.labeledControl10.ComboBox.Location = new System.Drawing.Point(127, 0);
            this.labeledControl10.ComboBox.Name = "comboBox";
            this.labeledControl10.ComboBox.TabIndex = 3;
            this.labeledControl10.ControlTitle = "SyncMode";
            this.labeledControl10.EnableCheckBox = true;
            this.labeledControl10.EnableComboBox = true;
            this.labeledControl10.EnableTextbox = false;
            this.labeledControl10.IsModified = true;
            this.labeledControl10.Location = new System.Drawing.Point(12, 164);
            this.labeledControl10.Name = "labeledControl10";
            this.labeledControl10.Size = new System.Drawing.Size(334, 23);
            this.labeledControl10.TabIndex = 5;
            // 
            // labeledControl10.TextBox
            // 
            this.labeledControl10.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl10.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl10.TextBox.Name = "textBox";
            this.labeledControl10.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl10.TextBox.TabIndex = 2;
            this.labeledControl10.TextBox.Visible = false;
            // 
            // labeledControl9
            // 
            this.labeledControl9.CheckBox.AutoSize = true;
            this.labeledControl9.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl9.CheckBox.Location = new System.Drawing.Point(248, 0);
            this.labeledControl9.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl9.CheckBox.Name = "checkBox";
            this.labeledControl9.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl9.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl9.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl9.CheckBox.TabIndex = 1;
            this.labeledControl9.CheckBox.Text = "Enabled";
            this.labeledControl9.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl9.ComboBox
            // 
            this.labeledControl9.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl9.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl9.ComboBox.FormattingEnabled = true;
            this.labeledControl9.ComboBox.Items.AddRange(new object[] {
            "0",
            "1"});
            this.labeledControl9.ComboBox.Location = new System.Drawing.Point(127, 0);
            this.labeledControl9.ComboBox.Name = "comboBox";
            this.labeledControl9.ComboBox.TabIndex = 3;
            this.labeledControl9.ControlTitle = "SetPenClock";
            this.labeledControl9.EnableCheckBox = true;
            this.labeledControl9.EnableComboBox = true;
            this.labeledControl9.EnableTextbox = false;
            this.labeledControl9.IsModified = true;
            this.labeledControl9.Location = new System.Drawing.Point(12, 135);
            this.labeledControl9.Name = "labeledControl9";
            this.labeledControl9.Size = new System.Drawing.Size(334, 23);
            this.labeledControl9.TabIndex = 4;
            // 
            // labeledControl9.TextBox
            // 
            this.labeledControl9.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl9.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl9.TextBox.Name = "textBox";
            this.labeledControl9.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl9.TextBox.TabIndex = 2;
            this.labeledControl9.TextBox.Visible = false;
            // 
            // labeledControl8
            // 
            this.labeledControl8.CheckBox.AutoSize = true;
            this.labeledControl8.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl8.CheckBox.Location = new System.Drawing.Point(248, 0);
            this.labeledControl8.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl8.CheckBox.Name = "checkBox";
            this.labeledControl8.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl8.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl8.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl8.CheckBox.TabIndex = 1;
            this.labeledControl8.CheckBox.Text = "Enabled";
            this.labeledControl8.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl8.ComboBox
            // 
            this.labeledControl8.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl8.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl8.ComboBox.FormattingEnabled = true;
            this.labeledControl8.ComboBox.Items.AddRange(new object[] {
            "0",
            "1"});
            this.labeledControl8.ComboBox.Location = new System.Drawing.Point(127, 0);
            this.labeledControl8.ComboBox.Name = "comboBox";
            this.labeledControl8.ComboBox.TabIndex = 3;
            this.labeledControl8.ControlTitle = "DeleteDataFromPen";
            this.labeledControl8.EnableCheckBox = true;
            this.labeledControl8.EnableComboBox = true;
            this.labeledControl8.EnableTextbox = false;
            this.labeledControl8.IsModified = true;
            this.labeledControl8.Location = new System.Drawing.Point(12, 106);
            this.labeledControl8.Name = "labeledControl8";
            this.labeledControl8.Size = new System.Drawing.Size(334, 23);
            this.labeledControl8.TabIndex = 3;
            // 
            // labeledControl8.TextBox
            // 
            this.labeledControl8.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl8.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl8.TextBox.Name = "textBox";
            this.labeledControl8.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl8.TextBox.TabIndex = 2;
            this.labeledControl8.TextBox.Visible = false;
            // 
            // labeledControl7
            // 
            this.labeledControl7.CheckBox.AutoSize = true;
            this.labeledControl7.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl7.CheckBox.Location = new System.Drawing.Point(183, 0);
            this.labeledControl7.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl7.CheckBox.Name = "checkBox";
            this.labeledControl7.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl7.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl7.CheckBox.Size = new System.Drawing.Size(66, 23);
            this.labeledControl7.CheckBox.TabIndex = 1;
            this.labeledControl7.CheckBox.Text = "Visible";
            this.labeledControl7.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl7.ComboBox
            // 
            this.labeledControl7.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl7.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl7.ComboBox.FormattingEnabled = true;
            this.labeledControl7.ComboBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl7.ComboBox.Name = "comboBox";
            this.labeledControl7.ComboBox.TabIndex = 3;
            this.labeledControl7.ComboBox.Visible = false;
            this.labeledControl7.ControlTitle = "SyncTab";
            this.labeledControl7.EnableCheckBox = true;
            this.labeledControl7.EnableComboBox = false;
            this.labeledControl7.EnableTextbox = false;
            this.labeledControl7.IsModified = true;
            this.labeledControl7.Location = new System.Drawing.Point(12, 51);
            this.labeledControl7.Name = "labeledControl7";
            this.labeledControl7.Size = new System.Drawing.Size(260, 23);
            this.labeledControl7.TabIndex = 1;
            // 
            // labeledControl7.TextBox
            // 
            this.labeledControl7.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl7.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl7.TextBox.Name = "textBox";
            this.labeledControl7.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl7.TextBox.TabIndex = 2;
            this.labeledControl7.TextBox.Visible = false;
            // 
            // penSettingsGroupBox
            // 
            this.penSettingsGroupBox.Controls.Add(this.labeledControl42);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl41);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl23);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl20);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl22);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl19);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl18);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl24);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl21);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl17);
            this.penSettingsGroupBox.Controls.Add(this.labeledControl16);
            this.penSettingsGroupBox.Location = new System.Drawing.Point(366, 330);
            this.penSettingsGroupBox.Name = "penSettingsGroupBox";
            this.penSettingsGroupBox.Size = new System.Drawing.Size(372, 346);
            this.penSettingsGroupBox.TabIndex = 4;
            this.penSettingsGroupBox.TabStop = false;
            this.penSettingsGroupBox.Text = "Pen settings";
            // 
            // labeledControl42
            // 
            this.labeledControl42.CheckBox.AutoSize = true;
            this.labeledControl42.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl42.CheckBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl42.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl42.CheckBox.Name = "checkBox";
            this.labeledControl42.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl42.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl42.CheckBox.Size = new System.Drawing.Size(66, 23);
            this.labeledControl42.CheckBox.TabIndex = 1;
            this.labeledControl42.CheckBox.Text = "Visible";
            this.labeledControl42.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl42.ComboBox
            // 
            this.labeledControl42.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl42.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl42.ComboBox.FormattingEnabled = true;
            this.labeledControl42.ComboBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl42.ComboBox.Name = "comboBox";
            this.labeledControl42.ComboBox.TabIndex = 3;
            this.labeledControl42.ComboBox.Visible = false;
            this.labeledControl42.ControlTitle = "ShipmentMode";
            this.labeledControl42.EnableCheckBox = true;
            this.labeledControl42.EnableComboBox = false;
            this.labeledControl42.EnableTextbox = false;
            this.labeledControl42.IsModified = true;
            this.labeledControl42.Location = new System.Drawing.Point(12, 45);
            this.labeledControl42.Name = "labeledControl42";
            this.labeledControl42.Size = new System.Drawing.Size(261, 23);
            this.labeledControl42.TabIndex = 1;
            // 
            // labeledControl42.TextBox
            // 
            this.labeledControl42.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl42.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl42.TextBox.Name = "textBox";
            this.labeledControl42.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl42.TextBox.TabIndex = 2;
            this.labeledControl42.TextBox.Visible = false;
            // 
            // labeledControl41
            // 
            this.labeledControl41.CheckBox.AutoSize = true;
            this.labeledControl41.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl41.CheckBox.Location = new System.Drawing.Point(248, 0);
            this.labeledControl41.CheckBox.Name = "checkBox";
            this.labeledControl41.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl41.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl41.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl41.CheckBox.TabIndex = 5;
            this.labeledControl41.CheckBox.Text = "Enabled";
            this.labeledControl41.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl41.ComboBox
            // 
            this.labeledControl41.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl41.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl41.ComboBox.FormattingEnabled = true;
            this.labeledControl41.ComboBox.Items.AddRange(new object[] {
            "0",
            "1"});
            this.labeledControl41.ComboBox.Location = new System.Drawing.Point(127, 0);
            this.labeledControl41.ComboBox.Name = "comboBox";
            this.labeledControl41.ComboBox.TabIndex = 7;
            this.labeledControl41.ControlTitle = "SavePenPassword";
            this.labeledControl41.EnableCheckBox = true;
            this.labeledControl41.EnableComboBox = true;
            this.labeledControl41.EnableTextbox = false;
            this.labeledControl41.IsModified = true;
            this.labeledControl41.Location = new System.Drawing.Point(12, 309);
            this.labeledControl41.Name = "labeledControl41";
            this.labeledControl41.Size = new System.Drawing.Size(334, 23);
            this.labeledControl41.TabIndex = 10;
            // 
            // labeledControl41.TextBox
            // 
            this.labeledControl41.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl41.TextBox.Location = new System.Drawing.Point(117, 0);
            this.labeledControl41.TextBox.Name = "textBox";
            this.labeledControl41.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl41.TextBox.TabIndex = 6;
            this.labeledControl41.TextBox.Visible = false;
            // 
            // labeledControl23
            // 
            this.labeledControl23.CheckBox.AutoSize = true;
            this.labeledControl23.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl23.CheckBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl23.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl23.CheckBox.Name = "checkBox";
            this.labeledControl23.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl23.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl23.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl23.CheckBox.TabIndex = 1;
            this.labeledControl23.CheckBox.Text = "Enabled";
            this.labeledControl23.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl23.ComboBox
            // 
            this.labeledControl23.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl23.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl23.ComboBox.FormattingEnabled = true;
            this.labeledControl23.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl23.ComboBox.Name = "comboBox";
            this.labeledControl23.ComboBox.TabIndex = 3;
            this.labeledControl23.ComboBox.Visible = false;
            this.labeledControl23.ControlTitle = "PenAccess";
            this.labeledControl23.EnableCheckBox = true;
            this.labeledControl23.EnableComboBox = false;
            this.labeledControl23.EnableTextbox = false;
            this.labeledControl23.IsModified = true;
            this.labeledControl23.Location = new System.Drawing.Point(12, 222);
            this.labeledControl23.Name = "labeledControl23";
            this.labeledControl23.Size = new System.Drawing.Size(261, 23);
            this.labeledControl23.TabIndex = 7;
            // 
            // labeledControl23.TextBox
            // 
            this.labeledControl23.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl23.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl23.TextBox.Name = "textBox";
            this.labeledControl23.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl23.TextBox.TabIndex = 2;
            this.labeledControl23.TextBox.Visible = false;
            // 
            // labeledControl20
            // 
            this.labeledControl20.CheckBox.AutoSize = true;
            this.labeledControl20.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl20.CheckBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl20.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl20.CheckBox.Name = "checkBox";
            this.labeledControl20.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl20.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl20.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl20.CheckBox.TabIndex = 1;
            this.labeledControl20.CheckBox.Text = "Enabled";
            this.labeledControl20.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl20.ComboBox
            // 
            this.labeledControl20.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl20.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl20.ComboBox.FormattingEnabled = true;
            this.labeledControl20.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl20.ComboBox.Name = "comboBox";
            this.labeledControl20.ComboBox.TabIndex = 3;
            this.labeledControl20.ComboBox.Visible = false;
            this.labeledControl20.ControlTitle = "DeleteDataFromPenMan";
            this.labeledControl20.EnableCheckBox = true;
            this.labeledControl20.EnableComboBox = false;
            this.labeledControl20.EnableTextbox = false;
            this.labeledControl20.IsModified = true;
            this.labeledControl20.Location = new System.Drawing.Point(12, 135);
            this.labeledControl20.Name = "labeledControl20";
            this.labeledControl20.Size = new System.Drawing.Size(261, 23);
            this.labeledControl20.TabIndex = 4;
            // 
            // labeledControl20.TextBox
            // 
            this.labeledControl20.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl20.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl20.TextBox.Name = "textBox";
            this.labeledControl20.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl20.TextBox.TabIndex = 2;
            this.labeledControl20.TextBox.Visible = false;
            // 
            // labeledControl22
            // 
            this.labeledControl22.CheckBox.AutoSize = true;
            this.labeledControl22.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl22.CheckBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl22.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl22.CheckBox.Name = "checkBox";
            this.labeledControl22.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl22.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl22.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl22.CheckBox.TabIndex = 1;
            this.labeledControl22.CheckBox.Text = "Enabled";
            this.labeledControl22.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl22.ComboBox
            // 
            this.labeledControl22.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl22.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl22.ComboBox.FormattingEnabled = true;
            this.labeledControl22.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl22.ComboBox.Name = "comboBox";
            this.labeledControl22.ComboBox.TabIndex = 3;
            this.labeledControl22.ComboBox.Visible = false;
            this.labeledControl22.ControlTitle = "PenOwnerData";
            this.labeledControl22.EnableCheckBox = true;
            this.labeledControl22.EnableComboBox = false;
            this.labeledControl22.EnableTextbox = false;
            this.labeledControl22.IsModified = true;
            this.labeledControl22.Location = new System.Drawing.Point(12, 193);
            this.labeledControl22.Name = "labeledControl22";
            this.labeledControl22.Size = new System.Drawing.Size(261, 23);
            this.labeledControl22.TabIndex = 6;
            // 
            // labeledControl22.TextBox
            // 
            this.labeledControl22.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl22.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl22.TextBox.Name = "textBox";
            this.labeledControl22.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl22.TextBox.TabIndex = 2;
            this.labeledControl22.TextBox.Visible = false;
            // 
            // labeledControl19
            // 
            this.labeledControl19.CheckBox.AutoSize = true;
            this.labeledControl19.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl19.CheckBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl19.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl19.CheckBox.Name = "checkBox";
            this.labeledControl19.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl19.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl19.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl19.CheckBox.TabIndex = 1;
            this.labeledControl19.CheckBox.Text = "Enabled";
            this.labeledControl19.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl19.ComboBox
            // 
            this.labeledControl19.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl19.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl19.ComboBox.FormattingEnabled = true;
            this.labeledControl19.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl19.ComboBox.Name = "comboBox";
            this.labeledControl19.ComboBox.TabIndex = 3;
            this.labeledControl19.ComboBox.Visible = false;
            this.labeledControl19.ControlTitle = "SetPenClockMan";
            this.labeledControl19.EnableCheckBox = true;
            this.labeledControl19.EnableComboBox = false;
            this.labeledControl19.EnableTextbox = false;
            this.labeledControl19.IsModified = true;
            this.labeledControl19.Location = new System.Drawing.Point(12, 106);
            this.labeledControl19.Name = "labeledControl19";
            this.labeledControl19.Size = new System.Drawing.Size(261, 23);
            this.labeledControl19.TabIndex = 3;
            // 
            // labeledControl19.TextBox
            // 
            this.labeledControl19.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl19.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl19.TextBox.Name = "textBox";
            this.labeledControl19.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl19.TextBox.TabIndex = 2;
            this.labeledControl19.TextBox.Visible = false;
            // 
            // labeledControl18
            // 
            this.labeledControl18.CheckBox.AutoSize = true;
            this.labeledControl18.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl18.CheckBox.Location = new System.Drawing.Point(184, 0);
            this.labeledControl18.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl18.CheckBox.Name = "checkBox";
            this.labeledControl18.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl18.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl18.CheckBox.Size = new System.Drawing.Size(66, 23);
            this.labeledControl18.CheckBox.TabIndex = 1;
            this.labeledControl18.CheckBox.Text = "Visible";
            this.labeledControl18.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl18.ComboBox
            // 
            this.labeledControl18.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl18.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl18.ComboBox.FormattingEnabled = true;
            this.labeledControl18.ComboBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl18.ComboBox.Name = "comboBox";
            this.labeledControl18.ComboBox.TabIndex = 3;
            this.labeledControl18.ComboBox.Visible = false;
            this.labeledControl18.ControlTitle = "PenSettingsTab";
            this.labeledControl18.EnableCheckBox = true;
            this.labeledControl18.EnableComboBox = false;
            this.labeledControl18.EnableTextbox = false;
            this.labeledControl18.IsModified = true;
            this.labeledControl18.Location = new System.Drawing.Point(12, 19);
            this.labeledControl18.Name = "labeledControl18";
            this.labeledControl18.Size = new System.Drawing.Size(261, 23);
            this.labeledControl18.TabIndex = 0;
            // 
            // labeledControl18.TextBox
            // 
            this.labeledControl18.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl18.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl18.TextBox.Name = "textBox";
            this.labeledControl18.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl18.TextBox.TabIndex = 2;
            this.labeledControl18.TextBox.Visible = false;
            // 
            // labeledControl24
            // 
            this.labeledControl24.CheckBox.AutoSize = true;
            this.labeledControl24.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl24.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl24.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl24.CheckBox.Name = "checkBox";
            this.labeledControl24.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl24.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl24.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl24.CheckBox.TabIndex = 1;
            this.labeledControl24.CheckBox.Text = "checkBox1";
            this.labeledControl24.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl24.CheckBox.Visible = false;
            // 
            // labeledControl24.ComboBox
            // 
            this.labeledControl24.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl24.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl24.ComboBox.FormattingEnabled = true;
            this.labeledControl24.ComboBox.Items.AddRange(new object[] {
            "0",
            "1",
            "2",
            "3",
            "4",
            "5",
            "6",
            "7",
            "8",
            "9",
            "10",
            "11",
            "12",
            "13",
            "14",
            "15",
            "16",
            "17",
            "18",
            "19",
            "20",
            "21",
            "22",
            "23",
            "24",
            "25",
            "26",
            "27",
            "28",
            "29",
            "30",
            "31",
            "32"});
            this.labeledControl24.ComboBox.Location = new System.Drawing.Point(129, 0);
            this.labeledControl24.ComboBox.Name = "comboBox";
            this.labeledControl24.ComboBox.TabIndex = 3;
            this.labeledControl24.ControlTitle = "PasswordLengthCheck";
            this.labeledControl24.EnableCheckBox = false;
            this.labeledControl24.EnableComboBox = true;
            this.labeledControl24.EnableTextbox = false;
            this.labeledControl24.IsModified = true;
            this.labeledControl24.Location = new System.Drawing.Point(12, 280);
            this.labeledControl24.Name = "labeledControl24";
            this.labeledControl24.Size = new System.Drawing.Size(261, 23);
            this.labeledControl24.TabIndex = 9;
            // 
            // labeledControl24.TextBox
            // 
            this.labeledControl24.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl24.TextBox.Location = new System.Drawing.Point(117, 0);
            this.labeledControl24.TextBox.Name = "textBox";
            this.labeledControl24.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl24.TextBox.TabIndex = 2;
            this.labeledControl24.TextBox.Visible = false;
            // 
            // labeledControl21
            // 
            this.labeledControl21.CheckBox.AutoSize = true;
            this.labeledControl21.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl21.CheckBox.Location = new System.Drawing.Point(327, 0);
            this.labeledControl21.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl21.CheckBox.Name = "checkBox";
            this.labeledControl21.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl21.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl21.CheckBox.Size = new System.Drawing.Size(90, 23);
            this.labeledControl21.CheckBox.TabIndex = 1;
            this.labeledControl21.CheckBox.Text = "checkBox1";
            this.labeledControl21.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl21.CheckBox.Visible = false;
            // 
            // labeledControl21.ComboBox
            // 
            this.labeledControl21.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl21.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl21.ComboBox.FormattingEnabled = true;
            this.labeledControl21.ComboBox.Items.AddRange(new object[] {
            "0",
            "1"});
            this.labeledControl21.ComboBox.Location = new System.Drawing.Point(129, 0);
            this.labeledControl21.ComboBox.Name = "comboBox";
            this.labeledControl21.ComboBox.TabIndex = 3;
            this.labeledControl21.ControlTitle = "BTPinCodeMask";
            this.labeledControl21.EnableCheckBox = false;
            this.labeledControl21.EnableComboBox = true;
            this.labeledControl21.EnableTextbox = false;
            this.labeledControl21.IsModified = true;
            this.labeledControl21.Location = new System.Drawing.Point(12, 251);
            this.labeledControl21.Name = "labeledControl21";
            this.labeledControl21.Size = new System.Drawing.Size(261, 23);
            this.labeledControl21.TabIndex = 8;
            // 
            // labeledControl21.TextBox
            // 
            this.labeledControl21.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl21.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl21.TextBox.Name = "textBox";
            this.labeledControl21.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl21.TextBox.TabIndex = 2;
            this.labeledControl21.TextBox.Visible = false;
            // 
            // labeledControl17
            // 
            this.labeledControl17.CheckBox.AutoSize = true;
            this.labeledControl17.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl17.CheckBox.Location = new System.Drawing.Point(249, 0);
            this.labeledControl17.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl17.CheckBox.Name = "checkBox";
            this.labeledControl17.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl17.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl17.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl17.CheckBox.TabIndex = 1;
            this.labeledControl17.CheckBox.Text = "Enabled";
            this.labeledControl17.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl17.ComboBox
            // 
            this.labeledControl17.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl17.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl17.ComboBox.FormattingEnabled = true;
            this.labeledControl17.ComboBox.Items.AddRange(new object[] {
            "None",
            "10",
            "20",
            "30",
            "40",
            "50",
            "60"});
            this.labeledControl17.ComboBox.Location = new System.Drawing.Point(128, 0);
            this.labeledControl17.ComboBox.Name = "comboBox";
            this.labeledControl17.ComboBox.TabIndex = 3;
            this.labeledControl17.ControlTitle = "BatteryAlert";
            this.labeledControl17.EnableCheckBox = true;
            this.labeledControl17.EnableComboBox = true;
            this.labeledControl17.EnableTextbox = false;
            this.labeledControl17.IsModified = true;
            this.labeledControl17.Location = new System.Drawing.Point(12, 164);
            this.labeledControl17.Name = "labeledControl17";
            this.labeledControl17.Size = new System.Drawing.Size(335, 23);
            this.labeledControl17.TabIndex = 5;
            // 
            // labeledControl17.TextBox
            // 
            this.labeledControl17.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl17.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl17.TextBox.Name = "textBox";
            this.labeledControl17.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl17.TextBox.TabIndex = 2;
            this.labeledControl17.TextBox.Visible = false;
            // 
            // labeledControl16
            // 
            this.labeledControl16.CheckBox.AutoSize = true;
            this.labeledControl16.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl16.CheckBox.Location = new System.Drawing.Point(249, 0);
            this.labeledControl16.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl16.CheckBox.Name = "checkBox";
            this.labeledControl16.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl16.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl16.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl16.CheckBox.TabIndex = 1;
            this.labeledControl16.CheckBox.Text = "Enabled";
            this.labeledControl16.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl16.ComboBox
            // 
            this.labeledControl16.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl16.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl16.ComboBox.FormattingEnabled = true;
            this.labeledControl16.ComboBox.Items.AddRange(new object[] {
            "0",
            "0.25",
            "0.5",
            "1",
            "2",
            "4",
            "8"});
            this.labeledControl16.ComboBox.Location = new System.Drawing.Point(128, 0);
            this.labeledControl16.ComboBox.Name = "comboBox";
            this.labeledControl16.ComboBox.TabIndex = 3;
            this.labeledControl16.ControlTitle = "AutoPower";
            this.labeledControl16.EnableCheckBox = true;
            this.labeledControl16.EnableComboBox = true;
            this.labeledControl16.EnableTextbox = false;
            this.labeledControl16.IsModified = true;
            this.labeledControl16.Location = new System.Drawing.Point(12, 77);
            this.labeledControl16.Name = "labeledControl16";
            this.labeledControl16.Size = new System.Drawing.Size(335, 23);
            this.labeledControl16.TabIndex = 2;
            // 
            // labeledControl16.TextBox
            // 
            this.labeledControl16.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl16.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl16.TextBox.Name = "textBox";
            this.labeledControl16.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl16.TextBox.TabIndex = 2;
            this.labeledControl16.TextBox.Visible = false;
            // 
            // bluetoothSettingsGroupBox
            // 
            this.bluetoothSettingsGroupBox.Controls.Add(this.labeledControl37);
            this.bluetoothSettingsGroupBox.Controls.Add(this.labeledControl30);
            this.bluetoothSettingsGroupBox.Controls.Add(this.labeledControl25);
            this.bluetoothSettingsGroupBox.Controls.Add(this.labeledControl26);
            this.bluetoothSettingsGroupBox.Location = new System.Drawing.Point(14, 436);
            this.bluetoothSettingsGroupBox.Name = "bluetoothSettingsGroupBox";
            this.bluetoothSettingsGroupBox.Size = new System.Drawing.Size(344, 140);
            this.bluetoothSettingsGroupBox.TabIndex = 1;
            this.bluetoothSettingsGroupBox.TabStop = false;
            this.bluetoothSettingsGroupBox.Text = "Bluetooth settings";
            // 
            // labeledControl37
            // 
            this.labeledControl37.CheckBox.AutoSize = true;
            this.labeledControl37.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl37.CheckBox.Location = new System.Drawing.Point(332, 0);
            this.labeledControl37.CheckBox.Name = "checkBox";
            this.labeledControl37.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 0, 0);
            this.labeledControl37.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl37.CheckBox.Size = new System.Drawing.Size(85, 23);
            this.labeledControl37.CheckBox.TabIndex = 5;
            this.labeledControl37.CheckBox.Text = "checkBox1";
            this.labeledControl37.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl37.CheckBox.Visible = false;
            // 
            // labeledControl37.ComboBox
            // 
            this.labeledControl37.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl37.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl37.ComboBox.FormattingEnabled = true;
            this.labeledControl37.ComboBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl37.ComboBox.Name = "comboBox";
            this.labeledControl37.ComboBox.TabIndex = 7;
            this.labeledControl37.ComboBox.Visible = false;
            this.labeledControl37.ControlTitle = "EvmetixStreamingUUID";
            this.labeledControl37.EnableCheckBox = false;
            this.labeledControl37.EnableComboBox = false;
            this.labeledControl37.EnableTextbox = true;
            this.labeledControl37.IsModified = true;
            this.labeledControl37.Location = new System.Drawing.Point(12, 106);
            this.labeledControl37.Name = "labeledControl37";
            this.labeledControl37.Size = new System.Drawing.Size(315, 23);
            this.labeledControl37.TabIndex = 3;
            // 
            // labeledControl37.TextBox
            // 
            this.labeledControl37.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl37.TextBox.Enabled = false;
            this.labeledControl37.TextBox.Location = new System.Drawing.Point(183, 0);
            this.labeledControl37.TextBox.Name = "textBox";
            this.labeledControl37.TextBox.ReadOnly = true;
            this.labeledControl37.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl37.TextBox.TabIndex = 6;
            // 
            // labeledControl30
            // 
            this.labeledControl30.CheckBox.AutoSize = true;
            this.labeledControl30.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl30.CheckBox.Location = new System.Drawing.Point(332, 0);
            this.labeledControl30.CheckBox.Name = "checkBox";
            this.labeledControl30.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 0, 0);
            this.labeledControl30.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl30.CheckBox.Size = new System.Drawing.Size(85, 23);
            this.labeledControl30.CheckBox.TabIndex = 5;
            this.labeledControl30.CheckBox.Text = "checkBox1";
            this.labeledControl30.CheckBox.UseVisualStyleBackColor = true;
            this.labeledControl30.CheckBox.Visible = false;
            // 
            // labeledControl30.ComboBox
            // 
            this.labeledControl30.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl30.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl30.ComboBox.FormattingEnabled = true;
            this.labeledControl30.ComboBox.Location = new System.Drawing.Point(175, 0);
            this.labeledControl30.ComboBox.Name = "comboBox";
            this.labeledControl30.ComboBox.TabIndex = 7;
            this.labeledControl30.ComboBox.Visible = false;
            this.labeledControl30.ControlTitle = "EvmetixObexUUID";
            this.labeledControl30.EnableCheckBox = false;
            this.labeledControl30.EnableComboBox = false;
            this.labeledControl30.EnableTextbox = true;
            this.labeledControl30.IsModified = true;
            this.labeledControl30.Location = new System.Drawing.Point(12, 77);
            this.labeledControl30.Name = "labeledControl30";
            this.labeledControl30.Size = new System.Drawing.Size(315, 23);
            this.labeledControl30.TabIndex = 2;
            // 
            // labeledControl30.TextBox
            // 
            this.labeledControl30.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl30.TextBox.Enabled = false;
            this.labeledControl30.TextBox.Location = new System.Drawing.Point(183, 0);
            this.labeledControl30.TextBox.Name = "textBox";
            this.labeledControl30.TextBox.ReadOnly = true;
            this.labeledControl30.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl30.TextBox.TabIndex = 6;
            // 
            // labeledControl25
            // 
            this.labeledControl25.CheckBox.AutoSize = true;
            this.labeledControl25.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl25.CheckBox.Location = new System.Drawing.Point(168, 0);
            this.labeledControl25.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl25.CheckBox.Name = "checkBox";
            this.labeledControl25.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl25.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl25.CheckBox.Size = new System.Drawing.Size(66, 23);
            this.labeledControl25.CheckBox.TabIndex = 1;
            this.labeledControl25.CheckBox.Text = "Visible";
            this.labeledControl25.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl25.ComboBox
            // 
            this.labeledControl25.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl25.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl25.ComboBox.FormattingEnabled = true;
            this.labeledControl25.ComboBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl25.ComboBox.Name = "comboBox";
            this.labeledControl25.ComboBox.TabIndex = 3;
            this.labeledControl25.ComboBox.Visible = false;
            this.labeledControl25.ControlTitle = "BTPairingTab";
            this.labeledControl25.EnableCheckBox = true;
            this.labeledControl25.EnableComboBox = false;
            this.labeledControl25.EnableTextbox = false;
            this.labeledControl25.IsModified = true;
            this.labeledControl25.Location = new System.Drawing.Point(12, 19);
            this.labeledControl25.Name = "labeledControl25";
            this.labeledControl25.Size = new System.Drawing.Size(245, 23);
            this.labeledControl25.TabIndex = 0;
            // 
            // labeledControl25.TextBox
            // 
            this.labeledControl25.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl25.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl25.TextBox.Name = "textBox";
            this.labeledControl25.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl25.TextBox.TabIndex = 2;
            this.labeledControl25.TextBox.Visible = false;
            // 
            // labeledControl26
            // 
            this.labeledControl26.CheckBox.AutoSize = true;
            this.labeledControl26.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl26.CheckBox.Location = new System.Drawing.Point(159, 0);
            this.labeledControl26.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl26.CheckBox.Name = "checkBox";
            this.labeledControl26.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl26.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl26.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl26.CheckBox.TabIndex = 1;
            this.labeledControl26.CheckBox.Text = "Enabled";
            this.labeledControl26.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl26.ComboBox
            // 
            this.labeledControl26.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl26.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl26.ComboBox.FormattingEnabled = true;
            this.labeledControl26.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl26.ComboBox.Name = "comboBox";
            this.labeledControl26.ComboBox.TabIndex = 3;
            this.labeledControl26.ComboBox.Visible = false;
            this.labeledControl26.ControlTitle = "BTOnOff";
            this.labeledControl26.EnableCheckBox = true;
            this.labeledControl26.EnableComboBox = false;
            this.labeledControl26.EnableTextbox = false;
            this.labeledControl26.IsModified = true;
            this.labeledControl26.Location = new System.Drawing.Point(12, 48);
            this.labeledControl26.Name = "labeledControl26";
            this.labeledControl26.Size = new System.Drawing.Size(245, 23);
            this.labeledControl26.TabIndex = 1;
            // 
            // labeledControl26.TextBox
            // 
            this.labeledControl26.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl26.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl26.TextBox.Name = "textBox";
            this.labeledControl26.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl26.TextBox.TabIndex = 2;
            this.labeledControl26.TextBox.Visible = false;
            // 
            // generalAndSysTraySettigsGroupBox
            // 
            this.generalAndSysTraySettigsGroupBox.Controls.Add(this.labeledControl32);
            this.generalAndSysTraySettigsGroupBox.Controls.Add(this.labeledControl39);
            this.generalAndSysTraySettigsGroupBox.Controls.Add(this.labeledControl29);
            this.generalAndSysTraySettigsGroupBox.Location = new System.Drawing.Point(12, 582);
            this.generalAndSysTraySettigsGroupBox.Name = "generalAndSysTraySettigsGroupBox";
            this.generalAndSysTraySettigsGroupBox.Size = new System.Drawing.Size(346, 109);
            this.generalAndSysTraySettigsGroupBox.TabIndex = 2;
            this.generalAndSysTraySettigsGroupBox.TabStop = false;
            this.generalAndSysTraySettigsGroupBox.Text = "General and system tray settings";
            // 
            // labeledControl32
            // 
            this.labeledControl32.CheckBox.AutoSize = true;
            this.labeledControl32.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl32.CheckBox.Location = new System.Drawing.Point(159, 0);
            this.labeledControl32.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl32.CheckBox.Name = "checkBox";
            this.labeledControl32.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl32.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl32.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl32.CheckBox.TabIndex = 1;
            this.labeledControl32.CheckBox.Text = "Enabled";
            this.labeledControl32.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl32.ComboBox
            // 
            this.labeledControl32.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl32.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl32.ComboBox.FormattingEnabled = true;
            this.labeledControl32.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl32.ComboBox.Name = "comboBox";
            this.labeledControl32.ComboBox.TabIndex = 3;
            this.labeledControl32.ComboBox.Visible = false;
            this.labeledControl32.ControlTitle = "Shutdown";
            this.labeledControl32.EnableCheckBox = true;
            this.labeledControl32.EnableComboBox = false;
            this.labeledControl32.EnableTextbox = false;
            this.labeledControl32.IsModified = true;
            this.labeledControl32.Location = new System.Drawing.Point(12, 77);
            this.labeledControl32.Name = "labeledControl32";
            this.labeledControl32.Size = new System.Drawing.Size(245, 23);
            this.labeledControl32.TabIndex = 2;
            // 
            // labeledControl32.TextBox
            // 
            this.labeledControl32.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl32.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl32.TextBox.Name = "textBox";
            this.labeledControl32.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl32.TextBox.TabIndex = 2;
            this.labeledControl32.TextBox.Visible = false;
            // 
            // labeledControl39
            // 
            this.labeledControl39.CheckBox.AutoSize = true;
            this.labeledControl39.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl39.CheckBox.Location = new System.Drawing.Point(230, 0);
            this.labeledControl39.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl39.CheckBox.Name = "checkBox";
            this.labeledControl39.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl39.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl39.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl39.CheckBox.TabIndex = 1;
            this.labeledControl39.CheckBox.Text = "Enabled";
            this.labeledControl39.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl39.ComboBox
            // 
            this.labeledControl39.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl39.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl39.ComboBox.FormattingEnabled = true;
            this.labeledControl39.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl39.ComboBox.Name = "comboBox";
            this.labeledControl39.ComboBox.TabIndex = 3;
            this.labeledControl39.ComboBox.Visible = false;
            this.labeledControl39.ControlTitle = "GUILanguage";
            this.labeledControl39.EnableCheckBox = true;
            this.labeledControl39.EnableComboBox = false;
            this.labeledControl39.EnableTextbox = true;
            this.labeledControl39.IsModified = true;
            this.labeledControl39.Location = new System.Drawing.Point(12, 48);
            this.labeledControl39.Name = "labeledControl39";
            this.labeledControl39.Size = new System.Drawing.Size(316, 23);
            this.labeledControl39.TabIndex = 1;
            // 
            // labeledControl39.TextBox
            // 
            this.labeledControl39.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl39.TextBox.Location = new System.Drawing.Point(109, 0);
            this.labeledControl39.TextBox.Name = "textBox";
            this.labeledControl39.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl39.TextBox.TabIndex = 2;
            // 
            // labeledControl29
            // 
            this.labeledControl29.CheckBox.AutoSize = true;
            this.labeledControl29.CheckBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl29.CheckBox.Location = new System.Drawing.Point(159, 0);
            this.labeledControl29.CheckBox.Margin = new System.Windows.Forms.Padding(5);
            this.labeledControl29.CheckBox.Name = "checkBox";
            this.labeledControl29.CheckBox.Padding = new System.Windows.Forms.Padding(5, 0, 5, 0);
            this.labeledControl29.CheckBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.labeledControl29.CheckBox.Size = new System.Drawing.Size(75, 23);
            this.labeledControl29.CheckBox.TabIndex = 1;
            this.labeledControl29.CheckBox.Text = "Enabled";
            this.labeledControl29.CheckBox.UseVisualStyleBackColor = true;
            // 
            // labeledControl29.ComboBox
            // 
            this.labeledControl29.ComboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl29.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labeledControl29.ComboBox.FormattingEnabled = true;
            this.labeledControl29.ComboBox.Location = new System.Drawing.Point(100, 0);
            this.labeledControl29.ComboBox.Name = "comboBox";
            this.labeledControl29.ComboBox.TabIndex = 3;
            this.labeledControl29.ComboBox.Visible = false;
            this.labeledControl29.ControlTitle = "SupportInformation";
            this.labeledControl29.EnableCheckBox = true;
            this.labeledControl29.EnableComboBox = false;
            this.labeledControl29.EnableTextbox = false;
            this.labeledControl29.IsModified = true;
            this.labeledControl29.Location = new System.Drawing.Point(12, 19);
            this.labeledControl29.Name = "labeledControl29";
            this.labeledControl29.Size = new System.Drawing.Size(245, 23);
            this.labeledControl29.TabIndex = 0;
            // 
            // labeledControl29.TextBox
            // 
            this.labeledControl29.TextBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.labeledControl29.TextBox.Location = new System.Drawing.Point(105, 0);
            this.labeledControl29.TextBox.Name = "textBox";
            this.labeledControl29.TextBox.Size = new System.Drawing.Size(121, 20);
            this.labeledControl29.TextBox.TabIndex = 2;
            this.labeledControl29.TextBox.Visible = false;
            // 
            // exitBtn
            // 
            this.exitBtn.Location = new System.Drawing.Point(573, 696);
            this.exitBtn.Name = "exitBtn";
            this.exitBtn.Size = new System.Drawing.Size(75, 23);
            this.exitBtn.TabIndex = 9;
            this.exitBtn.Text = "Cancel";
            this.exitBtn.UseVisualStyleBackColor = true;
            this.exitBtn.Click += new System.EventHandler(this.exitBtn_Click);
            // 
            // saveBtn
            // 
            this.saveBtn.Enabled = false;
            this.saveBtn.Location = new System.Drawing.Point(654, 696);
            this.saveBtn.Name = "saveBtn";
            this.saveBtn.Size = new System.Drawing.Size(75, 23);
            this.saveBtn.TabIndex = 10;
            this.saveBtn.Text = "Apply";
            this.saveBtn.UseVisualStyleBackColor = true;
            this.saveBtn.Click += new System.EventHandler(this.saveBtn_Click);
            // 
            // aboutBtn
            // 
            this.aboutBtn.Location = new System.Drawing.Point(369, 696);
            this.aboutBtn.Name = "aboutBtn";
            this.aboutBtn.Size = new System.Drawing.Size(75, 23);
            this.aboutBtn.TabIndex = 7;
            this.aboutBtn.Text = "About";
            this.aboutBtn.UseVisualStyleBackColor = true;
            this.aboutBtn.Click += new System.EventHandler(this.aboutBtn_Click);
            // 
            // browseForLogoDlg
            // 
            this.browseForLogoDlg.DefaultExt = "bmp";
            this.browseForLogoDlg.FileName = "logo";
            this.browseForLogoDlg.Filter = "JPEG|*.jpg;*.jpeg |BMP|*.bmp";
            // 
            // browseForWavDlg
            // 
            this.browseForWavDlg.DefaultExt = "wav";
            this.browseForWavDlg.FileName = "okSound";
            this.browseForWavDlg.Filter = "WAV|*.wav";
            this.browseForWavDlg.Title = "Please select the sound file.";
            // 
            // obButton
            // 
            this.obButton.Location = new System.Drawing.Point(492, 696);
            this.obButton.Name = "obButton";
            this.obButton.Size = new System.Drawing.Size(75, 23);
            this.obButton.TabIndex = 8;
            this.obButton.Text = "OK";
            this.obButton.UseVisualStyleBackColor = true;
            this.obButton.Click += new System.EventHandler(this.okBtn_Click);
            // 
            // browseForDFUDlg
            // 
            this.browseForDFUDlg.Filter = "DFU files (*.dfu)|*.dfu|All files (*.*)|*.*";
            // 
            // btnEnableLogs
            // 
            this.btnEnableLogs.Location = new System.Drawing.Point(12, 696);
            this.btnEnableLogs.Name = "btnEnableLogs";
            this.btnEnableLogs.Size = new System.Drawing.Size(121, 23);
            this.btnEnableLogs.TabIndex = 5;
            this.btnEnableLogs.Text = "Enable logs";
            this.btnEnableLogs.UseVisualStyleBackColor = true;
            this.btnEnableLogs.Click += new System.EventHandler(this.btnEnableLogs_Click);
            // 
            // btnDisableLogs
            // 
            this.btnDisableLogs.Location = new System.Drawing.Point(150, 696);
            this.btnDisableLogs.Name = "btnDisableLogs";
            this.btnDisableLogs.Size = new System.Drawing.Size(121, 23);
            this.btnDisableLogs.TabIndex = 6;
            this.btnDisableLogs.Text = "Disable logs";
            this.btnDisableLogs.UseVisualStyleBackColor = true;
            this.btnDisableLogs.Click += new System.EventHandler(this.btnDisableLogs_Click);
            // 
            // PropertyUtilUI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(741, 731);
            this.Controls.Add(this.btnDisableLogs);
            this.Controls.Add(this.btnEnableLogs);
            this.Controls.Add(this.aboutBtn);
            this.Controls.Add(this.obButton);
            this.Controls.Add(this.saveBtn);
            this.Controls.Add(this.exitBtn);
            this.Controls.Add(this.generalAndSysTraySettigsGroupBox);
            this.Controls.Add(this.bluetoothSettingsGroupBox);
            this.Controls.Add(this.penSettingsGroupBox);
            this.Controls.Add(this.synchronizationSettingsGroupBox);
            this.Controls.Add(this.globalSettingsGroupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "PropertyUtilUI";
            this.Text = "Evmetix penDirector Settings Tool";
            this.Load += new System.EventHandler(this.PropertyUtilUI_Load);
            this.globalSettingsGroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.LogFileSizeUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.wakeUpTimeUpDwn)).EndInit();
            this.synchronizationSettingsGroupBox.ResumeLayout(false);
            this.penSettingsGroupBox.ResumeLayout(false);
            this.bluetoothSettingsGroupBox.ResumeLayout(false);
            this.generalAndSysTraySettigsGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

    }
}
