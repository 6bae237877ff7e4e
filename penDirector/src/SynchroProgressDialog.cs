/*
 * Shows the progress of one pen synchronization job and its outcome, acting as the IJobVisual that
 * the job reports to. JobStarted resets the bar and puts the pen serial in the title.
 * JobProgressing moves the bar and turns the job state into a localized status line. JobCompleted
 * stores the transaction report, shows a summary, enables the history button and starts a
 * one-second timer that closes the form. These three callbacks run their UI work through
 * InvokeOnOtherThreadIfRequired, and the stored report is shared by the summary, the language
 * handler and the history button.
 */
using System;
using System.Windows.Forms;
using penDirectorLogic;
using Evmetix.LocalizationLibrary;
using CommonLogging;

namespace penDirector
{
    /// <summary>
    /// Forma u kojoj se prikazuje progress sinhronizacije
    /// </summary>
    public partial class SynchroProgressDialog : PersistentForm, IJobVisual
    {
        protected LanguageManager _localizationManager;
        /// <summary>
        /// Report from the last completed job; while it is null the summary and the history button
        /// do nothing.
        /// </summary>
        private ITransaction _lastTransactionReport; 
        /// <summary>
        /// Last non-empty serial passed to JobStarted, reused in the title when the language
        /// changes.
        /// </summary>
        private string _penSerial;
        /// <summary>
        /// Close timer: started by JobCompleted, stopped by ResetTimer or on its first tick.
        /// </summary>
        private Timer _closeTimer;

        public SynchroProgressDialog()
        {
            InitializeComponent();
            InitializePosition();
            synchronizationProgressBar.Maximum = 100;
            synchronizationProgressBar.Minimum = 0;

            // If the language manager throws LanguageException, the message is shown and
            // construction still continues.
            try
            {
                _localizationManager = penDirectorApp.LocalizationManager;
                _localizationManager.ChangeLanguage += localizationManager_ChangeLanguage;
                // Called once directly so the texts are set before any language change; _penSerial
                // is still null here, so the title ends with ": ".
                localizationManager_ChangeLanguage();
            }
            catch (LanguageException le)
            {
                MessageBox.Show(le.Message); 
            }

            // The history button stays disabled until a job completes and a report exists.
            gotoTHButton.Enabled = false;
            synchronizationProgressBar.Value = synchronizationProgressBar.Minimum;
            // Resolves to the Windows Forms timer, so Tick runs on the UI thread and can call
            // Close directly.
            _closeTimer = new Timer();
            _closeTimer.Interval = 1000;
            _closeTimer.Tick += _closeTimer_Tick;
        }

        private void localizationManager_ChangeLanguage()
        {
            gotoTHButton.Text = _localizationManager.GetString("IDS_SHOW_IN_TH");
            closeButton.Text = _localizationManager.GetString("ID_SETPASSW_BUTTON_CLOSE");
            Text = _localizationManager.GetString("IDS_SYNCHRONIZING_PEN") + ": " + _penSerial;
            // Re-formats the summary in the new language once a job has completed; before that it
            // returns at once.
            UpdateFinishStatus();
        }

        /// <summary>
        /// Cancels a pending auto-close; a later JobCompleted starts the timer again for a full
        /// second.
        /// </summary>
        public void ResetTimer()
        {
            _closeTimer.Stop();
        }

        public void JobStarted(string penSerial)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            {
                // An empty serial keeps the previous one in _penSerial.
                if (penSerial.Length > 0)
                    _penSerial = penSerial;

                // A new job disables the history button again, but the previous report is not
                // cleared.
                gotoTHButton.Enabled = false;
                synchronizationProgressBar.Value = synchronizationProgressBar.Minimum;
                // With an empty serial the title shows no serial, although _penSerial still holds
                // the older one.
                if (penSerial.Length > 0)
                    Text = _localizationManager.GetString("IDS_SYNCHRONIZING_PEN") + ": " + _penSerial;
                else
                    Text = _localizationManager.GetString("IDS_SYNCHRONIZING_PEN"); 
            });
        }

        public bool JobProgressing(int percents, object stateInfoObject)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            {
                try
                {
                    gotoTHButton.Enabled = false;
                    // ProgressBar.Value outside 0..100 throws, and the catch below only logs it;
                    // for percents 40 the bar is set to 40, 39, then 40 again, while 0 skips the
                    // step to avoid -1.
                    synchronizationProgressBar.Value = percents;
                    /// workaround - za sad inicijalno namjestimo progress bar na novu vrijednost - 1 pa opet na zadanu, zbog progres grafike!!!
                    if (percents != 0)
                    {
                        synchronizationProgressBar.Value = percents - 1;
                        synchronizationProgressBar.Value = percents;
                    }
                    // Any object other than a JobStateInfo fails the cast and is logged by the
                    // catch.
                    if (stateInfoObject != null)
                    {
                        JobStateInfo state = (JobStateInfo) stateInfoObject;
                        if (state != null)
                        {
                            string text = "";
                            // States not listed leave text empty, which clears the status label.
                            switch (state.CurrentState)
                            {
                                case JobStateEnum.DownloadingDataFromPen:
                                    text = _localizationManager.GetString("IDS_DOWNLOADING_DATA");
                                break;
                                case JobStateEnum.ProcessingConfiguration:
                                    // StateParam fills the placeholder of the localized format
                                    // string.
                                    text = String.Format(_localizationManager.GetString("IDS_PROCESSING_CONF"), state.StateParam);
                                break;
                                case JobStateEnum.NotifyingSubscribers:
                                    text = _localizationManager.GetString("IDS_NOTIFYING_SUBSCRIBERS");
                                break;
                                case JobStateEnum.Completing:
                                    text = _localizationManager.GetString("IDS_FINISHING_SYNC");
                                break;
                            }
                            statusLabel.Text = text;
                        }
                    }
                }
                catch (Exception e)
                {
                    FileLoggerImpl.Instance.error("SynchroProgressDialog.JobProcessing exception", e);
                }
            });

            // Returns true whether or not the UI update succeeded.
            return true;
        }

        /// <summary>
        /// The reason and failing object are not examined.
        /// </summary>
        public InterupResult JobInterrupt(InterruptReason reason, object failingObject)
        {
            // Interruptions are always answered with IgnoreLicensedStrokes.
            return InterupResult.IgnoreLicensedStrokes; 
        }

        public void JobCompleted(ITransaction transactionReport)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            { 
                // The bar is forced to the maximum of 100 whatever the last reported percentage
                // was.
                synchronizationProgressBar.Value = synchronizationProgressBar.Maximum;
                _lastTransactionReport = transactionReport;
                UpdateFinishStatus();
                gotoTHButton.Enabled = true;
                // The form closes one second after completion unless ResetTimer runs or the user
                // closes it first.
                _closeTimer.Start();
            });
        }

        private void UpdateFinishStatus()
        {
            if (_lastTransactionReport == null) return;
            
            // Any status other than SUCCESS, NODATA or CANCELED is shown as failed.
            string status = _localizationManager.GetString("IDS_STATUS_FAILED");
            if (_lastTransactionReport.Common.Status == StatusType.SUCCESS)
                status = _localizationManager.GetString("IDS_TITLE_SUCCESSFUL");
            else if (_lastTransactionReport.Common.Status == StatusType.NODATA)
                status = _localizationManager.GetString("IDS_PEN_NODATA");
            else if (_lastTransactionReport.Common.Status == StatusType.CANCELED)
                status = _localizationManager.GetString("IDS_NA");

            // The chosen status text fills the placeholder of the summary format.
            statusLabel.Text = String.Format(_localizationManager.GetString("IDS_SYNC_SUMMARY"), status); 
        }

        private void closeButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void gotoTHButton_Click(object sender, EventArgs e)
        {
            if (_lastTransactionReport == null) return;
            // Opens the transaction history at the stored report's id.
            GeneralTab.ShowSyncHistoryForm(_lastTransactionReport.id);
        }

        private void SynchroProgressDialog_Load(object sender, EventArgs e)
        {
            synchronizationProgressBar.Value = synchronizationProgressBar.Minimum;
        }

        void _closeTimer_Tick(object myObject, EventArgs myEventArgs)
        {
            // Stopped before Close so the timer cannot tick a second time.
            _closeTimer.Stop();
            Close();
            
        }

        private void SynchroProgressDialog_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Detaches from the application-wide language manager so it stops calling into this
            // closed form.
            _localizationManager.ChangeLanguage -= localizationManager_ChangeLanguage;
        }
    }//End of class SynchroProgressDialog
}
