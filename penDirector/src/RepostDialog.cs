/*
 * Shows a repost dialog that finds stored .pgc files for each modified configuration with a
 * transfer URL and queues one repost job per file on the shared JobRouter. UpdateRepostItems must
 * run before StartReposting, because it fills the task list that StartReposting enqueues. The
 * dialog registers itself as the IJobVisual of every job, so progress comes back through
 * JobCompleted, which counts finished jobs and moves the label to the next queued file.
 * Cancelling, finishing and closing share the _IsReposting and _CancelRepost flags. While a repost
 * runs, the window refuses to close, and Cancel becomes a request to cancel the queued jobs.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Windows.Forms;
using penDirectorLogic;
using penDirector.Properties;
using Evmetix.LogInterface;
using Evmetix.LocalizationLibrary;

namespace penDirector
{
	public class RepostDialog : PersistentForm, IJobVisual
	{
		protected LanguageManager _localizationManager = null;
		private System.Windows.Forms.ProgressBar pbProgress;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnStart;
		private System.Windows.Forms.Label lblCurrentFile;
		/// <summary>
		/// True from StartReposting until RepostFinished. While it is set, FormClosing refuses to
		/// close the form and Cancel cancels jobs instead of hiding the dialog.
		/// </summary>
		private bool _IsReposting;
		/// <summary>
		/// Set when the user cancels but some jobs are still outstanding, so that JobCompleted
		/// hides the dialog once the last of them reports back.
		/// </summary>
		private bool _CancelRepost;
		private List<RepostTask> _FilesToProceed;
		/// <summary>
		/// _RepostJobCount is the number of jobs enqueued. _RepostJobFinishedCount adds completed
		/// and cancelled jobs, and is written straight into the progress bar, whose Maximum is the
		/// file count.
		/// </summary>
		private int _RepostJobCount;
		private int _RepostJobFinishedCount;
		private System.ComponentModel.IContainer components;

		public RepostDialog()
		{
			_IsReposting = false;
			_CancelRepost = false;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			try 
			{
				// If localization fails, the LanguageException is shown in a message box and the
				// dialog keeps its designer texts.
				_localizationManager = penDirectorApp.LocalizationManager;
				_localizationManager.ChangeLanguage += new ChangeLanguageEvent(this.localizationManager_ChangeLanguage);
				localizationManager_ChangeLanguage();
			} 
			catch (LanguageException le) 
			{
				MessageBox.Show(le.Message);
			}                                 

			// Escape is routed to btnCancel_Click, so it follows the same cancel-or-hide logic as
			// the button.
			this.CancelButton = btnCancel;
			
			InitializePosition();
			// apply evmetix banner
			EvmetixBanner banner = new EvmetixBanner(
				this,
				(string)penDirectorSettings.Instance.GetProperty("PathToLogo"),
				Resources.Evmetix_penDirector_banner_408x36
				);
			banner.Apply();
		}

		private void localizationManager_ChangeLanguage()
		{
			// Resources
			this.Text = _localizationManager.GetString("ID_REPOST_TITLE");
			btnStart.Text = _localizationManager.GetString("ID_REPOST_START");
			btnCancel.Text = _localizationManager.GetString("ID_REPOST_CANCEL");
		}

		/// <summary>
		/// Builds one RepostTask per .pgc file across the modified configurations that have a
		/// non-empty URL, pairing each file with the configuration whose folder it came from.
		/// Folders are compared case-insensitively after trailing backslashes are trimmed, so a
		/// folder shared by several configurations is listed only once, under the first of them. A
		/// listing error is logged, and the folder is skipped.
		/// </summary>
		public static List<RepostTask> GetFilesToRepost(ILogger logger)
		{
			List<RepostTask> filesToRepost = new List<RepostTask>();
			List<string> processedFolders = new List<string>(); 
			char[] charsToTrim = {'\\'};

			foreach (penDirectorConfiguration config in ConfigurationManager.Instance.ModifiedConfigurations)
			{
				if (config.TransferData.Url != null && config.TransferData.Url.StringValue != "")
				{
					// check for empty url config
					string folder = config.TransferData.StorageFolder.StringValue;
					if (folder.EndsWith("\\"))
					{
						folder = folder.TrimEnd(charsToTrim);
					}
					if (!processedFolders.Contains(folder.ToLower()))
					{
						try
						{
							string[] files = Directory.GetFiles(folder, "*.pgc");
							foreach (string file in files)
							{
								filesToRepost.Add(new RepostTask(file,
									config,
									logger));
							}
						}
						catch (Exception exc)
						{
							logger.error("Failed to get files for repost", exc);
						}
						// The folder is marked as processed even if listing it failed, so a later
						// configuration with the same folder does not retry it.
						processedFolders.Add(folder.ToLower());
					}
				}
			}

			return filesToRepost;
		}

		/// <summary>
		/// Stops at the first configuration whose folder holds any .pgc file. The
		/// folder path is used exactly as configured. Listing errors are
		/// logged and the scan moves on.
		/// </summary>
		public static bool IsAnythingToPost(ILogger logger)
		{

			foreach (penDirectorConfiguration config in ConfigurationManager.Instance.ModifiedConfigurations)
			{
				if (config.TransferData.Url != null 
					&& config.TransferData.Url.StringValue != ""
					&& config.TransferData.StorageFolder != null 
					&& config.TransferData.StorageFolder.StringValue.Length > 0)
				{
					try
					{
						string[] files = Directory.GetFiles( config.TransferData.StorageFolder.StringValue, "*.pgc");
						if (files.Length > 0)
						{
							return true;
						}
					}
					catch (Exception exc)
					{
						logger.error("Failed to get files for repost", exc);
					}
				}
			}

			return false;
		}



		 
		private void btnStart_Click(object sender, System.EventArgs e)
		{ 
			StartReposting();
		}

		public void StartReposting()
		{
			// A second Start while jobs are running, or a Start with nothing to post, is ignored.
			if (_IsReposting)
			{
				return;
			}
			if (_FilesToProceed == null || _FilesToProceed.Count == 0)
			{
				return;
			}
	
			_IsReposting = true;
			_CancelRepost = false;
			btnStart.Enabled = false;
			// While reposting, Enter presses Cancel instead of Start.
			this.AcceptButton = btnCancel;
			_RepostJobCount = _FilesToProceed.Count;
			_RepostJobFinishedCount = 0;
			
			pbProgress.Value = 0;
			lblCurrentFile.Text = _FilesToProceed[0].FilePath;
			// All jobs are queued at once. The label shows the first file, and JobCompleted
			// advances it.
			foreach (RepostTask file in _FilesToProceed) 
			{
				RepostJob repost = new RepostJob(file, this, CommonLogging.FileLoggerImpl.Instance);
				JobRouter.Instance.EnqueueJob(repost);
			}
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			if (_IsReposting)
			{
				lblCurrentFile.Text = _localizationManager.GetString("IDS_CANCEL_IN_PROGRESS");
				// Jobs that the router cancels will not report through JobCompleted, so they are
				// counted as finished here. Example: with 5 jobs, 2 done and 3 cancelled, the
				// count reaches 5 and the dialog finishes and hides at once.
				int canceledCount = JobRouter.Instance.CancelRepostJobs();
				_RepostJobFinishedCount += canceledCount;
				pbProgress.Value = _RepostJobFinishedCount;
				if (_RepostJobFinishedCount >= _RepostJobCount)
				{
					RepostFinished();
					this.Hide();
				}
				// If jobs are still running, this flag lets JobCompleted hide the dialog when the
				// last one completes.
				_CancelRepost = true;
			}
			else
			{
				this.Hide();
			}
		}

		/// <summary>
		/// Clears _IsReposting, which allows the form to close, and turns Cancel into an OK button
		/// that simply hides the dialog.
		/// </summary>
		private void RepostFinished()
		{
			btnCancel.Text = _localizationManager.GetString("IDS_STATUS_OK");
			lblCurrentFile.Text = _localizationManager.GetString("IDS_COMPLETED");
			_IsReposting = false;
		} 
		private void RepostDialog_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			if (_IsReposting)
			{
				e.Cancel = true;
			}
			else
			{
				// Closing is only allowed when idle. It detaches the language handler and has the
				// main form release this dialog instance.
				_localizationManager.ChangeLanguage -= new ChangeLanguageEvent(this.localizationManager_ChangeLanguage);
				penDirectorApp.MainForm.DestroyRepostDialog();
			}
		}

		/// <summary>
		/// Rescans the folders and resets the progress bar and the label for a new run. The file
		/// count is passed as the argument of the localized format string.
		/// </summary>
		public void UpdateRepostItems() 
		{
			_IsReposting = false;
			_FilesToProceed = GetFilesToRepost(CommonLogging.FileLoggerImpl.Instance);
			int fileCount = _FilesToProceed.Count;
			if (fileCount > 0)
			{
				pbProgress.Minimum = 0;
				pbProgress.Maximum = fileCount;
				btnStart.Enabled = true;
			}
			else
			{
				btnStart.Enabled = true;
			}
			pbProgress.Value = 0;
			btnCancel.Text = _localizationManager.GetString("ID_REPOST_CANCEL");
			lblCurrentFile.Text = String.Format(_localizationManager.GetString("IDS_REPOST_FILES_NUMBER"), fileCount);
		}

		private void RepostDialog_Load(object sender, System.EventArgs e)
		{
		
		}
		public bool IsReposting()
		{
			return _IsReposting;
		}
		#region IJobVisual Members

		/// <summary>
		/// Per-job start, progress and interrupt callbacks are not used. Only completion drives
		/// this dialog.
		/// </summary>
		public void JobStarted(string syncObject)
		{ 
		}

		public bool JobProgressing(int percents, object stateInfoObject)
		{
			return true;
		}

		public InterupResult JobInterrupt(InterruptReason reason, object failingObject)
		{
			return InterupResult.NotApplicable;
		}
 
		public void JobCompleted(ITransaction transactionReport)
		{   
			// Completions may arrive from worker threads, so the counter and control updates are
			// marshalled through InvokeOnOtherThreadIfRequired.
			this.InvokeOnOtherThreadIfRequired(new Action(() => 
			{
					_RepostJobFinishedCount++;
					pbProgress.Value = _RepostJobFinishedCount;
					if (_RepostJobFinishedCount == _RepostJobCount)
					{
						RepostFinished();
						if (_CancelRepost)
						{
							this.Hide(); // close since user canceled
						}
						_CancelRepost = false;
					}
					else
					{
						// The label shows the file at the index equal to the finished count.
						// Example: with 3 files, after the first completion it shows file index 1.
						if (_RepostJobFinishedCount < _FilesToProceed.Count)
						{

							lblCurrentFile.Text = _FilesToProceed[_RepostJobFinishedCount].FilePath;
						}
					}
			}));
		}


		#endregion
		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RepostDialog));
			this.pbProgress = new System.Windows.Forms.ProgressBar();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnStart = new System.Windows.Forms.Button();
			this.lblCurrentFile = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// pbProgress
			// 
			this.pbProgress.Location = new System.Drawing.Point(12, 52);
			this.pbProgress.Name = "pbProgress";
			this.pbProgress.Size = new System.Drawing.Size(376, 23);
			this.pbProgress.TabIndex = 4;
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(313, 90);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// btnStart
			// 
			this.btnStart.Location = new System.Drawing.Point(223, 90);
			this.btnStart.Name = "btnStart";
			this.btnStart.Size = new System.Drawing.Size(75, 23);
			this.btnStart.TabIndex = 1;
			this.btnStart.Text = "Start";
			this.btnStart.UseVisualStyleBackColor = true;
			this.btnStart.Click += new System.EventHandler(this.btnStart_Click);
			// 
			// lblCurrentFile
			// 
			this.lblCurrentFile.Location = new System.Drawing.Point(12, 9);
			this.lblCurrentFile.Name = "lblCurrentFile";
			this.lblCurrentFile.Size = new System.Drawing.Size(369, 29);
			this.lblCurrentFile.TabIndex = 3;
			// 
			// RepostDialog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(400, 152);
			this.ControlBox = false;
			this.Controls.Add(this.lblCurrentFile);
			this.Controls.Add(this.btnStart);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.pbProgress);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RepostDialog";
			this.Text = "Repost";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.RepostDialog_FormClosing);
			this.Load += new System.EventHandler(this.RepostDialog_Load);
			this.ResumeLayout(false);

		}
		#endregion
		
	}
}
