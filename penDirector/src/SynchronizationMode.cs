/*
 * Asks the user whether to synchronize a connected pen and lets them change the stored
 * synchronization mode in the same dialog. The constructor reads the SyncMode setting to preselect
 * a radio button and enable or disable the group, applies the banner and subscribes to the pen
 * manager's disconnect event. If that pen disconnects, the form unsubscribes and closes itself.
 * Yes and No both unsubscribe, save the chosen mode and close, and Yes then starts synchronization
 * for the pen through the main form.
 */
using System;
using System.Windows.Forms;
using penDirector.Properties;
using Evmetix.Live.PenAccess.Client;
using penDirectorLogic;
using PenManager = penDirectorLogic.PenManager;

namespace penDirector
{
    public partial class SynchronizationMode : PersistentForm
    {
        /// <summary>
        /// These values are the integers stored in the SyncMode setting.
        /// </summary>
        private const int SyncModeAuto = 1;
        private const int SyncModeAskOnPenConnect = 2;
        private const int SyncModeOnDemand = 3;

        private  Evmetix.LocalizationLibrary.LanguageManager _localizationManager;

        /// <summary>
        /// Kept so the same delegate can be removed; null after Unsubscribe, making later calls
        /// no-ops.
        /// </summary>
        private PenDisconnectHandler DisconnectHandler;
        private IPen _pen;

        public SynchronizationMode(IPen pen)
        {
            InitializeComponent();
            _pen = pen;
            _localizationManager = penDirectorApp.LocalizationManager;
            localizationManager_ChangeLanguage();
            this.InitializePosition();

            // A stored value outside 1 to 3 leaves every radio button unchecked.
            MelnoRel.Property syncMode = penDirectorSettings.Instance.GetProperty("SyncMode");
            // The group's enabled state follows the setting's Enabled flag.
            groupBoxBehaviour.Enabled = syncMode.Enabled;
            switch ((int)syncMode)
            {
                case SyncModeAuto:
                    radioButtonAuto.Checked = true;
                    break;
                case SyncModeAskOnPenConnect:
                    radioButtonAsk.Checked = true;
                    break;
                case SyncModeOnDemand:
                    radioButtonDemand.Checked = true;
                    break;
            }

            EvmetixBanner addBanner = new EvmetixBanner(this,
                (string) penDirectorSettings.Instance.GetProperty("PathToLogo"), Resources.Evmetix_penDirector_banner_408x36);
            addBanner.Apply();
            
            Subscribe();
        }

        protected void Subscribe()
        {
            DisconnectHandler = new PenDisconnectHandler(PenDisconnectedHandler);
            // PenManager is the aliased penDirectorLogic class, so this subscribes to its static
            // event.
            PenManager.PenDisconnected += DisconnectHandler;
        }

        protected void Unsubscribe()
        {
            // The guard matters because a button handler and then FormClosing both call
            // Unsubscribe.
            if (DisconnectHandler != null)
            {
                PenManager.PenDisconnected -= DisconnectHandler;
                DisconnectHandler = null;
            }
        }

        private void PenDisconnectedHandler(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
                {
                    try
                    {
                        // Only the same pen object this dialog was opened for closes it; any
                        // exception while closing is swallowed.
                        if (_pen == pen)
                        {
                            Unsubscribe();
                            this.Close();
                        }
                    }
                    catch { }
                }
            );
        }

        private void localizationManager_ChangeLanguage()
        {
            labelMessage.Text = _localizationManager.GetString("IDS_START_SYNC"); 
            buttonNo.Text = _localizationManager.GetString("ID_PENMESSAGE_NO"); 
            buttonYes.Text = _localizationManager.GetString("ID_PENMESSAGE_YES"); 
            groupBoxBehaviour.Text = _localizationManager.GetString("ID_PENMESSAGE_BEHAVIOUR_GROUP"); 
            radioButtonAsk.Text = _localizationManager.GetString("ID_PENMESSAGE_RADIO_ALWAYSASKSYNC"); 
            radioButtonAuto.Text = _localizationManager.GetString("ID_PENMESSAGE_RADIO_AUTOSYNC"); 
            radioButtonDemand.Text = _localizationManager.GetString("ID_PENMESSAGE_RADIO_ONDEMANDSYNC");
        }

        private void buttonYes_Click(object sender, EventArgs e)
        {
            Unsubscribe();
            SaveChoice();
            Close();
            // Synchronization starts after the dialog has been closed and the choice saved.
            penDirectorApp.MainForm.StartNoAskSynchronizationForPen(_pen);
        }

        private void buttonNo_Click(object sender, EventArgs e)
        {
            Unsubscribe();
            SaveChoice();
            Close();
        }

        private void SaveChoice()
        {
            var factory = penDirectorSettings.Instance;
            // Stays 0 when no radio button is checked, and 0 is then saved as the mode.
            int modeValue = 0;
            if (radioButtonAuto.Checked) modeValue = SyncModeAuto;
            else if (radioButtonAsk.Checked) modeValue = SyncModeAskOnPenConnect;
            else if (radioButtonDemand.Checked) modeValue = SyncModeOnDemand;

            // Choosing ask-on-connect writes nothing, so the stored mode stays as it was.
            if (modeValue != SyncModeAskOnPenConnect)
            { 
                factory.SetProperty("SyncMode", modeValue);
                factory.SaveProperties();
                // Tells the synchronization tab to refresh, but only when the main form's page
                // sheet exists.
                if (penDirectorApp.MainForm.PageSheet != null)
                {
                    penDirectorApp.MainForm.PageSheet.NotifyTab(typeof(SyncronizationTab), new SheetPageNotifyArgs(SheetPageNotifyArgs.SheetPageEvent.SheetPageNotify));
                }
            }  
        }

        private void SynchronizationMode_FormClosing(object sender, FormClosingEventArgs e)
        {
            Unsubscribe();
            // Unsubscribe here also covers closing by the title bar or after a disconnect.
            _localizationManager.ChangeLanguage -= localizationManager_ChangeLanguage;            
        }

        private void SynchronizationMode_Load(object sender, EventArgs e)
        {
            try
            {
                // If GetId throws, the designer title is kept.
                Text = _pen.GetId() + " - " + _localizationManager.GetString("ID_MAIN_TITLE");
            }
            catch
            {
            }
        }
    }
}
