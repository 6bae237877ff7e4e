using System;
using System.Media;
using System.Windows.Forms;
using CommonLogging;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Tells the user how a finished transaction went, by the settings: a failure sets the failed
    /// tray icon and, with "NotifyFailed" 1, shows an error balloon; otherwise "NotifyAction" 2 shows
    /// a balloon and 3 plays the "SyncOkSound" file. A balloon click opens the transaction.
    /// </summary>
    public class Feedback
    {
        private static readonly Feedback _instance = new Feedback();
        private SoundPlayer _player;

        public static Feedback Instance
        {
            get { return _instance; }
        }

        /// <summary>
        /// Runs on the UI thread (the job's completion is marshalled to the main form).
        /// </summary>
        public void ProcessTransaction(ITransaction transaction)
        {
            MainForm mainForm = penDirectorApp.MainForm;
            if (mainForm == null || transaction == null || transaction.Common == null)
            {
                return;
            }

            if (transaction.Common.Status == StatusType.FAILED)
            {
                mainForm.SetSystrayFailed();
                if ((int)penDirectorSettings.Instance.GetProperty("NotifyFailed") == 1)
                {
                    ShowBalloon(mainForm, transaction, "IDS_STATUS_FAILED", ToolTipIcon.Error);
                }
                return;
            }

            switch ((SyncronizationTab.NotificationTypeEnum)(int)penDirectorSettings.Instance.GetProperty("NotifyAction"))
            {
                case SyncronizationTab.NotificationTypeEnum.MsgNotify:
                    ShowBalloon(mainForm, transaction,
                        transaction.Common.Status == StatusType.SUCCESS ? "IDS_TITLE_SUCCESSFUL" : "IDS_PEN_NODATA", ToolTipIcon.Info);
                    break;
                case SyncronizationTab.NotificationTypeEnum.SndNotify:
                    PlaySound((string)penDirectorSettings.Instance.GetProperty("SyncOkSound"));
                    break;
            }
        }

        private void ShowBalloon(MainForm mainForm, ITransaction transaction, string statusId, ToolTipIcon icon)
        {
            Evmetix.LocalizationLibrary.LanguageManager text = penDirectorApp.LocalizationManager;
            mainForm.Transaction = transaction;
            mainForm.LastSysTrayNotifyType = MainForm.SysTrayNotifyTypes.TRANSACTION;
            mainForm.ShowSystrayBaloon(text.GetString("IDS_APP_NAME"),
                String.Format(text.GetString("IDS_SYNC_SUMMARY"), text.GetString(statusId)) + Environment.NewLine + transaction.Common.PenId, icon);
        }

        private void PlaySound(string path)
        {
            try
            {
                Quit();
                _player = new SoundPlayer(path);
                _player.Play();
            }
            catch (Exception e)
            {
                FileLoggerImpl.Instance.error("Failed to play the synchronization sound " + path, e);
            }
        }

        /// <summary>
        /// Stops a sound still playing; called when penDirector shuts down.
        /// </summary>
        public void Quit()
        {
            if (_player != null)
            {
                _player.Stop();
                _player.Dispose();
                _player = null;
            }
        }
    }
}
