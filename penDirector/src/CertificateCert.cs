/*
 * A Windows Forms control that lets the user pick a certificate file and a path for a registration
 * XML file, then builds one LoadCertificateJob for a pen from them. The certificate browse handler
 * parses the chosen file into _certificate and shows its name. The save handler picks the XML path
 * and records whether that file already exists. CheckData is the gate before CreateJob, which does
 * no checks of its own and passes along the certificate, the path and the overwrite flag as they
 * stand at that moment. JobCompleted and Clear reset the shared flags.
 */
using System;
using System.Windows.Forms;
using System.IO;

using Evmetix.Live.PenAccess.Client;
using penDirectorLogic;

namespace penDirector
{
    public class CertificateCert : UserControl, IModeImplementation
    {
        #region declare

        #region private variables

        /// <summary>
        /// Parsed certificate; null until a file parses with a non-null name, and set only at the
        /// end of browseForCertButton_Click.
        /// </summary>
        private EvmetixEncryptionCertificate _certificate;
        /// <summary>
        /// True when the chosen registration file already existed at the moment it was picked;
        /// handed to the job and reset by JobCompleted and Clear.
        /// </summary>
        bool _overwriteRegFile;
        /// <summary>
        /// Set by JobCompleted and cleared only when a certificate with a different name is then
        /// picked; Clear leaves it as it is.
        /// </summary>
        bool _certificateJobDone;
        private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox certificateGroupBox;
		private System.Windows.Forms.Label penRegFileLabel;
		private System.Windows.Forms.Button browseRegFileBtn;
		private System.Windows.Forms.TextBox certNameTextBox;
		private System.Windows.Forms.TextBox RegFileTextBox;
		private System.Windows.Forms.Button browseForCertButton;
		private System.Windows.Forms.TextBox certificateFileTextBox;
		private System.Windows.Forms.OpenFileDialog openCertFileDialog;
		private System.Windows.Forms.SaveFileDialog saveRegFileDialog;
		private System.Windows.Forms.Label certNameLabel;

	    #endregion

		#endregion
		
		#region CertificateCert constructor
		
		public CertificateCert()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

        #endregion

        #region public void LanguageChanged
        /// <summary>
		/// Called when language changed.
		/// </summary>
		public void LanguageChanged()
		{
            browseRegFileBtn.Text = penDirectorApp.LocalizationManager.GetString("ID_SAVE_AS_LABEL");
            browseForCertButton.Text = penDirectorApp.LocalizationManager.GetString("ID_BROWSE_LABEL");
            certificateGroupBox.Text = penDirectorApp.LocalizationManager.GetString("ID_CERT_LABEL");
            penRegFileLabel.Text = penDirectorApp.LocalizationManager.GetString("ID_PENREGFILE_LABEL");
            certNameLabel.Text = penDirectorApp.LocalizationManager.GetString("ID_CERTNAME_LABEL");
            // A Filter is "description|patterns"; the localized string supplies only the
            // description, and the patterns are separated by semicolons.
            openCertFileDialog.Filter = penDirectorApp.LocalizationManager.GetString("IDS_CERT_FILES_STRING") + "|*.crt;*.cer";
            saveRegFileDialog.Filter = penDirectorApp.LocalizationManager.GetString("IDS_XML_FILES_STRING") + "|*.xml";
		}

		#endregion

        #region public void JobCompleted()
        /// <summary>
        /// Leaves the text boxes and _certificate untouched, so the same certificate and path can
        /// be used again.
        /// </summary>
        public void JobCompleted()
        {
            _overwriteRegFile = false;
            _certificateJobDone = true;
        }
        #endregion

        #region public bool CheckData()
        /// <summary>
		/// CheckData check all for dependent data who has to know before the creating of the new job.
		/// </summary>
		/// <returns>True if all registered data is corret.</returns>
		public bool CheckData()
		{
		     // The certificate is checked before the path, so at most one message is shown.
		     if (_certificate == null)
		     {
		         MessageBox.Show(penDirectorApp.LocalizationManager.GetString("IDS_FILE_NOT_EXIST_STRING"));
		         return false;
		     }
            // Only emptiness is checked; this box is read-only and is filled only by the save
            // dialog handler.
            if (RegFileTextBox.Text.Length == 0)
            {
                MessageBox.Show(penDirectorApp.LocalizationManager.GetString("IDS_WRONG_REG_FILE"));
                return false;
            }
			return true;
		}
        
        #endregion

        #region public penDirectorJob CreateJob(IPen pen, IJobVisual jobVisual)
        /// <summary>
		/// CreateJob is called when Start button is clicked.
		/// </summary>
		/// <param name="pen">Selected pen.</param>
		/// <param name="jobVisual">JobVisual memeber. Provide the update method.</param>
		public penDirectorJob[] CreateJob(IPen pen,IJobVisual jobVisual)
		{                        
            // The registration path and overwrite flag are read at call time, so later dialog
            // choices don't affect a job already built.
            return new [] { new LoadCertificateJob(pen, _certificate, jobVisual, RegFileTextBox.Text, _overwriteRegFile) };
		}

        #endregion

        #region public string GetModeString()
        public string GetModeString()
        {
            return penDirectorApp.LocalizationManager.GetString("ID_MODE2_TEXT");
        }
        #endregion

        #region public string GetModeInfo()
        public string GetModeInfo()
        {
            return penDirectorApp.LocalizationManager.GetString("IDS_NOTELOADING_STRING");
        }
        #endregion

        #region public void Clear()
        /// <summary>
        /// _certificateJobDone is not reset here.
        /// </summary>
        public void Clear()
        {
            _overwriteRegFile = false;
            _certificate = null;

            certificateFileTextBox.Text = "";
            certNameTextBox.Text = "";
            RegFileTextBox.Text = "";
        }
        #endregion

        #region public UserControl GetControls
		/// <summary>
		/// GetControls gives User controls to MainScreen methods.
		/// </summary>
		/// <returns>User controls.</returns>
		public UserControl GetControls()
		{
			return this;
		}

        #endregion

        #region event handler - browseReg - file
        private void browseRegFileBtn_Click(object sender, System.EventArgs e)
        {
            // The default name uses day, month, year, hour, minute and second without zero
            // padding, so a one-digit part takes one character.
            saveRegFileDialog.FileName = string.Format("penreg_{0}.{1}.{2}_{3}_{4}_{5}", DateTime.Now.Day, DateTime.Now.Month,
                                                       DateTime.Now.Year, DateTime.Now.Hour, DateTime.Now.Minute,
                                                       DateTime.Now.Second);
            if (saveRegFileDialog.ShowDialog(this) == DialogResult.OK)
            {
                //add registration file extension if missing
                string extension = ".xml";
                RegFileTextBox.Text = saveRegFileDialog.FileName;
                // The path is lowercased before the search, so "REG.XML" is kept as it is, while
                // "reg" becomes "reg.xml".
                if (RegFileTextBox.Text.ToLower().IndexOf(extension) == -1)
                {
                    RegFileTextBox.Text = RegFileTextBox.Text + extension;
                }

                // Tested after the extension is added, so the check applies to the final path.
                _overwriteRegFile = new FileInfo(RegFileTextBox.Text).Exists;

            }
        }
        #endregion
		#region event handler - brosws for cert - button
		private void browseForCertButton_Click(object sender, System.EventArgs e)
		{
            // On cancel the previous certificate and text boxes stay as they were.
            if (openCertFileDialog.ShowDialog(this) != DialogResult.OK)
		    {
		        return;
		    }

            // Held in a local so that _certificate changes only after every step succeeds; each
            // early return keeps the old one.
            EvmetixEncryptionCertificate certificate = null;
            try
            {
                //read file
                certificate = new EvmetixEncryptionCertificate(File.ReadAllBytes(openCertFileDialog.FileName));

                //parse cert name
                string name = certificate.Info.Name;
                // A certificate with no name is rejected, and the boxes keep showing the previous
                // selection.
                if (name == null)
                {
                    MessageBox.Show(penDirectorApp.LocalizationManager.GetString("IDS_IN_WRONG_CERTIFICATE_FILE"));
                    return;
                }
                //name changed, reset RegFile
                if (_certificateJobDone && (certNameTextBox.Text != name))
                {
                    _certificateJobDone = false;
                    RegFileTextBox.Text = "";
                }
                certNameTextBox.Text = name;
                certificateFileTextBox.Text = openCertFileDialog.FileName;
            }
            catch (Exception ex)
            {
                // Any failure while reading or parsing is logged with the file name and then shown
                // to the user.
                CommonLogging.FileLoggerImpl.Instance.error(string.Format("Exception when reading certificate file {0}",
                                                                         openCertFileDialog.FileName), ex);
                MessageBox.Show(penDirectorApp.LocalizationManager.GetString("IDS_IN_WRONG_CERTIFICATE_FILE"));
                return;
            }
            // Reached only when the name was read and no exception was thrown.
            _certificate = certificate;
		}
	    #endregion

        #region Windows genererated code

        /// <summary>
        /// Releases the designer-created components when disposing is true, then lets the base
        /// class release the control.
        /// </summary>
        protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}



		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.certificateGroupBox = new System.Windows.Forms.GroupBox();
			this.certNameLabel = new System.Windows.Forms.Label();
			this.penRegFileLabel = new System.Windows.Forms.Label();
			this.browseRegFileBtn = new System.Windows.Forms.Button();
			this.certNameTextBox = new System.Windows.Forms.TextBox();
			this.RegFileTextBox = new System.Windows.Forms.TextBox();
			this.browseForCertButton = new System.Windows.Forms.Button();
			this.certificateFileTextBox = new System.Windows.Forms.TextBox();
			this.openCertFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.saveRegFileDialog = new System.Windows.Forms.SaveFileDialog();
			this.certificateGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// certificateGroupBox
			// 
			this.certificateGroupBox.Controls.Add(this.certNameLabel);
			this.certificateGroupBox.Controls.Add(this.penRegFileLabel);
			this.certificateGroupBox.Controls.Add(this.browseRegFileBtn);
			this.certificateGroupBox.Controls.Add(this.certNameTextBox);
			this.certificateGroupBox.Controls.Add(this.RegFileTextBox);
			this.certificateGroupBox.Controls.Add(this.browseForCertButton);
			this.certificateGroupBox.Controls.Add(this.certificateFileTextBox);
			this.certificateGroupBox.Location = new System.Drawing.Point(3, 3);
			this.certificateGroupBox.Name = "certificateGroupBox";
			this.certificateGroupBox.Size = new System.Drawing.Size(377, 149);
			this.certificateGroupBox.TabIndex = 3;
			this.certificateGroupBox.TabStop = false;
			this.certificateGroupBox.Text = "certificateGroupBox";
			// 
			// certNameLabel
			// 
			this.certNameLabel.AutoSize = true;
			this.certNameLabel.Location = new System.Drawing.Point(14, 52);
			this.certNameLabel.Name = "certNameLabel";
			this.certNameLabel.Size = new System.Drawing.Size(86, 13);
			this.certNameLabel.TabIndex = 2;
			this.certNameLabel.Text = "Certificate name:";
			// 
			// penRegFileLabel
			// 
			this.penRegFileLabel.AutoSize = true;
			this.penRegFileLabel.Location = new System.Drawing.Point(14, 84);
			this.penRegFileLabel.Name = "penRegFileLabel";
			this.penRegFileLabel.Size = new System.Drawing.Size(87, 13);
			this.penRegFileLabel.TabIndex = 4;
			this.penRegFileLabel.Text = "penRegFileLabel";
			// 
			// browseRegFileBtn
			// 
			this.browseRegFileBtn.Location = new System.Drawing.Point(265, 106);
			this.browseRegFileBtn.Name = "browseRegFileBtn";
			this.browseRegFileBtn.Size = new System.Drawing.Size(106, 23);
			this.browseRegFileBtn.TabIndex = 6;
			this.browseRegFileBtn.Text = "browseRegFileBtn";
			this.browseRegFileBtn.UseVisualStyleBackColor = true;
			this.browseRegFileBtn.Click += new System.EventHandler(this.browseRegFileBtn_Click);
			// 
			// certNameTextBox
			// 
			this.certNameTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.certNameTextBox.Location = new System.Drawing.Point(121, 53);
			this.certNameTextBox.Multiline = true;
			this.certNameTextBox.Name = "certNameTextBox";
			this.certNameTextBox.ReadOnly = true;
			this.certNameTextBox.Size = new System.Drawing.Size(250, 23);
			this.certNameTextBox.TabIndex = 3;
			// 
			// RegFileTextBox
			// 
			this.RegFileTextBox.Location = new System.Drawing.Point(17, 108);
			this.RegFileTextBox.Name = "RegFileTextBox";
			this.RegFileTextBox.ReadOnly = true;
			this.RegFileTextBox.Size = new System.Drawing.Size(242, 20);
			this.RegFileTextBox.TabIndex = 5;
			// 
			// browseForCertButton
			// 
			this.browseForCertButton.Location = new System.Drawing.Point(266, 19);
			this.browseForCertButton.Name = "browseForCertButton";
			this.browseForCertButton.Size = new System.Drawing.Size(105, 23);
			this.browseForCertButton.TabIndex = 1;
			this.browseForCertButton.Text = "browseForCertButton";
			this.browseForCertButton.UseVisualStyleBackColor = true;
			this.browseForCertButton.Click += new System.EventHandler(this.browseForCertButton_Click);
			// 
			// certificateFileTextBox
			// 
			this.certificateFileTextBox.Location = new System.Drawing.Point(17, 21);
			this.certificateFileTextBox.Name = "certificateFileTextBox";
			this.certificateFileTextBox.ReadOnly = true;
			this.certificateFileTextBox.Size = new System.Drawing.Size(242, 20);
			this.certificateFileTextBox.TabIndex = 0;
			// 
			// saveRegFileDialog
			// 
			this.saveRegFileDialog.Filter = "*.xml|*.xml";
			// 
			// CertificateCert
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.certificateGroupBox);
			this.Name = "CertificateCert";
			this.Size = new System.Drawing.Size(386, 155);
			this.certificateGroupBox.ResumeLayout(false);
			this.certificateGroupBox.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion
		#endregion
    }
}
