/*
 * Lets the user pick one docked pen, or every docked pen at once, plus a firmware file, then runs
 * an upgrade job and reports the outcome. Load fills the combo box from PenManager, and connect
 * and disconnect events keep it current; index 0 holds the upgrade-all entry. A download click
 * resets the counters, builds one upgrader per chosen pen (checking PID and VID), drops locked
 * pens, locks the UI and starts a PAFUpgradeJob. The job's progress and Finished events are
 * marshalled to the UI thread, where DownloadFinished tallies the per-pen statuses. _IsUpgrading
 * is shared by every step: it blocks a second start, blocks closing and picks the warning text.
 */
using penDirectorLogic;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using CommonLogging;
using System.Threading;
using PenManager = penDirectorLogic.PenManager;

namespace penDirector
{
    public partial class UpgraderForm : PersistentForm
    {
        /// <summary>
        /// Maps each pen entry chosen for the current run to the upgrader built from the loaded
        /// firmware. VerifyAndAddUpgrader fills it, UnlockLockedPens removes entries from it, and
        /// the job receives it.
        /// </summary>
        private Dictionary<PAFUpgradableItem, IPenUpgrader> _upgraders = new Dictionary<PAFUpgradableItem, IPenUpgrader>();
        /// <summary>
        /// Only pens whose type is in this list are added to the combo box, both at load and on
        /// connect.
        /// </summary>
        private List<PenType> _upgradablePens = new List<PenType>() { PenType.NJI, PenType.HW, PenType.FPN, 
                                                                      PenType.T18, PenType.T21, PenType.T23,
                                                                      PenType.T23L, PenType.P160, PenType.P165,
                                                                      PenType.P167 ,PenType.P210, PenType.P235 };

        /// <summary>
        /// The running job. It is set by btnDownload_Click and used by btnAbort_Click to cancel.
        /// DownloadFinished reads its statuses and then clears it.
        /// </summary>
        private IUpgradeJob _job;
        private LanguageManager _localizationManager;
        private string _firmwarePath;
        private byte[] _firmwareData;
        /// <summary>
        /// Set true by Abort and false when a download starts or finishes.
        /// </summary>
        private bool _CancelUpdate = true;
        /// <summary>
        /// True from the start of collection in btnDownload_Click until DownloadFinished, or until
        /// an early return when no pen is left.
        /// </summary>
        private bool _IsUpgrading;
        /// <summary>
        /// True when the upgrade-all entry was selected. It decides whether the end shows a summary
        /// dialog or a single status message.
        /// </summary>
        private bool UpdateMany;
        /// <summary>
        /// True when at least one collected upgrader is IPenUpgraderAbortable; it sets whether
        /// Abort is enabled during the run.
        /// </summary>
        private bool _abortAllowed;

        /// <summary>
        /// These counters are zeroed per run. Skips are added by failed verification, locked pens
        /// and the job's own Skipped count. The other three come from job statuses.
        /// </summary>
        private int _nmbSkipped;
        private int _nmbCanceled;
        private int _nmbSucceded;
        private int _nmbFailed;
        /// <summary>
        /// Package version of the last upgrader created; it is passed to the job.
        /// </summary>
        private string _newFwVersion = "";
        /// <summary>
        /// Manual-reset event. The disconnect handler sets it and resets it at once, so only a
        /// thread already waiting in Upgrade_Finished is released. Otherwise that wait ends after
        /// one second.
        /// </summary>
        private EventWaitHandle _waitEvent = new EventWaitHandle(false, EventResetMode.ManualReset);

        public UpgraderForm()
        {
            // Controls must exist before the language handler and banner touch them.
            InitializeComponent();
            _localizationManager = penDirectorApp.LocalizationManager;
            // The handler is removed again in UpgraderForm_FormClosing. Delegate equality lets the
            // new delegate created there match this one.
            _localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
            InitializePosition();
            EvmetixBanner banner = new EvmetixBanner(this, (string)penDirectorSettings.Instance.GetProperty("PathToLogo"), Properties.Resources.Evmetix_penDirector_banner_408x36);
            banner.Apply();
            // Added before any pen so that the upgrade-all entry sits at index 0;
            // UpdateButtonStatus and the disconnect handler rely on that.
            pensComboBox.Items.Add(new UpgradeAllItem(GetUpdateAllPensText(_localizationManager)));
        }

        private string GetUpdateAllPensText(LanguageManager lm)
        {
            return lm.GetString("IDS_UPGRADER_UPGRADE_ALL");
        }

        /// <summary>
        /// Reapplies every localized text. It runs on a language change and once from Load, before
        /// any pen is listed.
        /// </summary>
        private void localizationManager_ChangeLanguage()
        {
            selectPenLabel.Text = _localizationManager.GetString("ID_PENSETTINGS_CURRENT_PEN");
            lblFirmware.Text = _localizationManager.GetString("IDS_UPGRADER_FW");
            btnDownload.Text = _localizationManager.GetString("IDS_UPGRADER_DOWNLOAD");
            btnBrowse.Text = _localizationManager.GetString("IDS_UPGRADER_BROWSE");
            btnClose.Text = _localizationManager.GetString("IDS_UPGRADER_CLOSE");
            btnAbort.Text = _localizationManager.GetString("IDS_UPGRADER_ABORT");
            openDfuFileDialog.Title = _localizationManager.GetString("IDS_UPGRADER_BROWSE_DFU");
            openDfuFileDialog.Filter = _localizationManager.GetString("IDS_UPGRADER_GEN_FILTER");
            showLogButton.Text = _localizationManager.GetString("ID_SUPINFO_SHOWLOG");
            // Mid-upgrade the red "do not remove" warning stays; otherwise the idle memory warning
            // is shown.
            if (_IsUpgrading)
            {
                lblMessage.Text = _localizationManager.GetString("IDS_UPGRADER_WARNING");
            }
            else
            {
                lblMessage.Text = _localizationManager.GetString("IDS_PENMEMORY_WARNING");
            }

            //update the update all item and select it if it was
            if(pensComboBox.Items.Count > 0 && pensComboBox.Items[0] is UpgradeAllItem)
            {
                // Removing index 0 clears the selection when it was selected, so the state is
                // remembered first. A new UpgradeAllItem is inserted because its text is fixed
                // when it is built.
                bool selected = pensComboBox.SelectedIndex == 0;
                pensComboBox.Items.RemoveAt(0);
                pensComboBox.Items.Insert(0, new UpgradeAllItem(GetUpdateAllPensText(_localizationManager)));
                if (selected)
                {
                    pensComboBox.SelectedIndex = 0;
                }
            }
            // Called directly with null arguments to refresh the message, the pen info and the
            // buttons for the current selection.
            pensComboBox_SelectedIndexChanged(null, null);
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            // Dialog failures are only logged; the previous firmware stays loaded.
            try
            {
                if (openDfuFileDialog.ShowDialog(this) == DialogResult.OK)
                {
                    LoadFirmwareFile(openDfuFileDialog.FileName);
                }
            }
            catch (Exception ex)
            {
                FileLoggerImpl.Instance.error("Failed to show open file dialog.", ex);
            }
        }

        private void showLogButton_Click(object sender, EventArgs e)
        {
            // Any failure opening the log viewer is ignored.
            try
            {
                LogViewerDialog dialog = new LogViewerDialog(new FileInfo(penDirectorApp.LogFilePath));
                dialog.UpdateLogText();
                dialog.ShowDialog();
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Reads the whole file into _firmwareData; the bytes are later handed to every upgrader
        /// and to the job.
        /// </summary>
        private void LoadFirmwareFile(string filename)
        {
            // The path is set before reading; on a read error it is reset to null, which keeps
            // Download disabled through UpdateButtonStatus.
            _firmwarePath = filename;
            try
            {
                _firmwareData = penDirectorLogic.Utils.ReadFile(filename);
                edtFirmware.Text = new FileInfo(filename).Name;
            }
            catch (Exception ex)
            {
                FileLoggerImpl.Instance.error("Failed to load firmware file", ex);
                _firmwarePath = null;
                edtFirmware.Text = "";
            }
            UpdateButtonStatus();
        }

        private void UpdateButtonStatus()
        {
            // Download needs a firmware path, a selection, and more than one item, that is, at
            // least one pen besides the upgrade-all entry.
            if(_firmwarePath != null && pensComboBox.SelectedItem != null && pensComboBox.Items.Count > 1)
                btnDownload.Enabled = true;
            else
                btnDownload.Enabled = false;

            // Pen info is shown only when a specific pen, not the upgrade-all entry, is selected.
            if(pensComboBox.SelectedItem != null && (!(pensComboBox.SelectedItem is UpgradeAllItem)))
                lblPenInfo.Visible = true;
            else
                lblPenInfo.Visible = false;
        }

        private void UpgraderForm_Load(object sender, EventArgs e)
        {
            // Texts are set first; SubscribeForPenEvents then lists the pens and selects index 0.
            localizationManager_ChangeLanguage();

            try
            {
                SubscribeForPenEvents();

                //load DFU setting
                MelnoRel.Property pathToDfu = penDirectorSettings.Instance.GetProperty("PathToDfu");
                // The last firmware path is reloaded only when the setting is non-empty and the
                // file still exists.
                if (pathToDfu != null)
                {
                    string lastdfupath = (string)pathToDfu;
                    if (lastdfupath != null && lastdfupath.Length > 0 && File.Exists(lastdfupath))
                    {
                        LoadFirmwareFile(lastdfupath);
                    }
                }

                // Any exception in these steps is only logged, so the form still opens.
                CheckBrowseSettings();
            }
            catch (Exception ex)
            {
                FileLoggerImpl.Instance.error("Failed to load form", ex);
            }
        }

        private void CheckBrowseSettings()
        {
            // Browse is enabled only when the BrowseDFUEnabled setting exists and converts to
            // true; a missing setting disables it.
            MelnoRel.Property prop = penDirectorSettings.Instance.GetProperty("BrowseDFUEnabled");
            if (prop != null)
            {
                //set browse button enabled = dfu browse enabled.
                btnBrowse.Enabled = (bool)prop;
            }
            else
            {
                //browse is not enabled, set browse button disabled
                btnBrowse.Enabled = false;
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void UpgraderForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // While upgrading, closing is refused in every way, not only through the disabled
            // Close button.
            if (_IsUpgrading)
            {
                e.Cancel = true;
            }
            else
            {
                _localizationManager.ChangeLanguage -= new ChangeLanguageEvent(localizationManager_ChangeLanguage);
                // The PenManager events are static, so without this the closed form would keep
                // receiving pen events.
                UnsubscribeForPenEvents();
            }
        }

        private void UpgraderForm_Shown(object sender, EventArgs e)
        {
        }

        private void UnsubscribeForPenEvents()
        {
            PenManager.PenConnected -= ConnectHandler;
            PenManager.PenDisconnected -= DisconnectHandler;
            PenManager.MalfunctionedPenConnected -= MalfunctionedPenConnectedHandler;
        }

        /// <summary>
        /// Kept so the very same delegate instances can be removed in UnsubscribeForPenEvents.
        /// </summary>
        private PenConnectHandler ConnectHandler;
        private PenDisconnectHandler DisconnectHandler;

        private void SubscribeForPenEvents()
        {
            ConnectHandler = new PenConnectHandler(PenManager_PenConnected);
            DisconnectHandler = new PenDisconnectHandler(PenManager_PenDisconnected);

            PenManager.PenConnected += ConnectHandler;
            PenManager.PenDisconnected += DisconnectHandler;
            PenManager.MalfunctionedPenConnected += MalfunctionedPenConnectedHandler;

            //get connected pens and add them to the combobox
            try
            {
                // Pens whose type cannot be read are skipped one by one; a failure listing the
                // pens leaves only the upgrade-all entry.
                foreach (IPen pen in PenManager.Instance.GetDockedPens())
                {
                    try
                    {
                        if (_upgradablePens.Contains(pen.GetPenType()))
                        {
                            pensComboBox.Items.Add(new PAFUpgradableItem(pen));
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception)
            {
            }
            // Selects the upgrade-all entry, which raises SelectedIndexChanged and updates buttons
            // and pen info.
            pensComboBox.SelectedIndex = 0;
        }

        private void MalfunctionedPenConnectedHandler(IPen pen)
        {
            // Malfunctioned pens take the same path as normal connections, so they are listed if
            // their type is upgradable.
            PenManager_PenConnected(pen);
        }

        private void PenManager_PenDisconnected(IPen pen)
        {
            // Pen events may come from another thread, so the combo box is changed only through
            // this invoke.
            this.InvokeOnOtherThreadIfRequired(new Action(() =>
                {
                    pensComboBox.DroppedDown = false;
                    foreach (UpgradableItem i in pensComboBox.Items)
                    {
                        PAFUpgradableItem item = i as PAFUpgradableItem;
                        // Matches by pen reference. For example, with items [All, A, B] and B
                        // selected, removing B leaves [All, A] and selects index 1, which is A.
                        if (item != null && item.Pen == pen)
                        {
                            bool selected = i == pensComboBox.SelectedItem;
                            pensComboBox.Items.Remove(i);
                            if (selected)
                            {
                                pensComboBox.SelectedIndex = pensComboBox.Items.Count - 1;
                            }
                            // Only the upgrade-all entry remains, so Download must go disabled.
                            if (pensComboBox.Items.Count == 1)
                            {
                                //upgrade all item and no more pens left, disable buttons
                                lblPenInfo.Visible = false;
                                UpdateButtonStatus();
                            }
                            // Leaving right after Remove is required, because continuing the
                            // foreach over the changed Items collection would throw.
                            break;
                        }
                    }
                }));
            // Pulses the wait event so a pending Upgrade_Finished can go on to DownloadFinished.
            this._waitEvent.Set();
            this._waitEvent.Reset();
        }

        private void PenManager_PenConnected(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new Action(() =>
                {
                    pensComboBox.DroppedDown = false;
                    try
                    {
                        // GetPenType can throw; such pens are silently not listed.
                        if (_upgradablePens.Contains(pen.GetPenType()))
                        {
                            PAFUpgradableItem item = new PAFUpgradableItem(pen);
                            pensComboBox.Items.Add(item);
                            UpdateButtonStatus();
                        }
                    }
                    catch (Exception)
                    {
                        //skip pens that fails
                    }
                }));
        }

        /// <summary>
        /// Switches the UI into upgrade mode: Abort takes the place of Download, and browsing, pen
        /// choice and Close are blocked.
        /// </summary>
        private void DownloadStarted()
        {
            _CancelUpdate = false;
            _IsUpgrading = true;

            btnAbort.Location = btnDownload.Location;
            btnDownload.Visible = false;
            btnAbort.Visible = true;
            // Abort is clickable only if some upgrader in this run supports aborting.
            btnAbort.Enabled = _abortAllowed;

            btnBrowse.Enabled = false;
            pensComboBox.Enabled = false;
            btnClose.Enabled = false;
            lblMessage.Text = _localizationManager.GetString("IDS_UPGRADER_WARNING");
            lblMessage.ForeColor = Color.Red;
        }

        /// <summary>
        /// Runs on the UI thread after the job ends and restores the idle UI. It reselects the
        /// upgraded pen if it is still listed and turns the job's per-pen statuses into counts and
        /// messages.
        /// </summary>
        private void DownloadFinished(IPen upgradedPen)
        {
            CheckBrowseSettings();

            for (int i = 0; i < pensComboBox.Items.Count; i++)
            {
                // Drops the temporary entry added for a single-pen run in btnDownload_Click.
                if (pensComboBox.Items[i] is PAFUpgradeActionItem)
                {
                    pensComboBox.Items.RemoveAt(i);
                }
            }

            foreach (object oi in pensComboBox.Items)
            {
                PAFUpgradableItem item = oi as PAFUpgradableItem;
                if (item != null && item.Pen == upgradedPen)
                {
                    pensComboBox.SelectedItem = item;
                    break;
                }
            }

            _IsUpgrading = false;
            // If the upgraded pen is gone, for example after a disconnect, the upgrade-all entry
            // at index 0 is selected instead.
            if(pensComboBox.SelectedItem == null && pensComboBox.Items.Count > 0)
            {
                try
                {
                    pensComboBox.SelectedIndex = 0;
                }
                catch
                {
                }
            }
            pensComboBox.Enabled = true;

            pbProgress.Value = 0;
            btnDownload.Visible = true;
            btnAbort.Enabled = true;
            btnAbort.Visible = false;
            btnClose.Enabled = true;
            if (_CancelUpdate == true)
            {
                _CancelUpdate = false;
            }

            String msg = string.Empty;
            if (_job != null)
            {
                // Pens the job itself skipped are added to those skipped during collection and
                // unlocking.
                _nmbSkipped += _job.Skipped;
                // msg ends up with the text for the last status; it is only shown in single-pen
                // mode, where there is one status.
                foreach (PenUpgraderTransactionType t in _job.UpgradeStatus)
                {
                    switch (t.Common.Status)
                    {
                        case StatusType.SUCCESS:
                            {
                                ++_nmbSucceded;
                                msg = _localizationManager.GetString("IDS_UPGRADER_ONE_PEN_SUCCESS");
                                break;
                            }
                        case StatusType.FAILED:
                            {
                                ++_nmbFailed;
                                msg = _localizationManager.GetString("IDS_UPGRADER_ONE_PEN_FAILED");
                                break;
                            }
                        case StatusType.CANCELED:
                            {
                                msg = _localizationManager.GetString("IDS_UPGRADER_ONE_PEN_ABORTED");
                                ++_nmbCanceled;
                                break;
                            }
                        case StatusType.NA:
                            {
                                msg = _localizationManager.GetString("IDS_UPGRADER_ONE_PEN_SKIPPED");
                                ++_nmbSkipped;
                                break;
                            }
                    } //switch
                }//for
            }//if
            _job = null;

            lblMessage.Text = _localizationManager.GetString("IDS_PENMEMORY_WARNING");
            lblMessage.ForeColor = SystemColors.ControlText;

            // Example: upgrade all with four pens, one failing verification, two SUCCESS and one
            // FAILED gives a summary of 1 skipped, 0 canceled, 2 succeeded and 1 failed, plus any
            // job skips.
            if (UpdateMany)
            {
                UpgradeStatusDlg summaryForm = new UpgradeStatusDlg(_nmbSkipped, _nmbCanceled, _nmbSucceded, _nmbFailed);
                summaryForm.ShowDialog(this);
            }
            else
            {
                lblMessage.Text = msg;
            }
        }

        #region Async methods
        /// <summary>
        /// Returns true and stores an upgrader only when the pen is IPenUpgradeable, CreateUpgrader
        /// returns one, and the firmware package's PID and VID match the pen. T100 pens skip the
        /// PID and VID check. A null item, a mismatch or an exception gives false, and an exception
        /// is logged.
        /// </summary>
        private bool VerifyAndAddUpgrader(PAFUpgradableItem pafItem)
        {
            if(pafItem != null)
            {
                IPenUpgradeable upgradeable = pafItem.Pen as IPenUpgradeable;
                if (upgradeable != null)
                {
                    IPen pen = upgradeable as IPen;
                    try
                    {
                        IPenUpgrader upgrader = upgradeable.CreateUpgrader(_firmwareData);
                        if (upgrader == null)
                        {
                            return false;
                        }
                        if (pen != null && pen.GetPenType() != PenType.T100)
                        {
                            if (pen.GetPID() != upgrader.PackagePID)
                            {
                                return false;
                            }
                            else if (pen.GetVID() != upgrader.PackageVID)
                            {
                                return false;
                            }
                        }
                        // Each success overwrites the version, so the job gets the version from
                        // the last pen verified.
                        _newFwVersion = upgrader.PackageVersion;
                        _upgraders[pafItem] = upgrader;
                        return true;
                    }
                    catch (Exception ex)
                    {
                        FileLoggerImpl.Instance.error(String.Format("Failed to verify firmware and create upgrader for pen with id {0}. The upgrade of this pen will be skipped.", pafItem.Pen.GetId()), ex);
                    }
                }
            }
            return false;            
        }

        /// <summary>
        /// Builds _upgraders for this run from the combo selection and sets UpdateMany and
        /// _abortAllowed. Every pen that fails verification is counted as skipped.
        /// </summary>
        private void CollectPensToUpgrade()
        {
            _upgraders.Clear();
            if (pensComboBox.SelectedItem is UpgradeAllItem)
            {
                UpdateMany = true;

                //get all pens to upgrade
                foreach (UpgradableItem pi in pensComboBox.Items)
                {
                    // The upgrade-all entry itself is not a pen, so it is skipped without being
                    // counted.
                    if (pi is UpgradeAllItem)
                    {
                        continue;
                    }
                    else if (!VerifyAndAddUpgrader(pi as PAFUpgradableItem))
                    {
                        ++_nmbSkipped;
                    }
                }
            }
            else
            {
                UpdateMany = false;

                UpgradableItem selectedItem = pensComboBox.SelectedItem as UpgradableItem;
                if (!VerifyAndAddUpgrader(selectedItem as PAFUpgradableItem))
                {
                    ++_nmbSkipped;
                    // Only a single-pen run reports a firmware mismatch at once; an all-pens run
                    // reports it in the summary.
                    MessageBox.Show(String.Format(_localizationManager.GetString("IDS_WRONG_FIRMWARE"), _firmwarePath));
                }
            }


            _abortAllowed = false;
            foreach (KeyValuePair<PAFUpgradableItem, IPenUpgrader> kvp in _upgraders)
            {
                if (kvp.Value is IPenUpgraderAbortable)
                {
                    _abortAllowed = true;
                    break;
                }
            }
        }

        /// <summary>
        /// Removes pens that stay locked, meaning CanProceedWithPasswordProtection returned false
        /// or threw, and counts them as skipped.
        /// </summary>
        private void UnlockLockedPens()
        {
            List<PAFUpgradableItem> skipList = new List<PAFUpgradableItem>();

            foreach (KeyValuePair<PAFUpgradableItem, IPenUpgrader> item in _upgraders)
            {
                IPen pen = null;
                bool skip = false;
                try
                {
                    pen = item.Key.Pen;
                    if (pen != null && !UnlockPenDlg.CanProceedWithPasswordProtection(pen, true))
                    {
                        FileLoggerImpl.Instance.info(String.Format("The upgrade of pen {0} was skipped because it is locked.", ((UpgradableItem)item.Key).Text));
                        skip = true;
                    }
                }
                catch
                {
                    skip = true;
                }
                if (skip)
                {
                    skipList.Add(item.Key);
                }
            }

            _nmbSkipped += skipList.Count;
            // Removal happens after the loop because changing a Dictionary while enumerating it
            // throws.
            foreach (PAFUpgradableItem i in skipList)
            {
                _upgraders.Remove(i);
            }
        }
#endregion

        /// <summary>
        /// Starts an upgrade: validates the same conditions that enable Download, collects and
        /// unlocks the pens, then starts the job.
        /// </summary>
        private void btnDownload_Click(object sender, EventArgs e)
        {
            // Refuses a second start while a run is active.
            if (_IsUpgrading)
            {
                return;
            }
            if (pensComboBox.SelectedItem == null)
            {
                return;
            }
            if (_firmwarePath == null || _firmwarePath.Length == 0)
            {
                return;
            }
            if (pensComboBox.Items.Count <= 1)
            {
                return;
            }
            try
            {
                // Set before collection so the form cannot close while collection and unlock
                // prompts run.
                _IsUpgrading = true;
                _CancelUpdate = false;
                _upgraders.Clear();
                _nmbSkipped = 0;
                _nmbCanceled = 0;
                _nmbSucceded = 0;
                _nmbFailed = 0;
                CollectPensToUpgrade();
                UnlockLockedPens();
            }
            catch
            {
            }
            // Nothing left to upgrade: the run ends here without DownloadStarted, and only an
            // all-pens run shows the skipped count.
            if (_upgraders.Count == 0)
            {
                _IsUpgrading = false;
                if(UpdateMany)
                {
                    String Summary = _localizationManager.GetString("IDS_UPGRADER_SUMMARY");
                    MessageBox.Show(String.Format(_localizationManager.GetString("IDS_UPGRADER_SKIPPED"), _nmbSkipped), Summary);
                }
                return;
            }

            DownloadStarted();

            if (!UpdateMany)
            {
                // A single-pen run adds a copy of the chosen entry; DownloadFinished removes it
                // again.
                pensComboBox.Items.Add(new PAFUpgradeActionItem(pensComboBox.SelectedItem as UpgradableItem));
            }

            _job = new PAFUpgradeJob(_upgraders, _firmwareData, _newFwVersion);
            // Handlers are attached before DoWork so no event from the job is missed.
            _job.Finished += Upgrade_Finished;
            _job.ProgressChanged += _job_ProgressChanged;
            _job.DoWork();
        }

        /// <summary>
        /// May be raised off the UI thread.
        /// </summary>
        void _job_ProgressChanged(int progress)
        {
            this.InvokeOnOtherThreadIfRequired(new Action(() =>
            {
                // Values outside 0 to 100, and values that arrive after the run has ended, are
                // ignored, so the ProgressBar never gets an out-of-range value.
                if (_IsUpgrading == true && progress >= 0 && progress <= 100)
                {
                    pbProgress.Value = progress;
                }
            }));
        }


#region Upgrade control

        /// <summary>
        /// May run on the job's thread. It waits at most one second for a disconnect pulse, then
        /// finishes on the UI thread.
        /// </summary>
        private void Upgrade_Finished(IPen upgradedPen)
        {
            _waitEvent.WaitOne(1000);
            this.InvokeOnOtherThreadIfRequired(new Action(() => { DownloadFinished(upgradedPen); }));
        }

        /// <summary>
        /// Only flags and requests cancellation; the UI is reset later when the job raises
        /// Finished.
        /// </summary>
        private void btnAbort_Click(object sender, EventArgs e)
        {
            _CancelUpdate = true;
            if(_job != null)
            {
                _job.Cancel();
            }
        }

        /// <summary>
        /// Also called directly with null arguments from the language change handler.
        /// </summary>
        private void pensComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // During an upgrade the red warning stays in place.
            if (!_IsUpgrading)
            {
                lblMessage.Text = _localizationManager.GetString("IDS_PENMEMORY_WARNING");
                lblMessage.ForeColor = SystemColors.ControlText;
            }
            //update pen info
            if (pensComboBox.SelectedItem == null)
            {
                lblPenInfo.Visible = false;
            }
            else
            {
                try
                {
                    IPen pen = null;
                    if (pensComboBox.SelectedItem is PAFUpgradableItem)
                    {
                        pen = (pensComboBox.SelectedItem as PAFUpgradableItem).Pen;
                    }
                    if (pen != null)
                    {
                        UpdatePenInfo(pen);
                    }
                    else
                    {
                        // The upgrade-all entry and the temporary action entry have no pen, so the
                        // info text is blanked.
                        lblPenInfo.Text = "";
                    }
                }
                catch
                {
                    lblPenInfo.Text = "";
                }
            }
            UpdateButtonStatus();
        }

        /// <summary>
        /// The first lambda builds the info text from model and firmware version; the second
        /// applies it to the label and refreshes the buttons.
        /// </summary>
        private void UpdatePenInfo(IPen pen)
        {
            this.UpdateUIAsync((() =>
            {
                String txt = null;
                try
                {
                    IPenSecurity secPen = pen as IPenSecurity;
                    // A locked pen gives empty text, so its model and version are not read.
                    if (secPen == null || secPen.IsLocked() == false)
                    {
                        string model = PAFUpgradeJob.GetPenModel(pen as IPenProperties, pen);
                        string version = pen.GetFirmareVersion();
                        txt = String.Format(_localizationManager.GetString("IDS_UPGRADER_PEN_INFO"), model, version);
                    }  
                    else
                    {
                        txt = "";
                    }
                }
                catch
                {
                    txt = "";
                }
                return txt;
            }), 
            (result =>
            {
                // The label is made visible here only for non-empty text; UpdateButtonStatus then
                // sets visibility from the selection.
                if(result.Result.Length > 0)
                {
                    lblPenInfo.Visible = true;
                }
                lblPenInfo.Text = result.Result;
                UpdateButtonStatus();
            }));
        }
#endregion

    }

    /// <summary>
    /// Temporary combo entry shown during a single-pen run. It shows the same text as the pen entry
    /// it wraps, but it is not a PAFUpgradableItem, so the disconnect and reselect lookups never
    /// match it.
    /// </summary>
    class PAFUpgradeActionItem : UpgradableItem
    {
        UpgradableItem _item;
        public PAFUpgradeActionItem(UpgradableItem item)
        {
            _item = item;
        }

        public override string ToString()
        {
            return _item.ToString();
        }
    }
}
