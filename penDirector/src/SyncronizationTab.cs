/*
 * Shows the synchronization settings as a tab page: sync mode, the notice given after a successful
 * sync, and three checkbox options, all loaded from penDirectorSettings and written back there.
 * Each radio button carries its enum value in Tag, so the radio handlers read the user's choice
 * from the sender and compare it with the cached current value. The handlers raise a modified
 * flag, which ApplyData clears after saving. initAllProps fills the controls at construction and
 * on Cancel. The constructor also hooks pen connect, disconnect and pen-state events, each of
 * which recomputes whether the "synchronize now" button is enabled.
 */
using System;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Client;
using MelnoRel;
using penDirectorLogic;
using PenManager = penDirectorLogic.PenManager;

namespace penDirector
{
    /// <summary>
    /// Handling for synchronization settings.
    /// </summary>
    public class SyncronizationTab : UserControl, ISheetPage
    {
        // Sync mode choices for PenDirector.
        public enum SyncronizationTypeEnum
        {
            /// <summary>
            /// ApplyData stores these numbers as ints, and initSyncMode reads them back with
            /// Enum.Parse, which accepts either "2" or "Ask". A stored number outside 1–3 parses
            /// without error but matches no radio button in initSyncMode.
            /// </summary>
            Docked = 1,
            Ask = 2,
            Manually = 3,
        };

        // Notification type choices for PenDirector.
        public enum NotificationTypeEnum
        {
            /// <summary>
            /// Stored and parsed the same way as the sync mode; initAllProps falls back to NoNotify
            /// when the stored value cannot be parsed.
            /// </summary>
            NoNotify = 1,
            MsgNotify = 2,
            SndNotify = 3,
        };

        protected static readonly string DELETE_DATA_FROM_PEN_PROPERTY = "DeleteDataFromPen";

        protected static readonly string SET_PENCLOCK_PROPERTY = "SetPenClock";

        protected static readonly string NOTIFY_ACTION_PROPERTY = "NotifyAction";

        protected static readonly string SYNC_MODE_PROPERTY = "SyncMode";

        protected static readonly string ENABLED_SUFFIX = "Enabled";

        /// <summary>
        /// Composes the key "SyncModeEnabled", which initAllProps reads to enable or grey out the
        /// whole sync-mode group.
        /// </summary>
        protected static readonly string SYNC_MODE_PROP_ENABLED = SYNC_MODE_PROPERTY + ENABLED_SUFFIX;

        /// <summary>
        /// Composes "NotifyActionEnabled", which gates the notification group the same way.
        /// </summary>
        protected static readonly string NOTIFY_ACTION_ENABLED_PROPERTY = NOTIFY_ACTION_PROPERTY + ENABLED_SUFFIX;

        /// <summary>
        /// Captured once when the control is constructed; localizationManager_ChangeLanguage checks
        /// it for null before use.
        /// </summary>
        private LanguageManager _localizationManager = penDirectorApp.LocalizationManager;

        /// <summary>
        /// Set by the radio and checkbox handlers and cleared only by ApplyData; IsModified reports
        /// it to the owning sheet.
        /// </summary>
        private bool _isDataModified;
        private IPagesSheet _pagesOwner;

        /// <summary>
        /// These hold the exact delegate instances added to PenManager's events, so DestroyHandle
        /// can remove them.
        /// </summary>
        private PenConnectHandler onPenConnected;
        private PenDisconnectHandler onPenDisconnected;

        /// <summary>
        /// Cached selections. They are updated before the matching radio is checked, so the
        /// CheckedChanged handler sees no difference.
        /// </summary>
        private SyncronizationTypeEnum _currentSyncronizationType;
        private NotificationTypeEnum _currentNotificationType;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button syncNowBtn;
        private System.Windows.Forms.GroupBox syncronizationBox;
        private System.Windows.Forms.RadioButton onDemandRadio;
        private System.Windows.Forms.RadioButton askMeWhenDockedRadio;
        private System.Windows.Forms.RadioButton automaticWhenDockedRadio;
        private System.Windows.Forms.GroupBox notificationBox;
        private System.Windows.Forms.RadioButton playSoundRadio;
        private System.Windows.Forms.RadioButton showMessageRadio;
        private System.Windows.Forms.RadioButton noNotificationRadio;
        private System.Windows.Forms.CheckBox deleteDataChbx;
        private System.Windows.Forms.CheckBox setPenClockChbx;
        private System.Windows.Forms.CheckBox showProgressBatCheckBox;

        public SyncronizationTab()
        {
            InitializeComponent();

            // Tags must hold the enum values, because the radio handlers unbox sender.Tag straight
            // to the enum type.
            automaticWhenDockedRadio.Tag = SyncronizationTypeEnum.Docked;
            askMeWhenDockedRadio.Tag = SyncronizationTypeEnum.Ask;
            onDemandRadio.Tag = SyncronizationTypeEnum.Manually;

            noNotificationRadio.Tag = NotificationTypeEnum.NoNotify;
            showMessageRadio.Tag = NotificationTypeEnum.MsgNotify;
            playSoundRadio.Tag = NotificationTypeEnum.SndNotify;

            _localizationManager.ChangeLanguage += localizationManager_ChangeLanguage;
            // Called once right away, so the localized texts replace the designer's English
            // defaults before the page is shown.
            localizationManager_ChangeLanguage();

            // Each delegate is assigned to its field and subscribed in one expression;
            // DestroyHandle unsubscribes the same fields.
            PenManager.PenConnected += this.onPenConnected = new PenConnectHandler(this.PenConnectedHandler);
            PenManager.PenDisconnected += this.onPenDisconnected = new PenDisconnectHandler(this.PenDisconnectedHandler);

            this.UpdateButtonsState();

            // Runs after InitializeComponent has wired the CheckedChanged handlers. Checkbox
            // changes fired here are ignored because _pagesOwner is still null. The radio handlers
            // see no change because the current value is set before the radio is checked.
            this.initAllProps();

            // Unsubscribed in DestroyHandle together with the pen events.
            penDirectorApp.ISManager.PenStateChanged += this.OnInteractiveStrokesUpdated;            
        }

        private void localizationManager_ChangeLanguage()
        {
            if (_localizationManager != null)
            {
                automaticWhenDockedRadio.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_RADIO_DOCKED");
                askMeWhenDockedRadio.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_RADIO_ASK");
                onDemandRadio.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_RADIO_MANUALLY");
                deleteDataChbx.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_CHECK_DELETE_STROKES");                
                setPenClockChbx.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_CHECK_SET_PEN_CLOCK");
                showProgressBatCheckBox.Text = _localizationManager.GetString("IDS_SHOW_PROGRESS_BAR");
                noNotificationRadio.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_RADIO_NO_NOTIFICATION");
                showMessageRadio.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_RADIO_NOTIFY_MESSAGE");
                playSoundRadio.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_RADIO_NOTIFY_SOUND");
                syncNowBtn.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_SYNCHRONIZE");
                syncronizationBox.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_GROUP1");
                notificationBox.Text = _localizationManager.GetString("ID_SYNCHRONIZATION_GROUP2");
            }
        }

        /// <summary>
        /// All three event handlers ignore their argument and only recompute the button state
        /// through InvokeOnOtherThreadIfRequired.
        /// </summary>
        private void PenConnectedHandler(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                this.UpdateButtonsState();
            }));
        }

        private void PenDisconnectedHandler(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                this.UpdateButtonsState();
            }));
        }

        private void OnInteractiveStrokesUpdated(string penSerial)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                this.UpdateButtonsState();
            }));
        }

        private void UpdateButtonsState()
        {
            // Enabled only when the SyncNowEnabled setting is true and either a non-corrupted sync
            // pen is docked or ISManager reports pending data. For example, with the setting true,
            // no pen docked and nothing pending, the button stays disabled.
            syncNowBtn.Enabled = (bool)penDirectorSettings.Instance.GetProperty("SyncNowEnabled")
                && (PenManager.Instance.IsAnyNonCorruptedSyncPenDocked() || penDirectorApp.ISManager.IsThereAnythingToSync());
        }
        #region ISheetPage Members

        /// <summary>
        /// Gets the name of this layout to iterate thtough it.
        /// The returned name should be the name of a tab on the a tab control (Tag field).
        /// </summary>
        /// <returns>Name of the TabPage on the TabControl in which it will be added.</returns>
        public string GetName()
        {
            // The returned key has the same ID_ form as the keys passed to GetString elsewhere in
            // this class.
            return "ID_SYNCHRONIZATION_TITLE";
        }

        /// <summary>
        /// Receives user control that will be the "body" for the tab with the tag provided in GetName().
        /// </summary>
        /// <returns>User control to be placed on the parent TabControl.</returns>
        public UserControl GetLayoutControl()
        {
            return this;
        }

        public bool InitializeData(IPagesSheet pagesOwner)
        {
            // Until this is set, Chbx_CheckedChanged does nothing, and the radio handlers have no
            // owner to call.
            _pagesOwner = pagesOwner;

            return true;
        }

        public bool VerifyData()
        {
            return true;
        }

        public bool ApplyData()
        {
            // When the flag is set, all five values are written back, even if only one of them
            // changed. The flag is cleared either way.
            if (_isDataModified)
            {
                PropertyProvider provider = penDirectorSettings.Instance;
                provider.SetProperty(SYNC_MODE_PROPERTY, (int) _currentSyncronizationType);
                provider.SetProperty(NOTIFY_ACTION_PROPERTY, (int) _currentNotificationType);
                provider.SetProperty(SET_PENCLOCK_PROPERTY, setPenClockChbx.Checked);
                provider.SetProperty(DELETE_DATA_FROM_PEN_PROPERTY, deleteDataChbx.Checked);
                provider.SetProperty("ShowProgressBar", showProgressBatCheckBox.Checked);
            }
            _isDataModified = false;

            return true;
        }

        public void Cancel()
        {
            // Reloads every control from the stored settings, which drops unsaved choices; the
            // modified flag itself is not reset here.
            this.UpdateButtonsState();
            initAllProps();
        }

        /// <summary>
        /// Returns if the settings on this page are modified.
        /// </summary>
        public bool IsModified()
        {
            return _isDataModified;
        }

        /// <summary>
        /// Handles sheet page events.
        /// </summary>
        public object Notify(object sender, SheetPageNotifyArgs args)
        {
            if (args != null)
            {
                switch (args.Event)
                {
                    case SheetPageNotifyArgs.SheetPageEvent.SheetPageDestroy:
                        // Only the language subscription is removed here; the pen and pen-state
                        // subscriptions are removed in DestroyHandle.
                        _localizationManager.ChangeLanguage -= localizationManager_ChangeLanguage;
                        break;
                    case SheetPageNotifyArgs.SheetPageEvent.SheetPageNotify:
                        // UnRegister to prevent spurious changes
                        this.onDemandRadio.CheckedChanged -= SyncronizationRadio_Click;
                        this.askMeWhenDockedRadio.CheckedChanged -= SyncronizationRadio_Click;
                        this.automaticWhenDockedRadio.CheckedChanged -= SyncronizationRadio_Click;
                        
                        
                        // Re-reads only the sync mode from settings. The handlers are detached
                        // around it, so checking and unchecking radios here cannot raise the
                        // modified flag or call the owner.
                        initSyncMode();

                        // Register again
                        this.onDemandRadio.CheckedChanged += SyncronizationRadio_Click;
                        this.askMeWhenDockedRadio.CheckedChanged += SyncronizationRadio_Click;
                        this.automaticWhenDockedRadio.CheckedChanged += SyncronizationRadio_Click;
                        break;
                }
            }

            return null;
        }

        public void ActivePage(IPagesSheet pageSheet)
        {
        }

        #endregion

        
        #region Private Methods

        private void initAllProps()
        {
            PropertyProvider provider = penDirectorSettings.Instance;

            Property prop = provider.GetProperty(SYNC_MODE_PROP_ENABLED);
            // A missing enabled flag leaves the group enabled.
            syncronizationBox.Enabled = prop != null ? (bool)prop : true;
            
            initSyncMode();

            prop = provider.GetProperty(NOTIFY_ACTION_ENABLED_PROPERTY);
            notificationBox.Enabled = prop != null ? (bool)prop : true;

            prop = provider.GetProperty(NOTIFY_ACTION_PROPERTY);

            try
            {
                // A null prop throws inside the try. The catch logs the value as null and falls
                // back to NoNotify, so the page always ends up with a selection it can show.
                _currentNotificationType = (NotificationTypeEnum)Enum.Parse(typeof(NotificationTypeEnum), prop.Value);
            }
            catch (Exception ex)
            {
                provider.Logger.error("Bad property(" + (prop != null ? prop.Value : null) + ") retrieved for 'NotifyAction' setting.", ex);
                _currentNotificationType = NotificationTypeEnum.NoNotify;
            }

            RadioButton notificationRadioButton = null;
            switch (_currentNotificationType)
            {
                case NotificationTypeEnum.NoNotify:
                    notificationRadioButton = noNotificationRadio;
                    break;
                case NotificationTypeEnum.MsgNotify:
                    notificationRadioButton = showMessageRadio;
                    break;
                case NotificationTypeEnum.SndNotify:
                    notificationRadioButton = playSoundRadio;
                    break;
            }
            // The null check covers a parsed number with no matching radio; in that case no radio
            // is checked.
            if (notificationRadioButton != null)
            {
                notificationRadioButton.Checked = true;
            }

            prop = provider.GetProperty(SET_PENCLOCK_PROPERTY);
            // A missing clock or delete setting shows as unchecked.
            setPenClockChbx.Checked = prop != null ? (bool)prop : false;

            prop = provider.GetProperty(DELETE_DATA_FROM_PEN_PROPERTY);
            deleteDataChbx.Checked = prop != null ? (bool)prop : false;

            // Unlike the settings above, these four are cast without a null check, so they depend
            // on the settings always providing them.
            showProgressBatCheckBox.Checked = (bool)provider.GetProperty("ShowProgressBar");

            deleteDataChbx.Enabled = (bool)penDirectorSettings.Instance.GetProperty("DeleteDataFromPenEnabled");
            setPenClockChbx.Enabled = (bool)penDirectorSettings.Instance.GetProperty("SetPenClockEnabled");
            showProgressBatCheckBox.Enabled = (bool)penDirectorSettings.Instance.GetProperty("ShowProgressBarEnabled");
        }

        private void initSyncMode()
        {
            PropertyProvider provider = penDirectorSettings.Instance;
            Property prop = provider.GetProperty(SYNC_MODE_PROPERTY);

            try
            {
                // Same parse as for the notification type, but a null or unparsable value falls
                // back to Manually and is logged.
                _currentSyncronizationType = (SyncronizationTypeEnum)Enum.Parse(typeof(SyncronizationTypeEnum), prop.Value);
            }
            catch (Exception ex)
            {
                provider.Logger.error("Bad property(" + (prop != null ? prop.Value : null) + ") retrieved for 'SyncMode' setting.", ex);
                _currentSyncronizationType = SyncronizationTypeEnum.Manually;
            }

            RadioButton syncRadioButton = null;
            switch (_currentSyncronizationType)
            {
                case SyncronizationTypeEnum.Docked:
                    syncRadioButton = automaticWhenDockedRadio;
                    break;
                case SyncronizationTypeEnum.Ask:
                    syncRadioButton = askMeWhenDockedRadio;
                    break;
                case SyncronizationTypeEnum.Manually:
                    syncRadioButton = onDemandRadio;
                    break;
            }
            if (syncRadioButton != null)
            {
                syncRadioButton.Checked = true;
            }
        }

        #endregion

        /// <summary>
        /// Detaches from PenManager and ISManager when the window handle is destroyed, so those
        /// sources stop calling UpdateButtonsState on this control.
        /// </summary>
        protected override void DestroyHandle()
        {
            PenManager.PenConnected -= this.onPenConnected;
            PenManager.PenDisconnected -= this.onPenDisconnected;
            penDirectorApp.ISManager.PenStateChanged -= this.OnInteractiveStrokesUpdated;
            
            base.DestroyHandle();
        }

        #region Event handlers (called by GUI classes)
        private void SyncronizationRadio_Click(object sender, EventArgs e)
        {
            // CheckedChanged fires for a radio being unchecked as well as for one being checked,
            // so the sender's Tag is compared with the cached value before anything is recorded.
            SyncronizationTypeEnum selected = (SyncronizationTypeEnum)((RadioButton)sender).Tag;

            // The flag is assigned, not combined with its earlier value, so the result of this
            // comparison replaces any earlier modified state.
            _isDataModified = _currentSyncronizationType != selected;
            _currentSyncronizationType = selected;

            if (_isDataModified)
            {
                // Requires InitializeData to have supplied the owner before the user changes a
                // radio; there is no null guard here.
                _pagesOwner.SetModified();
            }
        }

        private void NotificationRadio_Click(object sender, EventArgs e)
        {
            NotificationTypeEnum selected = (NotificationTypeEnum)((RadioButton)sender).Tag;

            _isDataModified = _currentNotificationType != selected;
            _currentNotificationType = selected;

            if (_isDataModified)
            {
                _pagesOwner.SetModified();
            }
        }

        private void Chbx_CheckedChanged(object sender, EventArgs e)
        {
            // The guard skips checkbox changes made before InitializeData, such as those during
            // construction.
            if (_pagesOwner != null)
            {
                _pagesOwner.SetModified();
                _isDataModified = true;
            }
        }

        private void syncNowBtn_Click(object sender, EventArgs e)
        {
            // Starts synchronization for all pens through the main form; this page changes no
            // state of its own.
            penDirectorApp.MainForm.StartSynchronizationForAllPens();
        }
        #endregion

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components is only disposed when disposing is true and it has been created.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// The designer texts below are replaced by localizationManager_ChangeLanguage, and the
        /// radio Tags are assigned in the constructor after this runs.
        /// </summary>
        private void InitializeComponent()
        {
            this.syncNowBtn = new System.Windows.Forms.Button();
            this.syncronizationBox = new System.Windows.Forms.GroupBox();
            this.onDemandRadio = new System.Windows.Forms.RadioButton();
            this.askMeWhenDockedRadio = new System.Windows.Forms.RadioButton();
            this.automaticWhenDockedRadio = new System.Windows.Forms.RadioButton();
            this.notificationBox = new System.Windows.Forms.GroupBox();
            this.playSoundRadio = new System.Windows.Forms.RadioButton();
            this.showMessageRadio = new System.Windows.Forms.RadioButton();
            this.noNotificationRadio = new System.Windows.Forms.RadioButton();
            this.deleteDataChbx = new System.Windows.Forms.CheckBox();
            this.setPenClockChbx = new System.Windows.Forms.CheckBox();
            this.showProgressBatCheckBox = new System.Windows.Forms.CheckBox();
            this.syncronizationBox.SuspendLayout();
            this.notificationBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // syncNowBtn
            // 
            this.syncNowBtn.Location = new System.Drawing.Point(237, 17);
            this.syncNowBtn.Name = "syncNowBtn";
            this.syncNowBtn.Size = new System.Drawing.Size(134, 23);
            this.syncNowBtn.TabIndex = 0;
            this.syncNowBtn.Text = "Synchronize now";
            this.syncNowBtn.UseVisualStyleBackColor = true;
            this.syncNowBtn.Click += new System.EventHandler(this.syncNowBtn_Click);
            // 
            // syncronizationBox
            // 
            this.syncronizationBox.Controls.Add(this.onDemandRadio);
            this.syncronizationBox.Controls.Add(this.askMeWhenDockedRadio);
            this.syncronizationBox.Controls.Add(this.automaticWhenDockedRadio);
            this.syncronizationBox.Location = new System.Drawing.Point(19, 46);
            this.syncronizationBox.Name = "syncronizationBox";
            this.syncronizationBox.Size = new System.Drawing.Size(352, 96);
            this.syncronizationBox.TabIndex = 1;
            this.syncronizationBox.TabStop = false;
            this.syncronizationBox.Text = "Synchronization";
            // 
            // onDemandRadio
            // 
            this.onDemandRadio.AutoSize = true;
            this.onDemandRadio.Location = new System.Drawing.Point(7, 68);
            this.onDemandRadio.Name = "onDemandRadio";
            this.onDemandRadio.Size = new System.Drawing.Size(80, 17);
            this.onDemandRadio.TabIndex = 2;
            this.onDemandRadio.TabStop = true;
            this.onDemandRadio.Text = "On demand";
            this.onDemandRadio.UseVisualStyleBackColor = true;
            this.onDemandRadio.CheckedChanged += new System.EventHandler(this.SyncronizationRadio_Click);
            // 
            // askMeWhenDockedRadio
            // 
            this.askMeWhenDockedRadio.AutoSize = true;
            this.askMeWhenDockedRadio.Location = new System.Drawing.Point(7, 44);
            this.askMeWhenDockedRadio.Name = "askMeWhenDockedRadio";
            this.askMeWhenDockedRadio.Size = new System.Drawing.Size(128, 17);
            this.askMeWhenDockedRadio.TabIndex = 1;
            this.askMeWhenDockedRadio.TabStop = true;
            this.askMeWhenDockedRadio.Text = "Ask me when docked";
            this.askMeWhenDockedRadio.UseVisualStyleBackColor = true;
            this.askMeWhenDockedRadio.CheckedChanged += new System.EventHandler(this.SyncronizationRadio_Click);
            // 
            // automaticWhenDockedRadio
            // 
            this.automaticWhenDockedRadio.AutoSize = true;
            this.automaticWhenDockedRadio.Location = new System.Drawing.Point(7, 20);
            this.automaticWhenDockedRadio.Name = "automaticWhenDockedRadio";
            this.automaticWhenDockedRadio.Size = new System.Drawing.Size(146, 17);
            this.automaticWhenDockedRadio.TabIndex = 0;
            this.automaticWhenDockedRadio.TabStop = true;
            this.automaticWhenDockedRadio.Text = "Automatick when docked";
            this.automaticWhenDockedRadio.UseVisualStyleBackColor = true;
            this.automaticWhenDockedRadio.CheckedChanged += new System.EventHandler(this.SyncronizationRadio_Click);
            // 
            // notificationBox
            // 
            this.notificationBox.Controls.Add(this.playSoundRadio);
            this.notificationBox.Controls.Add(this.showMessageRadio);
            this.notificationBox.Controls.Add(this.noNotificationRadio);
            this.notificationBox.Location = new System.Drawing.Point(19, 152);
            this.notificationBox.Name = "notificationBox";
            this.notificationBox.Size = new System.Drawing.Size(352, 96);
            this.notificationBox.TabIndex = 2;
            this.notificationBox.TabStop = false;
            this.notificationBox.Text = "Notification after successful synchronization";
            // 
            // playSoundRadio
            // 
            this.playSoundRadio.AutoSize = true;
            this.playSoundRadio.Location = new System.Drawing.Point(7, 67);
            this.playSoundRadio.Name = "playSoundRadio";
            this.playSoundRadio.Size = new System.Drawing.Size(77, 17);
            this.playSoundRadio.TabIndex = 2;
            this.playSoundRadio.TabStop = true;
            this.playSoundRadio.Text = "Play sound";
            this.playSoundRadio.UseVisualStyleBackColor = true;
            this.playSoundRadio.CheckedChanged += new System.EventHandler(this.NotificationRadio_Click);
            // 
            // showMessageRadio
            // 
            this.showMessageRadio.AutoSize = true;
            this.showMessageRadio.Location = new System.Drawing.Point(7, 43);
            this.showMessageRadio.Name = "showMessageRadio";
            this.showMessageRadio.Size = new System.Drawing.Size(97, 17);
            this.showMessageRadio.TabIndex = 1;
            this.showMessageRadio.TabStop = true;
            this.showMessageRadio.Text = "Show message";
            this.showMessageRadio.UseVisualStyleBackColor = true;
            this.showMessageRadio.CheckedChanged += new System.EventHandler(this.NotificationRadio_Click);
            // 
            // noNotificationRadio
            // 
            this.noNotificationRadio.AutoSize = true;
            this.noNotificationRadio.Location = new System.Drawing.Point(7, 19);
            this.noNotificationRadio.Name = "noNotificationRadio";
            this.noNotificationRadio.Size = new System.Drawing.Size(93, 17);
            this.noNotificationRadio.TabIndex = 0;
            this.noNotificationRadio.TabStop = true;
            this.noNotificationRadio.Text = "No notification";
            this.noNotificationRadio.UseVisualStyleBackColor = true;
            this.noNotificationRadio.CheckedChanged += new System.EventHandler(this.NotificationRadio_Click);
            // 
            // deleteDataChbx
            // 
            this.deleteDataChbx.AutoSize = true;
            this.deleteDataChbx.Location = new System.Drawing.Point(26, 259);
            this.deleteDataChbx.Name = "deleteDataChbx";
            this.deleteDataChbx.Size = new System.Drawing.Size(266, 17);
            this.deleteDataChbx.TabIndex = 3;
            this.deleteDataChbx.Text = "Delete data in pen after successful synchronization";
            this.deleteDataChbx.UseVisualStyleBackColor = true;
            this.deleteDataChbx.CheckedChanged += new System.EventHandler(this.Chbx_CheckedChanged);
            // 
            // setPenClockChbx
            // 
            this.setPenClockChbx.AutoSize = true;
            this.setPenClockChbx.Location = new System.Drawing.Point(26, 283);
            this.setPenClockChbx.Name = "setPenClockChbx";
            this.setPenClockChbx.Size = new System.Drawing.Size(211, 17);
            this.setPenClockChbx.TabIndex = 4;
            this.setPenClockChbx.Text = "Set pen clock each time pen is docked";
            this.setPenClockChbx.UseVisualStyleBackColor = true;
            this.setPenClockChbx.CheckedChanged += new System.EventHandler(this.Chbx_CheckedChanged);
            // 
            // showProgressBatCheckBox
            // 
            this.showProgressBatCheckBox.AutoSize = true;
            this.showProgressBatCheckBox.Location = new System.Drawing.Point(26, 306);
            this.showProgressBatCheckBox.Name = "showProgressBatCheckBox";
            this.showProgressBatCheckBox.Size = new System.Drawing.Size(225, 17);
            this.showProgressBatCheckBox.TabIndex = 5;
            this.showProgressBatCheckBox.Text = "Show progress bar for usb synchronization";
            this.showProgressBatCheckBox.UseVisualStyleBackColor = true;
            this.showProgressBatCheckBox.CheckedChanged += new System.EventHandler(this.Chbx_CheckedChanged);
            // 
            // SyncronizationTab
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.showProgressBatCheckBox);
            this.Controls.Add(this.setPenClockChbx);
            this.Controls.Add(this.deleteDataChbx);
            this.Controls.Add(this.notificationBox);
            this.Controls.Add(this.syncronizationBox);
            this.Controls.Add(this.syncNowBtn);
            this.Name = "SyncronizationTab";
            this.Size = new System.Drawing.Size(394, 500);
            this.syncronizationBox.ResumeLayout(false);
            this.syncronizationBox.PerformLayout();
            this.notificationBox.ResumeLayout(false);
            this.notificationBox.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
