/*
 * Shows a marquee progress window while SupportInformationForm.CopyAllLogs runs on a background
 * thread, which is started on Load and receives this form. Any close request, and the Cancel
 * button, is turned into a cancel request to the log export. The form only really closes when the
 * worker calls CloseForm(false). Result can only move from true to false.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;

namespace penDirector
{
	public class SimpleProgressForm : System.Windows.Forms.Form
	{
		private bool _result = true;
		/// <summary>
		/// While true, FormClosing vetoes every close and treats it as a cancel. CloseForm(false)
		/// clears it so the close can complete.
		/// </summary>
		private bool _cancelCloseEvent = true;
		private bool _cancelled;
		private SupportInformationForm _copyLogsImpl;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ProgressBar progressBar;
		private System.Windows.Forms.Button buttonCancel;

		public SimpleProgressForm(SupportInformationForm copyLogsImpl)
		{
			InitializeComponent();
			_copyLogsImpl = copyLogsImpl;
			progressBar.Minimum = 0;
			progressBar.Maximum = 100;
			buttonCancel.Text = penDirectorApp.LocalizationManager.GetString("ID_MAIN_CANCEL");
		}

		public bool Cancelled
		{
			get
			{
				return _cancelled;
			}
		}

		public bool Result
		{
			get { return _result; }
			// Assigning true is ignored, so a failure reported once survives later successes.
			// Example: false, then true, leaves Result false.
			set { if (!value) { _result = value; } }
		}

		public string Title
		{
			get 
			{
				string title = null;
				this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate
				{
					title = Text;
				}));
				return title;
			}
			set
			{
				this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate
				{
					Text = value;
				}));
			}
		}

		public void CloseForm(bool cancelCloseEvent)
		{
			// The flag is set before the marshalled Close, so FormClosing sees the new value.
			_cancelCloseEvent = cancelCloseEvent;
			this.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate
			{
				Close();
			}));
		}
	
		private void buttonCancel_Click(object sender, EventArgs e)
		{
			_cancelled = true;
			_copyLogsImpl.CancelExportingLogs();
		}

		private void SimpleProgressForm_Load(object sender, EventArgs e)
		{
			// The worker receives this form as its parameter, so it can set Title and Result and
			// call CloseForm when done.
			Thread thr = new Thread(new ParameterizedThreadStart(_copyLogsImpl.CopyAllLogs));
			thr.Name = "Copy Logs";
			thr.Start(this);
		}

		private void SimpleProgressForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			// Vetoes the close and asks the exporter to cancel. The window stays open until the
			// worker ends it.
			if (_cancelCloseEvent)
			{
				e.Cancel = _cancelCloseEvent;
				_cancelled = true;
				_copyLogsImpl.CancelExportingLogs();
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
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
			this.progressBar = new System.Windows.Forms.ProgressBar();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// progressBar
			// 
			this.progressBar.Location = new System.Drawing.Point(12, 12);
			this.progressBar.Name = "progressBar";
			this.progressBar.Size = new System.Drawing.Size(351, 23);
			this.progressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
			this.progressBar.TabIndex = 0;
			// 
			// buttonCancel
			// 
			this.buttonCancel.Location = new System.Drawing.Point(288, 42);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(75, 23);
			this.buttonCancel.TabIndex = 1;
			this.buttonCancel.Text = "Cancel";
			this.buttonCancel.UseVisualStyleBackColor = true;
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// SimpleProgressForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(375, 71);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.progressBar);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SimpleProgressForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SimpleProgressForm_FormClosing);
			this.Load += new System.EventHandler(this.SimpleProgressForm_Load);
			this.ResumeLayout(false);

		}
		#endregion
	}
}  
