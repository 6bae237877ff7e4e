namespace penDirector
{
    partial class TransactionForm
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TransactionForm));
            this.exportLogFileDlg = new System.Windows.Forms.SaveFileDialog();
            this.okBtn = new System.Windows.Forms.Button();
            this.filterComboBox = new System.Windows.Forms.ComboBox();
            this.transactionsList = new ProperResizingListView();
            this.idColumn = new System.Windows.Forms.ColumnHeader();
            this.timestampColumn = new System.Windows.Forms.ColumnHeader();
            this.typeColumn = new System.Windows.Forms.ColumnHeader();
            this.connectionTypeColumn = new System.Windows.Forms.ColumnHeader();
            this.penColumn = new System.Windows.Forms.ColumnHeader();
            this.statusColumn = new System.Windows.Forms.ColumnHeader();
            this.repostFailedPostsBtn = new System.Windows.Forms.Button();
            this.exportBtn = new System.Windows.Forms.Button();
            this.clearLogBtn = new System.Windows.Forms.Button();
            this.buttonsPanel = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.buttonsPanel.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // exportLogFileDlg
            // 
            this.exportLogFileDlg.DefaultExt = "xml";
            this.exportLogFileDlg.FileName = "TransactionLog";
            this.exportLogFileDlg.Filter = "Xml | *.xml";
            // 
            // okBtn
            // 
            this.okBtn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.okBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.okBtn.Location = new System.Drawing.Point(604, 7);
            this.okBtn.Name = "okBtn";
            this.okBtn.Size = new System.Drawing.Size(110, 23);
            this.okBtn.TabIndex = 4;
            this.okBtn.Text = "-";
            this.okBtn.UseVisualStyleBackColor = true;
            this.okBtn.Click += new System.EventHandler(this.okBtn_Click);
            // 
            // filterComboBox
            // 
            this.filterComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.filterComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.filterComboBox.Location = new System.Drawing.Point(567, 8);
            this.filterComboBox.Name = "filterComboBox";
            this.filterComboBox.Size = new System.Drawing.Size(147, 21);
            this.filterComboBox.TabIndex = 1;
            this.filterComboBox.SelectedIndexChanged += new System.EventHandler(this.filterComboBox_SelectedIndexChanged);
            // 
            // transactionsList
            // 
            this.transactionsList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.idColumn,
            this.timestampColumn,
            this.typeColumn,
            this.connectionTypeColumn,
            this.penColumn,
            this.statusColumn});
            this.transactionsList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.transactionsList.FullRowSelect = true;
            this.transactionsList.GridLines = true;
            this.transactionsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.transactionsList.HideSelection = false;
            this.transactionsList.Location = new System.Drawing.Point(0, 36);
            this.transactionsList.MultiSelect = false;
            this.transactionsList.Name = "transactionsList";
            this.transactionsList.Size = new System.Drawing.Size(719, 371);
            this.transactionsList.TabIndex = 9;
            this.transactionsList.UseCompatibleStateImageBehavior = false;
            this.transactionsList.View = System.Windows.Forms.View.Details;
            this.transactionsList.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.transactionsList_MouseDoubleClick);
            // 
            // idColumn
            // 
            this.idColumn.Text = "Id";
            this.idColumn.Width = 40;
            // 
            // timestampColumn
            // 
            this.timestampColumn.Text = "Time";
            this.timestampColumn.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.timestampColumn.Width = 200;
            // 
            // typeColumn
            // 
            this.typeColumn.Text = "Source/Type";
            this.typeColumn.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.typeColumn.Width = 80;
            // 
            // connectionTypeColumn
            // 
            this.connectionTypeColumn.Text = "Connection Type";
            this.connectionTypeColumn.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.connectionTypeColumn.Width = 120;
            // 
            // penColumn
            // 
            this.penColumn.Text = "Pen/Owner";
            this.penColumn.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.penColumn.Width = 100;
            // 
            // statusColumn
            // 
            this.statusColumn.Text = "Status";
            this.statusColumn.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.statusColumn.Width = 235;
            // 
            // repostFailedPostsBtn
            // 
            this.repostFailedPostsBtn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.repostFailedPostsBtn.Location = new System.Drawing.Point(6, 7);
            this.repostFailedPostsBtn.Name = "repostFailedPostsBtn";
            this.repostFailedPostsBtn.Size = new System.Drawing.Size(312, 23);
            this.repostFailedPostsBtn.TabIndex = 5;
            this.repostFailedPostsBtn.Text = "-";
            this.repostFailedPostsBtn.UseVisualStyleBackColor = true;
            this.repostFailedPostsBtn.Click += new System.EventHandler(this.repostFailedPostsBtn_Click_1);
            // 
            // exportBtn
            // 
            this.exportBtn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.exportBtn.Location = new System.Drawing.Point(488, 7);
            this.exportBtn.Name = "exportBtn";
            this.exportBtn.Size = new System.Drawing.Size(110, 23);
            this.exportBtn.TabIndex = 3;
            this.exportBtn.Text = "-";
            this.exportBtn.UseVisualStyleBackColor = true;
            this.exportBtn.Click += new System.EventHandler(this.exportBtn_Click);
            // 
            // clearLogBtn
            // 
            this.clearLogBtn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.clearLogBtn.Location = new System.Drawing.Point(371, 7);
            this.clearLogBtn.Name = "clearLogBtn";
            this.clearLogBtn.Size = new System.Drawing.Size(110, 23);
            this.clearLogBtn.TabIndex = 2;
            this.clearLogBtn.Text = "-";
            this.clearLogBtn.UseVisualStyleBackColor = true;
            this.clearLogBtn.Click += new System.EventHandler(this.clearLogBtn_Click);
            // 
            // buttonsPanel
            // 
            this.buttonsPanel.Controls.Add(this.clearLogBtn);
            this.buttonsPanel.Controls.Add(this.okBtn);
            this.buttonsPanel.Controls.Add(this.exportBtn);
            this.buttonsPanel.Controls.Add(this.repostFailedPostsBtn);
            this.buttonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.buttonsPanel.Location = new System.Drawing.Point(0, 407);
            this.buttonsPanel.Name = "buttonsPanel";
            this.buttonsPanel.Size = new System.Drawing.Size(719, 37);
            this.buttonsPanel.TabIndex = 10;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.filterComboBox);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(719, 36);
            this.panel1.TabIndex = 11;
            // 
            // TransactionForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.okBtn;
            this.ClientSize = new System.Drawing.Size(719, 444);
            this.Controls.Add(this.transactionsList);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.buttonsPanel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(726, 451);
            this.Name = "TransactionForm";
            this.Text = "-";
            this.Activated += new System.EventHandler(this.TransactionForm_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.TransactionForm_FormClosing);
            this.Load += new System.EventHandler(this.TransactionForm_Load);
            this.Shown += new System.EventHandler(this.TransactionForm_Shown);
            this.buttonsPanel.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ComboBox filterComboBox;
        private System.Windows.Forms.SaveFileDialog exportLogFileDlg;
        private ProperResizingListView transactionsList;
        private System.Windows.Forms.ColumnHeader idColumn;
        private System.Windows.Forms.ColumnHeader timestampColumn;
        private System.Windows.Forms.ColumnHeader typeColumn;
        private System.Windows.Forms.ColumnHeader penColumn;
        private System.Windows.Forms.ColumnHeader statusColumn;
        private System.Windows.Forms.Button repostFailedPostsBtn;
        private System.Windows.Forms.Button exportBtn;
        private System.Windows.Forms.Button okBtn;
        private System.Windows.Forms.Button clearLogBtn;
        private System.Windows.Forms.Panel buttonsPanel;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.ColumnHeader connectionTypeColumn;
    }
}
