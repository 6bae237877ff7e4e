/*
 * Lets the user pick a docked pen, or a batch entry when the PRO option is on, and a mode, then
 * passes that mode's IModeImplementation to CertificateProcessorForm. For a single pen the
 * processor checks the mode's data, builds its jobs and queues them on JobRouter without showing
 * itself. For batch use it opens as a modal dialog, hides this form, and processes each newly
 * docked non-USB pen whose ID has not yet succeeded, one pen at a time. Job callbacks come back
 * through IJobVisual, are moved to the UI thread, and are forwarded to OnJobStarted and
 * OnJobFinished. A jobsInProgress counter decides when the processor may close or start another
 * pen.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Management;

using Evmetix.LocalizationLibrary;
using Evmetix.LogInterface;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;

using penDirectorLogic;
using PenManager = penDirectorLogic.PenManager;

namespace penDirector
{
    /// <summary>
    /// penKeyLoader is intended for loading (erasing) security data to paper pen
    /// </summary>
    public partial class penKeyLoader : PersistentForm
    {
        /// <summary>
        /// Pen mode item
        /// </summary>
        internal class ModeItem
        {
            /// <summary>
            /// The integer value of each member is used as an index into modeImplementations, so
            /// the order here must match that array: INSTALL_CERT 0 is CertificateCert,
            /// INSTALL_AUTHENT 1 is CertificateAuth, REMOVE_CERT 2 is CertificateRemove, and
            /// INSTALL_AUTHENT_AND_CERTIFICATE 3 is CertificateAuthPlusCert.
            /// </summary>
            internal enum ModeType
            {
                INSTALL_CERT,
                INSTALL_AUTHENT,
                REMOVE_CERT,
                INSTALL_AUTHENT_AND_CERTIFICATE
            }

            private ModeType _mode;

            /// <summary>
            /// The array is static, so every ModeItem of the same type uses one implementation
            /// object. This includes items rebuilt by FillModeList, so controls and data entered
            /// for a mode survive list refills and language changes.
            /// </summary>
            private static IModeImplementation[] modeImplementations = new IModeImplementation[]
            {
                new CertificateCert(),
                new CertificateAuth(),
                new CertificateRemove(),
                new CertificateAuthPlusCert()
            };

            /// <summary>
            /// Mode item constructor - creates a mode item
            /// </summary>
            /// <param name="mode">Mode type</param>
            internal ModeItem(ModeType mode)
            {
                _mode = mode;
            }

            /// <summary>
            /// Converts mode to a string
            /// </summary>
            /// <returns></returns>
            override public string ToString()
            {
                // For example, REMOVE_CERT casts to 2, so the text comes from
                // CertificateRemove.GetModeString.
                return modeImplementations[(int)_mode].GetModeString();
            }

            /// <summary>
            /// Returns mode implementation
            /// </summary>
            public IModeImplementation ModeImplementation
            {
                get { return modeImplementations[(int)_mode]; }
            }

            /// <summary>
            /// Returns current mode
            /// </summary>
            internal ModeType Mode
            {
                get { return _mode; }
            }
        }

        private Evmetix.LocalizationLibrary.LanguageManager _localizationManager;

        private PenConnectHandler _connectHandler;
        private PenDisconnectHandler _disconnectHandler;

        /// <summary>
        /// Base form height with no mode control added; each mode switch resizes from this value,
        /// so control heights do not accumulate.
        /// </summary>
        private int _initialHeight;
        /// <summary>
        /// One processor form is reused for every Apply; it holds this form so it can report job
        /// progress and hide or show it.
        /// </summary>
        private CertificateProcessorForm _certificateProcessor;
        /// <summary>
        /// When true, pensComboBox index 0 is the batch-mode text rather than a pen, and the two
        /// authentication modes may be offered.
        /// </summary>
        private bool _proMode; // PRO option is activated for pens

        /// <summary>
        /// penKeyLoader constructor - creates a penKeyLoader form
        /// </summary>
        public penKeyLoader()
        {
            InitializeComponent();
            _localizationManager = penDirectorApp.LocalizationManager;
            _localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
            _initialHeight = this.Size.Height;
            EvmetixBanner banner = new EvmetixBanner(this, (string)penDirectorSettings.Instance.GetProperty("PathToLogo"), Properties.Resources.Evmetix_penDirector_banner_408x36);
            banner.Apply();
            InitializePosition();
            // The height stored here is taken after the banner and position setup, and it is the
            // one used as the base when resizing.
            _initialHeight = Size.Height;
            _certificateProcessor = new CertificateProcessorForm(this);
            _proMode = (bool)penDirectorSettings.Instance.GetProperty("PenKeyLoaderProEnabled");
        }

        /// <summary>
        /// Called by certificate processor when batch-mode job initiated
        /// </summary>
        public void OnJobStarted()
        {
            // Job callbacks may arrive on another thread, so control updates are marshalled to the
            // UI thread. The cast assumes a mode is selected.
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                applyButton.Enabled = false;
                if (((ModeItem)modeComboBox.SelectedItem).Mode == ModeItem.ModeType.REMOVE_CERT)
                {
                    applyInfoLabel.Text = _localizationManager.GetString("IDS_IN_PGROGRESS_REM_STATUS");
                }
                else
                {
                    applyInfoLabel.Text = _localizationManager.GetString("IDS_IN_PGROGRESS_STATUS");
                }
            }
            ));                    
        }

        /// <summary>
        /// Called by certificate processor when batch-mode job finished
        /// </summary>
        /// <param name="succeded">True if succeded, false if failed</param>
        public void OnJobFinished(bool succeded)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                // During batch processing this form is hidden, so the label is only updated when
                // it is visible. The mode is still told about success so it can clear entered
                // data, for example the auth control in CertificateAuth.
                if (this.Visible)
                {
                    applyInfoLabel.Text = succeded ? _localizationManager.GetString("IDS_TITLE_SUCCESSFUL") : _localizationManager.GetString("IDS_STATUS_FAILED");
                }
                if (succeded)
                {
                    ModeItem sel = (ModeItem)modeComboBox.SelectedItem;
                    if (sel != null)
                        sel.ModeImplementation.JobCompleted();
                }
                // Apply is re-enabled whether the job succeeded or failed.
                applyButton.Enabled = true;
            }
            ));
        }


        /// <summary>
        /// Changes text of controls language changing event occured
        /// Text of every control should be changed
        /// </summary>
        private void localizationManager_ChangeLanguage()
        {
            selectPenLabel.Text = _localizationManager.GetString("ID_PENSETTINGS_CURRENT_PEN");
            modeLabel.Text = _localizationManager.GetString("ID_SELMODE_LABEL");
            applyButton.Text = _localizationManager.GetString("ID_MAIN_APPLY");
            cancelButton.Text = _localizationManager.GetString("ID_RENAMEPEN_CANCEL");
            applyInfoLabel.Text = _localizationManager.GetString("ID_APLLY_INFO");

            noteLabel.Text = _localizationManager.GetString("IDS_NOTE_STRING");
            // Rebuilding the ModeItems makes their ToString return text in the new language; the
            // selection is restored by mode type, not by index.
            UpdateModeList();
            // inform mode implementations about the language change 
            foreach (ModeItem item in modeComboBox.Items)
            {
                if (item.ModeImplementation != null)
                    item.ModeImplementation.LanguageChanged();
            }
            // The batch entry is replaced in place, which keeps the current selected index.
            if (_proMode)
                pensComboBox.Items[0] = _localizationManager.GetString("ID_BATCH_MODE");
        }

        private void UpdateModeList()
        {
            // The selected mode must be read before FillModeList clears the items, because
            // clearing drops the selection.
            ModeItem.ModeType lastMode = GetSelectedMode();
            FillModeList();
            RestorePreviousSelection(lastMode);
        }

        /// <summary>
        /// Fethes modes to the modes list according to the pen selected
        /// </summary>
        private void FillModeList()
        {
            
            bool hideProModes = false;
            // Authentication modes are hidden only when a real pen is selected and it reports a
            // USB connection. The batch entry never hides them, and an exception while reading the
            // connection type leaves them shown.
            if(!_proMode || pensComboBox.SelectedIndex != 0)
            {
                IPenConnection connectSel;
                connectSel = pensComboBox.SelectedItem as IPenConnection;
                if (connectSel != null)
                {
                    try
                    {
                        if (connectSel.GetConnection() == Evmetix.Live.PenAccess.Common.ConnectionType.USB)
                        {
                            hideProModes = true;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            modeComboBox.Items.Clear();
            // The list is either INSTALL_AUTHENT, INSTALL_AUTHENT_AND_CERTIFICATE, INSTALL_CERT,
            // REMOVE_CERT or just the last two, so a combo index does not equal a ModeType value;
            // code elsewhere uses ModeItem.Mode instead.
            if (_proMode && !hideProModes)
            {
                modeComboBox.Items.Add(new ModeItem(ModeItem.ModeType.INSTALL_AUTHENT));
                modeComboBox.Items.Add(new ModeItem(ModeItem.ModeType.INSTALL_AUTHENT_AND_CERTIFICATE));
                
            }
            modeComboBox.Items.Add(new ModeItem(ModeItem.ModeType.INSTALL_CERT));
            modeComboBox.Items.Add(new ModeItem(ModeItem.ModeType.REMOVE_CERT));
        }

        private ModeItem.ModeType GetSelectedMode()
        {
            // INSTALL_CERT is the default when nothing is selected yet, for example on first load.
            ModeItem.ModeType mode = ModeItem.ModeType.INSTALL_CERT;
            ModeItem modeItem = modeComboBox.SelectedItem as ModeItem;
            if (modeItem != null)
            {
                mode = modeItem.Mode;
            }
            return mode;
        }

        private void RestorePreviousSelection(ModeItem.ModeType lastSelectedMode)
        {
            try
            {
                foreach (ModeItem item in modeComboBox.Items)
                {
                    // Setting SelectedItem raises modeComboBox_SelectedIndexChanged, which swaps
                    // the mode control in the panel.
                    if (item.Mode.Equals(lastSelectedMode))
                    {
                        modeComboBox.SelectedItem = item;
                        break;
                    }
                }
                // If the previous mode is no longer offered, such as INSTALL_AUTHENT after
                // switching to a USB pen, the first listed mode is selected.
                if (modeComboBox.SelectedItem == null && modeComboBox.Items.Count > 0)
                {
                    modeComboBox.SelectedIndex = 0;
                }
            }
            catch (Exception)
            { //somehow pen disappeared from combobox
            }
        }

        /// <summary>
        /// Handles PenManager.PenConnected event - updates pen list
        /// </summary>
        private void PenConnectedHandler(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                UpdateCombo();
            }));
        }

        /// <summary>
        /// Handles PenManager.PenDisconnected event - updates pen list
        /// </summary>
        private void PenDisconnectedHandler(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                // The drop-down is closed before its items are rebuilt.
                pensComboBox.DroppedDown = false;
                UpdateCombo();
                // Only the synchronous part of UpdateCombo has run here, so the count covers the
                // cleared list plus the batch entry in PRO mode, not the pen enumeration.
                if (pensComboBox.Items.Count == 0)
                {
                    applyInfoLabel.Text = _localizationManager.GetString("ID_APLLY_INFO");
                }
            }));
        }

        /// <summary>
        /// Returns all supported pens
        /// </summary>
        /// <returns></returns>
        public static IPen[] GetAllSupportedPens()
        {
            List<IPen> allPens = new List<IPen>();
            foreach (IPen pen in PenManager.Instance.GetDockedPens())
            {
                if (IsPenSupported(pen))
                    allPens.Add(pen);
            }
            return allPens.ToArray();
        }

        /// <summary>
        /// A pen is supported only if it implements IPenEncryption and its MODEL property does not
        /// contain "Logitech", compared case-insensitively. An exception while reading the model is
        /// swallowed and leaves the result true.
        /// </summary>
        private static bool IsPenSupported(IPen pen)
        {
            bool isSupported = true;
            try
            {
                if (!(pen is IPenEncryption))
                {
                    isSupported = false;
                }
                else
                {
                    var model = (pen as IPenProperties).GetProperty(Evmetix.Live.PenAccess.Common.PropertyID.MODEL) as string;
                    if (model != null && model.IndexOf("Logitech", StringComparison.CurrentCultureIgnoreCase) >= 0)
                    {
                        isSupported = false;
                    }
                }
            }
            catch { }

            return isSupported;
        }

        /// <summary>
        /// Updates pen select combo (list of connected pens)
        /// </summary>
        private void UpdateCombo()
        {
            // The displayed text is remembered so the same pen or batch entry can be reselected
            // after the rebuild.
            string oldSelection = null;
            if (pensComboBox.Items.Count > 0)
            {
                oldSelection = pensComboBox.Text;
            }

            // The list is reset at once so the batch entry appears immediately while the supported
            // pens are gathered.
            pensComboBox.Items.Clear();
            if (_proMode)
            {
                pensComboBox.Items.Add(_localizationManager.GetString("ID_BATCH_MODE"));
            }
            // When the pen list is ready, the callback rebuilds the items from scratch, so entries
            // added in the meantime are discarded.
            pensComboBox.UpdateUIAsync(GetAllSupportedPens, (StubTask<IPen[]> res) =>
            {
                pensComboBox.Items.Clear();
                if (_proMode)
                {
                    pensComboBox.Items.Add(_localizationManager.GetString("ID_BATCH_MODE"));
                }
                foreach (IPen pen in res.Result)
                {
                    try
                    {
                        pensComboBox.Items.Add(pen);
                    }
                    catch (Exception)
                    {
                        //somehow pen disappeared from combobox
                    }
                }
                // Index 0 is the fallback, which is the batch entry in PRO mode. FindString then
                // reselects the first item whose text starts with the old selection, and each
                // selection change rebuilds the mode list.
                if (pensComboBox.Items.Count > 0)
                {
                    pensComboBox.SelectedIndex = 0;
                }
                if (oldSelection != null)
                {
                    int existingIndex = pensComboBox.FindString(oldSelection);
                    if (existingIndex != -1)
                    {
                        pensComboBox.SelectedIndex = existingIndex;
                    }
                }
            });
        }

        /// <summary>
        /// Handles form load event
        /// </summary>
        private void penKeyLoader_Load(object sender, EventArgs e)
        {
            //Initialising events
            _connectHandler = new PenConnectHandler(PenConnectedHandler);
            // The delegates are kept in fields so the same instances can be removed in
            // penKeyLoader_FormClosing.
            _disconnectHandler = new PenDisconnectHandler(PenDisconnectedHandler);
            PenManager.PenConnected += _connectHandler;
            PenManager.PenDisconnected += _disconnectHandler;
            UpdateCombo();
            applyInfoLabel.Text = _localizationManager.GetString("ID_APLLY_INFO");
            // The language handler is called directly to set every text and build the mode list
            // for the first time.
            localizationManager_ChangeLanguage();
        }

        /// <summary>
        /// Handles cancel button click - closes the form
        /// </summary>
        private void cancelButton_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Handles apply button click - applies changes
        /// </summary>
        private void applyButton_Click(object sender, EventArgs e)
        {
            try
            {
                applyInfoLabel.Text = _localizationManager.GetString("ID_APLLY_INFO");
                //Creating job with the specified mode
                ModeItem modeItem = (ModeItem)modeComboBox.SelectedItem;
                // A missing mode selection makes this throw, and the generic handler below reports
                // it as a failure.
                IModeImplementation modeImpl = ((ModeItem)modeComboBox.SelectedItem).ModeImplementation;
                // In PRO mode, index 0 is the batch entry rather than a pen.
                if (_proMode && pensComboBox.SelectedIndex == 0)
                { // batch mode
                    // This shows the modal batch dialog and returns only after that dialog has
                    // closed.
                    _certificateProcessor.Process(modeImpl);
                }
                else
                {
                    IPen pen = pensComboBox.SelectedItem as IPen;
                    if (pen != null)
                    {
                        _certificateProcessor.Process(pen, modeImpl);
                    }
                }
            }
            catch (PenException ex)
            {
                // A busy pen gets its own message and is not logged; other pen errors are logged.
                if (ex.ErrorCode == PEN_ERROR.PEN_BUSY)
                {
                    applyInfoLabel.Text = _localizationManager.GetString("ID_PEN_IS_BUSY");
                }
                else
                {
                    applyInfoLabel.Text = _localizationManager.GetString("IDS_STATUS_FAILED");
                    CommonLogging.FileLoggerImpl.Instance.error("Failed to process pen", ex);
                }
            }
            catch (Exception ex)
            {
                applyInfoLabel.Text = _localizationManager.GetString("IDS_STATUS_FAILED");
                CommonLogging.FileLoggerImpl.Instance.error("Failed to process pen", ex);
            }
        }

        /// <summary>
        /// Handles SelectedIndexChanged event - changes and renews form content according to the mode selected
        /// </summary>
        private void modeComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            ComboBox comboMode = sender as ComboBox;
            ModeItem modeItem = (ModeItem)comboMode.SelectedItem;
            // The previous mode's control is removed from the panel only; its shared
            // implementation keeps it for later reuse.
            panelControls.Controls.Clear();
            UserControl userControl = modeItem.ModeImplementation.GetControls();
            if (userControl != null)
            {
                this.SuspendLayout();
                panelControls.Controls.Add(userControl);
                // Height is the base plus the control height. For example, a 120-pixel control
                // gives base + 120, while CertificateRemove's 0x0 control returns the form to the
                // base height.
                this.Size = new System.Drawing.Size(Size.Width, _initialHeight) + new System.Drawing.Size(0, userControl.Size.Height);
                panelControls.Size = userControl.Size;
                this.ResumeLayout();
            }
            applyInfoLabel.Text = _localizationManager.GetString("ID_APLLY_INFO");
            infoLabel.Text = modeItem.ModeImplementation.GetModeInfo();
        }

        /// <summary>
        /// Handles FormClosing event - clears allocated resourses
        /// </summary>
        private void penKeyLoader_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The delegate instances stored at load are removed. The ChangeLanguage removal works
            // with a new delegate because delegate equality compares target and method.
            PenManager.PenConnected -= _connectHandler;
            PenManager.PenDisconnected -= _disconnectHandler;
            _localizationManager.ChangeLanguage -= new ChangeLanguageEvent(localizationManager_ChangeLanguage);
            panelControls.Controls.Clear();
            // Only implementations of modes currently in the list are cleared.
            foreach (ModeItem modeImpl in modeComboBox.Items)
            {
                modeImpl.ModeImplementation.Clear();
            }
        }

        private void penKeyLoader_FormClosed(object sender, FormClosedEventArgs e)
        {
        }

        private void pensComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            applyInfoLabel.Text = _localizationManager.GetString("ID_APLLY_INFO");
            // The available modes depend on the selected pen's connection type, so the mode list
            // is rebuilt.
            UpdateModeList();
        }
    }

    /// <summary>
    /// Implements batch-mode.
    /// </summary>
    public partial class CertificateProcessorForm : Form, IJobVisual
    {
        /// <summary>
        /// The caption prefix is built once per form instance, in the language current at
        /// construction.
        /// </summary>
        private readonly string _caption = string.Format("penKeyLoader, {0}: ", penDirectorApp.LocalizationManager.GetString("ID_BATCH_MODE"));

        private penKeyLoader _parent;
        private IModeImplementation _implementationToExecute;
        /// <summary>
        /// IDs of pens that succeeded during the current batch session, so a re-docked pen is not
        /// processed again.
        /// </summary>
        private List<string> _processedPens;
        /// <summary>
        /// Jobs queued and not yet reported complete; while it is non-zero, closing is refused and
        /// no new pen is started.
        /// </summary>
        private int jobsInProgress = 0;

        public CertificateProcessorForm(penKeyLoader penKeyLoaderForm)
        {
            InitializeComponent();
            _parent = penKeyLoaderForm;
            _processedPens = new List<string>();
            EvmetixBanner banner = new EvmetixBanner(this, (string)penDirectorSettings.Instance.GetProperty("PathToLogo"), Properties.Resources.Evmetix_penDirector_banner_408x36);
            banner.Apply();
        }

        /// <summary>
        /// Single-pen path: no dialog is shown, so JobStarted sees this form as not visible and
        /// forwards to the parent.
        /// </summary>
        public void Process(IPen pen, IModeImplementation impl)
        {
            if(!impl.CheckData())
            {
                return;
            }
            _implementationToExecute = impl;
            RunImpementation(pen);
        }

        public void Process(IModeImplementation impl)
        {
            if (!impl.CheckData())
            {
                return;
            }
            _implementationToExecute = impl;
            // Owner keeps the dialog above the parent; ShowDialog blocks until the batch session
            // ends.
            this.Owner = _parent;
            ShowDialog();
        }

        private void RunImpementation(IPen pen)
        {
            penDirectorJob[] jobs = _implementationToExecute.CreateJob(pen, this);
            // If the password-protection check fails, the created jobs are not queued and the
            // counter is left unchanged.
            if (UnlockPenDlg.CanProceedWithPasswordProtection(pen, false))
            {
                foreach (penDirectorJob job in jobs)
                {
                    JobRouter.Instance.EnqueueJob(job);
                }
                // The counter is set to the number of queued jobs, and each JobCompleted call
                // decrements it.
                jobsInProgress = jobs.Length;
                if (jobsInProgress > 0)
                {
                    buttonClose.Enabled = false;
                }
            }
        }

        #region IJobVisual Members

        public void JobStarted(string penSerial)
        {
            try
            {
                this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
                {
                    // Only forwarded when the dialog is not shown, which is the single-pen path;
                    // exceptions from marshalling are swallowed.
                    if (!this.Visible)
                    {
                        _parent.OnJobStarted();
                    }
                }
                ));
            }
            catch
            {
            }
        }

        public bool JobProgressing(int percents, object stateInfoObject)
        {
            // Progress reports never cancel a job.
            return true;
        }

        public InterupResult JobInterrupt(InterruptReason reason, object failingObject)
        {
            // Interruptions are never handled here.
            return InterupResult.NotApplicable;
        }

        public void JobCompleted(ITransaction transactionReport)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                try
                {
                    bool sucess = transactionReport.Common.Status == StatusType.SUCCESS;
                    // The parent is notified in both paths; during batch it is hidden, so only the
                    // mode's JobCompleted and the Apply button take effect.
                    _parent.OnJobFinished(sucess);
                    if (transactionReport.Common.Status == StatusType.SUCCESS)
                    {
                        _processedPens.Add(transactionReport.Common.PenId);
                    }
                    statusLabel.Text = sucess ? penDirectorApp.LocalizationManager.GetString("IDS_TITLE_SUCCESSFUL") : penDirectorApp.LocalizationManager.GetString("IDS_STATUS_FAILED");
                    labelUserPrompt.Text = penDirectorApp.LocalizationManager.GetString("ID_DOCK_OTHER_PEN");
                }
                catch { }
                finally
                {
                    // Running in finally, the decrement happens even if reading the report throws.
                    // It stops at zero, and the Close button returns once no jobs remain.
                    if (jobsInProgress > 0)
                    {
                        jobsInProgress--;
                    }
                    if(jobsInProgress == 0)
                    {
                        buttonClose.Enabled = true;
                    }
                }
            }
            ));
        }

        #endregion

        private void PenConnectedHandler(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                // Docking or undocking re-evaluates the pens and may start processing the next
                // one.
                UpdateStatusLabel();
            }));
        }

        private void PenDisconnectedHandler(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                UpdateStatusLabel();
            }));
        }

        private void UpdateStatusLabel()
        {
            // Status is cleared while the pen list is being gathered.
            statusLabel.Text = "";
            labelUserPrompt.UpdateUIAsync(penKeyLoader.GetAllSupportedPens, (StubTask<IPen[]> res) =>
            {
                List<IPen> allPens = new List<IPen>();
                foreach (IPen pen in res.Result)
                {
                    IPenConnection terminal = pen as IPenConnection;
                    // USB-connected pens are left out; pens that do not implement IPenConnection
                    // are kept.
                    if (null == terminal || terminal.GetConnection() != ConnectionType.USB)
                    {
                        allPens.Add(pen);
                    }
                }
                IPen[] penArray = allPens.ToArray();
                string text = penDirectorApp.LocalizationManager.GetString("ID_DOCK_ONE_PEN");
                try
                {
                    // With 0 pens the prompt asks to dock one, and with 2 or more it reports too
                    // many. With exactly 1 unprocessed pen it starts the job when idle, or only
                    // shows the processing text while another job runs; an already processed pen
                    // gets its own message.
                    if (penArray.Length > 1)
                    {
                        text = penDirectorApp.LocalizationManager.GetString("ID_TOO_MANY_PENS");
                    }
                    if (penArray.Length == 1)
                    {
                        string pensId = penArray[0].GetId();
                        if (!_processedPens.Contains(pensId))
                        {
                            if (jobsInProgress == 0)
                            {
                                RunImpementation(penArray[0]);
                            }
                            text = string.Format(penDirectorApp.LocalizationManager.GetString("ID_PROCESSING_PEN"), pensId);
                        }
                        else
                        {
                            text = penDirectorApp.LocalizationManager.GetString("ID_PEN_ALREADY_PROCESSED");
                        }
                    }
                }
                catch (Exception)
                {
                }
                finally
                {
                    // The prompt is set even when an exception interrupts the checks.
                    labelUserPrompt.Text = text;
                }
            });
        }

        private void CertificateProcessorForm_Load(object sender, EventArgs e)
        {
            // Each batch session starts with no processed pens.
            _processedPens.Clear();
            PenManager.PenConnected += new PenConnectHandler(PenConnectedHandler);
            PenManager.PenDisconnected += new PenDisconnectHandler(PenDisconnectedHandler);
            UpdateStatusLabel();
            // The parent stays hidden for the whole batch session and is shown again in
            // CertificateProcessorForm_FormClosing.
            _parent.Visible = false;
            Text = _caption + _implementationToExecute.GetModeString();
            Activate();
        }

        private void CertificateProcessorForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Any close, including the Close button that acts as CancelButton, is refused while
            // jobs are running.
            if (jobsInProgress != 0)
            {
                e.Cancel = true;
                return;
            }
            PenManager.PenConnected -= new PenConnectHandler(PenConnectedHandler);
            PenManager.PenDisconnected -= new PenDisconnectHandler(PenDisconnectedHandler);
            _processedPens.Clear();
            _implementationToExecute = null;
            _parent.Visible = true;
        }
    }
}
