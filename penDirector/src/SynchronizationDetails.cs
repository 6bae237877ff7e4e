/*
 * Shows the details of one transaction as labelled lines in a read-only rich text box. The
 * constructor loads the localized labels first, because every populate call uses them as line
 * titles. It then picks a layout by the runtime type of the transaction, and shows a "no
 * additional info" text when nothing was written. Status values are shown by looking up "IDS_"
 * plus the raw value. PGC entries are grouped under configuration headings, using
 * _currentConfigurationName to track the last heading written. The form follows language changes
 * until it closes, when it unsubscribes.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using System.Drawing;
using System.Xml.Serialization;
using Evmetix.LogInterface;
using penDirectorLogic;
using Evmetix.LocalizationLibrary;


namespace penDirector 
{ 
	public class SynchronizationDetails : PersistentForm
	{ 
		private System.Windows.Forms.Button closeButton;
		private System.Windows.Forms.RichTextBox detailsText;			
		/// <summary>
		/// Localized line titles and texts. They stay null until localizationManager_ChangeLanguage
		/// has run, so it must run before any populate method.
		/// </summary>
		protected string PGC_FILE_NAME_TITLE;
		protected string CONFIGURATION_NAME_TITLE;
		protected string SYNCSTATUS_SUBS;
		protected string SYNCSTATUS_INC;

		protected string TL_SYNCSTATUS;
		protected string TL_NOTIFSTATUS;
		protected string TL_PGC_CREATE;
		protected string TL_PGC_POST;
		protected string TL_PROCESSED_PAGE_ADDRESSES;

		protected string TL_BEFORE_VERSION;
		protected string TL_AFTER_VERSION;
		protected string TL_EVENT;
		protected string TL_PEN_MODEL;
		// shipment mode
		protected string TL_BATTERY_LEVEL;
		protected string TL_FIRMWARE;

		protected string NO_ADD_INFO;
		/// <summary>
		/// Name of the last configuration heading written. It persists across populate calls within
		/// this form, so consecutive PGCs of the same configuration share one heading.
		/// </summary>
		private string _currentConfigurationName;
		private LanguageManager _localizationManager;


		public SynchronizationDetails(ITransaction trns)
		{
			InitializeComponent();
			_localizationManager = penDirectorApp.LocalizationManager;
			_localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
			localizationManager_ChangeLanguage();
			// Only the first matching type is used. For a type not in this chain nothing is added,
			// and the NO_ADD_INFO text is shown.
			if (trns is TransactionsPenDirectorTrans) 
			{
				PopulatePenDirectorTrnsDetailedInfo(trns, detailsText);
			}
			else if (trns is TransactionsForwarderTrans) 
			{
				TransactionsForwarderTrans trnsFwTrans = (TransactionsForwarderTrans)trns;
				PopulatePgcInfo(detailsText, trnsFwTrans.Pgc);
			}
			else if (trns is TransactionsPenKeyloaderTrans) 
			{
				TransactionsPenKeyloaderTrans trnsKLTrans = (TransactionsPenKeyloaderTrans)trns;
				Utils.AddLineIfValueNotNullOrEmpty(detailsText, _localizationManager.GetString("IDS_"+trnsKLTrans.Event), TL_EVENT);
			} 
			else if (trns is TransactionsPenUpgraderTrans) 
			{
				TransactionsPenUpgraderTrans trnsPenUpgraderTrans = (TransactionsPenUpgraderTrans)trns;
				// before / after version
				Utils.AddLineIfValueNotNullOrEmpty(detailsText, trnsPenUpgraderTrans.BeforeVersion.ToString(), TL_BEFORE_VERSION);
				Utils.AddLineIfValueNotNullOrEmpty(detailsText, trnsPenUpgraderTrans.AfterVersion.ToString(), TL_AFTER_VERSION);
				Utils.AddLineIfValueNotNullOrEmpty(detailsText, trnsPenUpgraderTrans.PenModel, TL_PEN_MODEL);
			} 
			else if (trns is RepostTransactionType) 
			{
				RepostTransactionType repostTrns = (RepostTransactionType)trns;
				PopulatePgcInfo(detailsText, repostTrns.Pgc);
			} 
			else if (trns is TransactionsShipmentModeTrans) 
			{
				TransactionsShipmentModeTrans trnsShipModeTrans = (TransactionsShipmentModeTrans)trns;
				Utils.AddLineIfValueNotNullOrEmpty(detailsText, trnsShipModeTrans.BatteryLevel, TL_BATTERY_LEVEL);
				Utils.AddLineIfValueNotNullOrEmpty(detailsText, trnsShipModeTrans.Firmware, TL_FIRMWARE);
			}

			// An empty box means none of the lines above had a value to show.
			if (detailsText.Text.Length == 0)
			{
				detailsText.AppendText(NO_ADD_INFO);
			}

			InitializePosition(); 
		}
		private void localizationManager_ChangeLanguage()
		{
			// A language change only refreshes the button, the caption and these titles. Text
			// already written to the details box keeps its old language.
			if (_localizationManager != null)
			{
                closeButton.Text = _localizationManager.GetString("ID_SYNCHROSTATUS_CANCEL");
				Text = 
					_localizationManager.GetString("ID_TRANSACTION_DETAILS");
				CONFIGURATION_NAME_TITLE = 
					_localizationManager.GetString("IDS_PGC_CONFIGURATION_NAME_TITLE");
				PGC_FILE_NAME_TITLE = 
					_localizationManager.GetString("IDS_PGC_FILENAME");
				SYNCSTATUS_SUBS = 
					_localizationManager.GetString("IDS_SYNCSTATUS_SUBS");
				SYNCSTATUS_INC = 
					_localizationManager.GetString("IDS_SYNCSTATUS_INC"); 
				TL_SYNCSTATUS =
					_localizationManager.GetString("IDS_TL_SYNCSTATUS");
				TL_NOTIFSTATUS = 
					_localizationManager.GetString("IDS_TL_NOTIFSTATUS");
				TL_PGC_CREATE =  
					_localizationManager.GetString("IDS_TL_PGC_CREATE");
				TL_PGC_POST = 
					_localizationManager.GetString("IDS_TL_PGC_POST");
				TL_BEFORE_VERSION = 
					_localizationManager.GetString("IDS_BEFORE_VERSION");
				TL_AFTER_VERSION = 
					_localizationManager.GetString("IDS_AFTER_VERSION");
				TL_EVENT = 
					_localizationManager.GetString("IDS_EVENT");
				TL_PEN_MODEL =
					_localizationManager.GetString("IDS_PEN_MODEL");
				NO_ADD_INFO = 
					_localizationManager.GetString("IDS_NO_ADD_INFO");
				TL_BATTERY_LEVEL = 
					_localizationManager.GetString("IDS_BATTERY_LEVEL");
				TL_FIRMWARE = 
					_localizationManager.GetString("IDS_FIRMWARE");
				TL_PROCESSED_PAGE_ADDRESSES =
					_localizationManager.GetString("ID_PROCESSED_PAGE_ADDRESSES");
			}
		}


		private void PopulatePenDirectorTrnsDetailedInfo(ITransaction trns, RichTextBox detailedInfo)
		{
			
			TransactionsPenDirectorTrans trnsPenDTrans = (TransactionsPenDirectorTrans)trns;
			// notification
			if (trnsPenDTrans.Notification != null)
			{
				PenDirectorTransactionTypeNotification notification = trnsPenDTrans.Notification;
				Utils.AddLineIfValueNotNullOrEmpty(detailedInfo, notification.PGCPageInclude, SYNCSTATUS_INC);

				Utils.AddLineIfValueNotNullOrEmpty(detailedInfo, notification.NotSubscribed, SYNCSTATUS_SUBS);
				Utils.AddLineIfValueNotNullOrEmpty(detailedInfo, _localizationManager.GetString("IDS_"+notification.Status), TL_NOTIFSTATUS);
			}
			// pgcs
			if (trnsPenDTrans.Pgc != null) 
			{ 
				PopulatePgcsInfo(detailsText, Array.ConvertAll<PenDirectorTransactionTypePgc, pgc>(trnsPenDTrans.Pgc, PendirPgcToPgc));
			}
		}

		/// <summary>
		/// Returns its argument unchanged. This works because a PenDirectorTransactionTypePgc is
		/// usable as a pgc, either by inheritance or by an implicit conversion, and it lets
		/// Array.ConvertAll produce the pgc[] that PopulatePgcsInfo takes.
		/// </summary>
		private pgc PendirPgcToPgc(PenDirectorTransactionTypePgc pendrPGC)
		{
			return pendrPGC;
		}

		private void PopulatePgcsInfo(RichTextBox detailedInfo, pgc[] pgcs)
		{
			if (pgcs != null)
			{
				for (int i = 0; i < pgcs.Length; i++)
				{
					pgc pgc = pgcs[i];
					PopulatePgcInfo(detailedInfo, pgc);
				}
			}
		}
		private void PopulatePgcInfo(RichTextBox detailedInfo, pgc pgc) 
		{
			if (pgc != null) 
			{
				// A heading is written when no configuration has been seen yet or the name
				// changes. Example: PGCs from configurations A, A, B give heading A, two files,
				// heading B, one file.
				if (String.IsNullOrEmpty(_currentConfigurationName) || !_currentConfigurationName.Equals(pgc.ConfigurationName))
				{
					detailedInfo.AppendText(Environment.NewLine);
					Utils.AddLineIfValueNotNullOrEmpty(detailedInfo, pgc.ConfigurationName, CONFIGURATION_NAME_TITLE);
					_currentConfigurationName = pgc.ConfigurationName;
				}

				detailedInfo.AppendText(Environment.NewLine);
				Utils.AddLineIfValueNotNullOrEmpty(detailedInfo, Environment.NewLine + pgc.FileName, PGC_FILE_NAME_TITLE);
				Utils.AddLineIfValueNotNullOrEmpty(detailedInfo, _localizationManager.GetString("IDS_"+pgc.PGCCreationStatus), TL_PGC_CREATE);
				Utils.AddLineIfValueNotNullOrEmpty(detailedInfo, _localizationManager.GetString("IDS_"+pgc.PGCPostStatus), TL_PGC_POST);
				Utils.AddLineIfValueNotNullOrEmpty(detailedInfo, pgc.PageAddresses, TL_PROCESSED_PAGE_ADDRESSES);
			}
		}

		private void SynchronizationDetails_FormClosing(object sender, FormClosingEventArgs e)
		{
			// Detaches from the shared localization manager so that a closed form is no longer
			// called on language changes.
			_localizationManager.ChangeLanguage -= new ChangeLanguageEvent(localizationManager_ChangeLanguage);
		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SynchronizationDetails));
			this.closeButton = new System.Windows.Forms.Button();
			this.detailsText = new System.Windows.Forms.RichTextBox();
			this.SuspendLayout();
			// 
			// closeButton
			// 
			this.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.closeButton.Location = new System.Drawing.Point(294, 262);
			this.closeButton.Name = "closeButton";
			this.closeButton.Size = new System.Drawing.Size(75, 23);
			this.closeButton.TabIndex = 1;
			this.closeButton.Text = "-";
			this.closeButton.UseVisualStyleBackColor = true;
			// 
			// detailsText
			// 
			this.detailsText.Location = new System.Drawing.Point(12, 12);
			this.detailsText.Name = "detailsText";
			this.detailsText.ReadOnly = true;
			this.detailsText.Size = new System.Drawing.Size(357, 244);
			this.detailsText.TabIndex = 2;
			this.detailsText.Text = "";
			// 
			// SynchronizationDetails
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.closeButton;
			this.ClientSize = new System.Drawing.Size(381, 297);
			this.Controls.Add(this.detailsText);
			this.Controls.Add(this.closeButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SynchronizationDetails";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.Text = "SynchronizationDetails";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SynchronizationDetails_FormClosing);
			this.ResumeLayout(false);

		}
		#endregion
	} 
} 
