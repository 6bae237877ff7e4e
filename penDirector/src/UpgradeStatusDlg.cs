using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;

namespace penDirector
{
    public class UpgradeStatusDlg : PersistentForm
    {
        private LanguageManager _localizationManager;
        private int _nmbSkipped;
        private int _nmbCanceled;
        private int _nmbSucceded;
        private int _nmbFailed;

        private IContainer components;
        private Label lblSucceded;
        private Label lblFailed;
        private Label lblCanceled;
        private Label lblSkipped;
        private Button btnClose;
        private Button btnTransHistory;

        /// <summary>
        /// Callers must pass counts in this order (skipped, canceled, succeeded, failed), not in
        /// the on-screen order. The counts are fixed for the dialog's life.
        /// </summary>
        public UpgradeStatusDlg(int nmbSkipped, int nmbCanceled, int nmbSucceeded, int nmbFailed)
        {
            InitializeComponent();
            _nmbSkipped = nmbSkipped;
            _nmbCanceled = nmbCanceled;
            _nmbFailed = nmbFailed;
            _nmbSucceded = nmbSucceeded;

            _localizationManager = penDirectorApp.LocalizationManager;
            // Subscribing to the shared manager lets an open dialog relabel itself when the
            // language changes, reusing the stored counts.
            _localizationManager.ChangeLanguage += _localizationManager_ChangeLanguage;
        }

        private void _localizationManager_ChangeLanguage()
        {
            Text = _localizationManager.GetString("IDS_UPGRADER_SUMMARY");
            // Each count resource is a format string whose {0} receives the number. A resource
            // without {0} shows the text without a count.
            lblCanceled.Text = string.Format(_localizationManager.GetString("IDS_UPGRADER_CANCELED"), _nmbCanceled);
            lblSkipped.Text = string.Format(_localizationManager.GetString("IDS_UPGRADER_SKIPPED"), _nmbSkipped);
            lblSucceded.Text = string.Format(_localizationManager.GetString("IDS_UPGRADER_SUCCEDED"), _nmbSucceded);
            lblFailed.Text = string.Format(_localizationManager.GetString("IDS_UPGRADER_FAILED"), _nmbFailed);
            btnClose.Text = _localizationManager.GetString("IDS_UPGRADER_CLOSE");
            btnTransHistory.Text = _localizationManager.GetString("IDS_TRANSACTION_HISTORY");
        }
        private void btnClose_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        private void btnTransHistory_Click(object sender, System.EventArgs e)
        {
            GeneralTab.ShowSyncHistoryForm();
        }

        private void UpgradeStatusDlg_Load(object sender, System.EventArgs e)
        {
            // Replaces the designer's English defaults with the current language's texts before
            // the dialog first appears.
            _localizationManager_ChangeLanguage();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(UpgradeStatusDlg));
            lblSucceded = new Label();
            lblFailed = new Label();
            lblCanceled = new Label();
            lblSkipped = new Label();
            btnClose = new Button();
            btnTransHistory = new Button();
            SuspendLayout();
            // 
            // lblSucceded
            // 
            lblSucceded.AutoSize = true;
            lblSucceded.Location = new Point(24, 24);
            lblSucceded.Name = "lblSucceded";
            lblSucceded.Size = new Size(241, 13);
            lblSucceded.TabIndex = 0;
            lblSucceded.Text = "Number of pens that were succesfully upgraded : ";
            // 
            // lblFailed
            // 
            lblFailed.AutoSize = true;
            lblFailed.Location = new Point(24, 49);
            lblFailed.Name = "lblFailed";
            lblFailed.Size = new Size(204, 13);
            lblFailed.TabIndex = 1;
            lblFailed.Text = "Number of pens for which upgrade failed :";
            // 
            // lblCanceled
            // 
            lblCanceled.AutoSize = true;
            lblCanceled.Location = new Point(24, 74);
            lblCanceled.Name = "lblCanceled";
            lblCanceled.Size = new Size(245, 13);
            lblCanceled.TabIndex = 2;
            lblCanceled.Text = "Number of pens for which upgrade was canceled :";
            // 
            // lblSkipped
            // 
            lblSkipped.AutoSize = true;
            lblSkipped.Location = new Point(24, 101);
            lblSkipped.Name = "lblSkipped";
            lblSkipped.Size = new Size(241, 13);
            lblSkipped.TabIndex = 3;
            lblSkipped.Text = "Number of pens for which upgrade was skipped : ";
            // 
            // btnClose
            // 
            btnClose.Location = new Point(311, 134);
            btnClose.Name = "btnClose";
            btnClose.Size = new Size(75, 23);
            btnClose.TabIndex = 4;
            btnClose.Text = "Close";
            btnClose.UseVisualStyleBackColor = true;
            btnClose.Click += btnClose_Click;
            // 
            // btnTransHistory
            // 
            btnTransHistory.Location = new Point(25, 134);
            btnTransHistory.Name = "btnTransHistory";
            btnTransHistory.Size = new Size(128, 23);
            btnTransHistory.TabIndex = 5;
            btnTransHistory.Text = "Transaction history";
            btnTransHistory.UseVisualStyleBackColor = true;
            btnTransHistory.Click += btnTransHistory_Click;
            // 
            // UpgradeStatusDlg
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(412, 165);
            Controls.Add(btnTransHistory);
            Controls.Add(btnClose);
            Controls.Add(lblSkipped);
            Controls.Add(lblCanceled);
            Controls.Add(lblFailed);
            Controls.Add(lblSucceded);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Icon = (Icon)resources.GetObject("$this.Icon");
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "UpgradeStatusDlg";
            Text = "Upgrade summary";
            Load += UpgradeStatusDlg_Load;
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
