/*
 * Runs as a hidden form that owns the tray icon and its context menu, and turns pen connect,
 * disconnect, notification and interactive-stroke events into tray updates and synchronization
 * runs. Handlers for pen events pass their work through InvokeOnOtherThreadIfRequired before
 * touching tray icons, menu items or the page sheet. A pen synchronization passes from
 * StartFullSynchronizationForPen or StartNoAskSynchronizationForPen to the ask step (a
 * confirmation window in Ask mode), then the unlock step (one tracked unlock dialog per pen
 * serial), then PenManager with a list of visualizers that blink the tray icon, freeze and refresh
 * the pen's page data and report the transaction. Timers drive a 15 second battery check, a 15
 * second Bluetooth check flag, a 300 ms sync blink and a five minute repost check. Tooltip text
 * and battery state are computed by at most one live thread each and applied by a result callback.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;
using System.Text;
using System.Drawing;
using System.Threading;
using CommonLogging;
using penDirector.Properties;
using penDirectorLogic;
using Evmetix.Live.PenAccess.Client;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Common;
using MelnoRel;
using PenManager = penDirectorLogic.PenManager;

namespace penDirector
{
    /// <summary>
    /// The form itself is not meant to be seen: the designer sets opacity 0 and no taskbar entry,
    /// and MainForm_VisibleChanged hides it again whenever its visibility changes.
    /// </summary>
    public class MainForm : Form
    {
        private LanguageManager  _localizationManager;
        private PagesSheet _pageSheet;
        private Icon _dockedIcon;
        private Icon _undockedIcon;
        private Icon _syncInProgressIcon;
        private Icon _failedIcon;
        /// <summary>
        /// Unlock dialogs keyed by pen serial, so a pen has at most one open unlock dialog. An
        /// entry stays until RemoveUnlockDialogFromTrackList drops it; while it stays,
        /// ActivateUnlockDialog finds it and no new dialog is built for that serial.
        /// </summary>
        private Dictionary<string, UnlockPenDlg> _currentUnlockDialogs;
        /// <summary>
        /// Starts true so the first battery pass includes Bluetooth-connected pens. The Bluetooth
        /// timer sets it every 15 s and the battery worker clears it after each pass, so in other
        /// passes Bluetooth-connected pens are skipped.
        /// </summary>
        private bool _timeToCheckBtPens = true;
        /// <summary>
        /// Records what the last balloon was about, so penDirectorSysTray_BalloonTipClicked knows
        /// which window to open; NONE and any other value open nothing.
        /// </summary>
        public enum SysTrayNotifyTypes
        {
            NONE,
            ERROR_PEN_CONNECTED,
            TRANSACTION
        }

        /// <summary>
        /// InitializeComponent must run first because every tray and menu member used below is
        /// created there. Timers are only built and wired here: Load starts the repost and
        /// Bluetooth timers, and UpdateBatterryCheck starts and stops the battery timer. Menu
        /// visibility comes from settings read once, so later settings changes do not show or hide
        /// items until the form is recreated.
        /// </summary>
        public MainForm()
        {
            this.InitializeComponent();

            _currentUnlockDialogs = new Dictionary<string, UnlockPenDlg>();

            _dockedIcon = Resources.dockedIcon;
            _undockedIcon = Resources.undockedIcon;
            _syncInProgressIcon = Resources.synchronizeIcon;
            _failedIcon = Resources.failIcon;

            _localizationManager = penDirectorApp.LocalizationManager;
            _localizationManager.ChangeLanguage += localizationManager_ChangeLanguage;

            _blinkTimer = new System.Windows.Forms.Timer();
            // 300 ms per blink step; _blinkTimer_Tick alternates between the sync icon and the
            // state icon, so one full cycle takes 600 ms.
            _blinkTimer.Interval = 300;
            _blinkTimer.Tick += _blinkTimer_Tick;

            this.penDirectorSysTray.BalloonTipClicked += penDirectorSysTray_BalloonTipClicked;
            this.penDirectorSysTray.BalloonTipClosed += penDirectorSysTray_BalloonTipClosed;

            _checkBatteryTimer = new System.Windows.Forms.Timer();
            // 15000 ms, that is a battery check every 15 seconds while at least one pen is docked.
            _checkBatteryTimer.Interval = 15000;
            _checkBatteryTimer.Tick += _checkBatteryTimer_Tick;

            _checkBtBatteryTimer = new System.Windows.Forms.Timer();
            _checkBtBatteryTimer.Interval = 15000;
            _checkBtBatteryTimer.Tick += _checkBtBatteryTimer_Tick;

            _automaticPostTimer = new System.Windows.Forms.Timer();
            // 300000 ms, that is a repost check every five minutes once Load has started the
            // timer.
            _automaticPostTimer.Interval = 300000;
            _automaticPostTimer.Tick += _automaticRepostTimer_Tick;

            _progressBarDialogDrv = new SynchroProgressDialogDriver(this);

            // Each setting is a Property converted to bool by an explicit cast.
            synchronizeToolStripMenuItem.Visible = (bool)penDirectorSettings.Instance.GetProperty("SyncNowEnabled");
            // Separators take the same value as the items they group, so hiding a group does not
            // leave a stray separator in the menu.
            pairPenToolStripMenuItem.Visible = toolStripSeparator2.Visible = bluetoothToolStripMenuItem.Visible =
                (bool)penDirectorSettings.Instance.GetProperty("BTPairingTabVisible");
            synchronizationMenuItem.Visible =
                (bool)penDirectorSettings.Instance.GetProperty("SyncTabVisible");
            toolStripSeparator3.Visible = penSettingsStripMenuItem.Visible =
                (bool)penDirectorSettings.Instance.GetProperty("PenSettingsTabVisible");
            toolStripSeparator4.Visible = penDispatcherMenuItem.Visible =
                (bool)penDirectorSettings.Instance.GetProperty("PenDataTransferTabVisible");
            generalToolStripMenuItem.Visible = true;
            helpToolStripMenuItem.Visible = (bool)penDirectorSettings.Instance.GetProperty("HelpEnabled");
            toolStripSeparator5.Visible = exitToolStripMenuItem.Visible =
                (bool)penDirectorSettings.Instance.GetProperty("ShutdownEnabled");

            // Interactive Strokes Events
            penDirectorApp.ISManager.PenStateChanged += OnInteractiveStrokesUpdated;
            penDirectorApp.ISManager.PenConnected += OnInteractivePenConnected;
            penDirectorApp.ISManager.PenDisconnected += OnInteractivePenDisconnected;
            penDirectorApp.ISManager.StartSynchronization += OnInteractivePenStartSynchronization;

            // Forced so the tooltip is built at once instead of waiting out the five second
            // throttle.
            UpdateSystrayText(true);

            helpCaller = new HelpHandler();

            // Created up front; GetRepostDialog builds a new one if DestroyRepostDialog has
            // dropped this reference.
            _RepostDlg = new RepostDialog();
        }

        /// <summary>
        /// Only raises the flag; Bluetooth-connected pens are read on the next CheckBatteryLevel
        /// pass, whether the battery timer or a pen event triggers it.
        /// </summary>
        private void _checkBtBatteryTimer_Tick(object sender, EventArgs e)
        {
            _timeToCheckBtPens = true;
        }

        public SysTrayNotifyTypes LastSysTrayNotifyType
        {
            get { return _lastSysTrayNotifyType;}
            set { _lastSysTrayNotifyType = value; }
        }

        public PagesSheet PageSheet { get { return _pageSheet; } }

        /// <summary>
        /// Unforced, so hovering refreshes the tooltip at most once per five seconds.
        /// </summary>
        private void penDirectorSysTray_MouseMove(object sender, MouseEventArgs e)
        {
            UpdateSystrayText(false);
        }

        /// <summary>
        /// Time of the last accepted UpdateSystrayText call; it starts at DateTime.MinValue, so the
        /// first unforced call passes the throttle.
        /// </summary>
        private DateTime _previousCheckTime;

        private System.Windows.Forms.Timer _blinkTimer;
        private System.Windows.Forms.Timer _checkBatteryTimer;
        private System.Windows.Forms.Timer _automaticPostTimer;
        private System.Windows.Forms.Timer _checkBtBatteryTimer;
        /// <summary>
        /// Threshold shown in the low-battery tooltip; CheckBatteryLevel compares it with the
        /// current setting so a changed threshold rewrites the tooltip even while the icon is
        /// already visible.
        /// </summary>
        private int _BatteryLevelShowed;
        #region Variables

       
        private HelpHandler helpCaller;
       

        #endregion

        internal SynchroProgressDialogDriver ProgressDlgDriver
        {
            get { return _progressBarDialogDrv; }
        }

        private SynchroProgressDialogDriver _progressBarDialogDrv;
        /// <summary>
        /// Held for GetRepostDialog; the automatic repost timer and other callers share this one
        /// instance until DestroyRepostDialog clears it.
        /// </summary>
        private RepostDialog _RepostDlg;
       
        
        private SysTrayNotifyTypes _lastSysTrayNotifyType;
        /// <summary>
        /// Pen from the last connect or malfunction event; a click on an ERROR_PEN_CONNECTED
        /// balloon opens the pen settings page on it.
        /// </summary>
        private IPen _lastPenConnected;
        /// <summary>
        /// Set from outside through the Transaction property; a click on a TRANSACTION balloon
        /// opens sync history for its id.
        /// </summary>
        private ITransaction _lastTransaction;

        #region SystrayProcessing

        /// <summary>
        /// Unforced calls within five seconds of the last accepted one are dropped: accepted at
        /// t=0, a call at t=3 s does nothing, a call at t=6 s proceeds. The timestamp is updated
        /// before the thread check, so a call refused because a build is still running also
        /// restarts the window, and a forced call made while a build runs is dropped too.
        /// </summary>
        public void UpdateSystrayText(bool force)
        {
            if (force || DateTime.Now > this._previousCheckTime.Add(new TimeSpan(0, 0, 5)))
            {
                this._previousCheckTime = DateTime.Now;
                if (_updateTrayIconThread != null && _updateTrayIconThread.IsAlive) return;

                // The first delegate builds the text; any exception yields null, and the callback
                // then leaves the tooltip unchanged.
                _updateTrayIconThread = Extensions.UpdateUIAsync<string>(() =>
                {
                    string tooltipText = null;
                    try
                    {
                        tooltipText = this.FormatTooltipText();
                    }
                    catch { }

                    return tooltipText;
                },
                    (res) =>
                {
                    string tooltipText = res.Result;
                    if (tooltipText != null)
                    {
                        try
                        {
                            // NotifyIcon.Text throws ArgumentException for text longer than 63
                            // characters. The fallback writes the full text through ExtendNotify;
                            // if that fails too, the text is cut to 60 characters plus "..." to
                            // fit the 63 limit.
                            this.penDirectorSysTray.Text = tooltipText;
                        }
                        catch (ArgumentException)
                        {
                            try
                            {
                                this.ExtendNotify(penDirectorSysTray, tooltipText);
                            }
                            catch (Exception)
                            {
                                this.penDirectorSysTray.Text = tooltipText.Substring(0, 60) + "...";
                            }
                        }
                    }
                }
                    );
            }
        }

        /// <summary>
        /// Produces one of four shapes: the locked-pen text for a single locked pen; battery,
        /// connection type and pen clock lines for a single unlocked pen; one "several pens" string
        /// for more than one docked pen; the application name when none is docked. Any exception
        /// inside the single-pen branch returns whatever lines were appended before it.
        /// </summary>
        private string FormatTooltipText()
        {
            // Clears cached culture data so the time and date strings below follow a regional
            // setting change made while the program runs.
            System.Threading.Thread.CurrentThread.CurrentCulture.ClearCachedData();
            StringBuilder sbFormat = new StringBuilder();
            if (this._localizationManager == null)
            {
                return sbFormat.ToString();
            }
            if (PenManager.Instance.IsAnyPenDocked())
            {
                if (PenManager.Instance.GetDockedPensCount() == 1)
                {
                    try
                    {
                        IPen[] dockPens = PenManager.Instance.GetDockedPens();
                        IPen pen = null;
                        if (dockPens != null && dockPens.Length > 0)
                        {
                            // If the count said one pen but the array is empty, pen stays null;
                            // GetBatteryStatus then throws, the battery line falls back to the
                            // not-available text and the type checks below are false.
                            pen = dockPens[0];
                        }
                        if (pen is IPenSecurity)
                        {
                            if ((pen as IPenSecurity).IsLocked())
                            {
                                sbFormat.Append(_localizationManager.GetString("IDS_PEN_LOCKED"));
                                return sbFormat.ToString();
                            }
                        }
                        try
                        {
                            // With a battery status of 80 this gives the localized battery label
                            // followed by " 80%".
                            sbFormat.AppendLine(String.Format("{0} {1}%",
                                this._localizationManager.GetString("IDS_BATTERY_STAT"),
                                pen.GetBatteryStatus()
                                ));
                        }
                        catch
                        {
                            sbFormat.AppendLine(String.Format("{0} {1}",
                                this._localizationManager.GetString("IDS_BATTERY_STAT"),
                                penDirectorApp.LocalizationManager.GetString("IDS_NA")
                                ));
                        }

                        if (pen is IPenConnection)
                        {
                            sbFormat.AppendLine(String.Format("{0}: {1}",
                                this._localizationManager.GetString("IDS_CONNECTION_TYPE"),
                                (pen as IPenConnection).GetConnection().ToString()
                                ));
                        }

                        if (pen is IPenProperties)
                        {
                            // The pen property is cast directly to DateTime and converted to local
                            // time, then written as long time followed by short date.
                            DateTime dateTime = (DateTime)(pen as IPenProperties).GetProperty(PropertyID.PID_TIME);
                            sbFormat.Append(String.Format("{0} {1} {2}{3}", this._localizationManager.GetString("IDS_CURRENT_PEN_TIME"),
                                            dateTime.ToLocalTime().ToLongTimeString(),
                                            dateTime.ToLocalTime().ToShortDateString(),
                                            Environment.NewLine));
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
                else
                {
                    sbFormat.Append(this._localizationManager.GetString("IDS_SEVERAL_PEN_CONNECTED"));
                }
            }
            else
            {
                sbFormat.Append(this._localizationManager.GetString("IDS_APP_NAME"));
            }

            return sbFormat.ToString();

        }
        

        /// <summary>
        /// Only the low-battery tooltip is rebuilt here, and only while that icon is shown; menu
        /// texts are refreshed on the next right-click and the main tooltip on its next update.
        /// </summary>
        private void localizationManager_ChangeLanguage()
        {
            if (this.LowBatteryIcon.Visible)
            {
                Property power = penDirectorSettings.Instance.GetProperty("BatteryAlert");
                // The BatteryAlert property cast to int is the threshold percentage placed into
                // the localized tip.
                string BatteryIconText =
                    String.Format(_localizationManager.GetString("IDS_BATTARY_LEVEL_TIP"), (int) power);

                ExtendNotify(LowBatteryIcon, BatteryIconText);
            }
        }

        /// <summary>
        /// Text of 128 characters or more is cut to 127, so a 200 character text keeps its first
        /// 127. The text is written into NotifyIcon's private text field, which skips the 63
        /// character check of the public setter. UpdateIcon(true) is invoked only when the private
        /// added flag says the icon is already in the tray; otherwise only the field is set.
        /// </summary>
        private void ExtendNotify(NotifyIcon icon, string text)
        {
            // Sets value larger than 64 characters that the system tray icon can handle.
            if (text.Length >= 128)
            {
                text = text.Substring(0, 127);
            }

            System.Type t = typeof(NotifyIcon);
            const BindingFlags Flags = BindingFlags.Instance | BindingFlags.NonPublic;
            if (t.GetField("text", Flags) == null || t.GetField("added", Flags) == null)
            {
                // Mono's NotifyIcon has neither field; its public setter takes up to 63 characters.
                icon.Text = text.Length > 63 ? text.Substring(0, 60) + "..." : text;
                return;
            }
            t.GetField("text", Flags).SetValue(icon, text);
            if ((bool)t.GetField("added", Flags).GetValue(icon))
            {
                t.GetMethod("UpdateIcon", Flags).Invoke(icon, new object[] { true });
            }
        }
        
        /// <summary>
        /// Lazily rebuilds the dialog after DestroyRepostDialog, so callers get the same instance
        /// until it is dropped.
        /// </summary>
        public RepostDialog GetRepostDialog()
        {
            if (this._RepostDlg == null)
            {
                this._RepostDlg = new RepostDialog();
            }
            return this._RepostDlg;
        }
        /// <summary>
        /// Only drops the reference; the dialog is neither closed nor disposed here, and the next
        /// GetRepostDialog builds a fresh one.
        /// </summary>
        public void DestroyRepostDialog()
        {
            this._RepostDlg = null;
        }
      
        /// <summary>
        /// A PagesSheet that was never made or has been closed and disposed is replaced by a new
        /// one. The tab is selected before showing so the window opens on the requested page; an
        /// already visible sheet only switches tab and takes focus.
        /// </summary>
        private void ShowMainform(Type pageType)
        {
            if (_pageSheet == null || _pageSheet.IsDisposed)
            {
                _pageSheet = new PagesSheet();
            }

            _pageSheet.SelectTab(pageType);

            if (!_pageSheet.Visible)
            {
                _pageSheet.Show();
            }
            else
            {
                _pageSheet.Focus();
            }
        }

        /// <summary>
        /// Applies localized texts to every menu item; called on right-click so the menu reflects
        /// the current language when it opens. Without a localization manager the designer texts
        /// stay.
        /// </summary>
        private void UpdateSystrayMenu()
        {
            if (this._localizationManager == null)
            {
                return;
            }
            exitToolStripMenuItem.Text = _localizationManager.GetString("ID_MAINMENU_SHUTDOWN");
            generalToolStripMenuItem.Text = _localizationManager.GetString("ID_MAINMENU_ABOUT");
            penSettingsStripMenuItem.Text = _localizationManager.GetString("ID_MAINMENU_PENSETTINGS");
            bluetoothToolStripMenuItem.Text = _localizationManager.GetString("ID_MAINMENU_PAIRED_DEV");
            synchronizationMenuItem.Text = _localizationManager.GetString("ID_MAINMENU_PCSETTINGS");
            penDispatcherMenuItem.Text = _localizationManager.GetString("ID_PEN_DATA_TRANSFER_TITLE");
            pairPenToolStripMenuItem.Text = _localizationManager.GetString("ID_MAINMENU_ADD_PEN");
            this.synchronizeToolStripMenuItem.Text = this._localizationManager.GetString("ID_MAINMENU_SYNCHRONIZE");
            this.transactionHistoryToolStripMenuItem.Text = this._localizationManager.GetString("IDS_TRANSACTION_HISTORY");
            helpToolStripMenuItem.Text = this._localizationManager.GetString("ID_MAINMENU_HELP");
         }

        /// <summary>
        /// Enabled when a docked sync pen is not corrupted or the interactive-strokes manager
        /// reports pending data.
        /// </summary>
        public void UpdateSyncNowMenuItem()
        {
            synchronizeToolStripMenuItem.Enabled = PenManager.Instance.IsAnyNonCorruptedSyncPenDocked() || penDirectorApp.ISManager.IsThereAnythingToSync();
        }

        /// <summary>
        /// With pens docked and the timer idle, the check runs at once and the timer starts,
        /// because the first tick comes only 15 s later. With no pen docked the alert icon is
        /// hidden and the timer stopped; a running timer or a hidden icon is left as it is.
        /// </summary>
        public void UpdateBatterryCheck()
        {
            if (PenManager.Instance.GetDockedPensCount() > 0)
            {
                if (!_checkBatteryTimer.Enabled)
                {
                    this.CheckBatteryLevel();
                    _checkBatteryTimer.Start();
                }
            }
            else
            {
                if (LowBatteryIcon.Visible)
                {
                    HideIconAlertBattery();
                }
                if (_checkBatteryTimer.Enabled)
                {
                    _checkBatteryTimer.Stop();
                }
            }
        }

        /// <summary>
        /// Setting this does not change LastSysTrayNotifyType; a balloon click opens sync history
        /// for this transaction only when that type is TRANSACTION.
        /// </summary>
        public ITransaction Transaction
        {
            get { return _lastTransaction; }
            set 
            { 
                _lastTransaction = value; 
            }
        }

        public void ShowSystrayBaloon(string title, string message, ToolTipIcon icon)
        {
            // 10000 ms is the requested display time of the balloon.
            this.penDirectorSysTray.ShowBalloonTip(10000, title, message, icon);
        }

        /// <summary>
        /// The failed icon stays until something calls UpdateSystrayIconStatus, such as a balloon
        /// click or close or a pen connect or disconnect.
        /// </summary>
        public void SetSystrayFailed()
        {
            this.penDirectorSysTray.Icon = this._failedIcon;
        }
        public void UpdateSystrayIconStatus()
        {
            // Shows the docked icon when either an interactive pen or a docked pen is present,
            // otherwise the undocked icon.
            penDirectorSysTray.Icon = penDirectorApp.ISManager.PensCount > 0 || PenManager.Instance.GetDockedPensCount() > 0 ? _dockedIcon : _undockedIcon;
        }

        // Interactive Strokes Event Handler
        void OnInteractiveStrokesUpdated(string penSerial)
        {
            // Interactive-strokes events are handled through InvokeOnOtherThreadIfRequired before
            // touching menu items and icons.
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            {
                    this.UpdateSyncNowMenuItem();
            });
        }

        void OnInteractivePenConnected(string penSerial, ISInfo penInfo, bool addedToList)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate 
            {
                    this.UpdateSystrayIconStatus();
            });
        }

        void OnInteractivePenDisconnected(string penSerial)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            {
                    this.UpdateSystrayIconStatus();
            });
        }
    
        //start sync 
        void OnInteractivePenStartSynchronization(string penSerial)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            {
                    // Each interactive synchronization gets its own visualizer, which blinks the
                    // tray icon during the job and reports the transaction at its end.
                    penDirectorApp.ISManager.SynchronizePen(new PenSynchronizationVisualizer(this), penSerial);
            });
        }

        /// <summary>
        /// Shows a warning balloon naming the pen id and records the pen and the notify type, so a
        /// click on the balloon opens the pen settings page on this pen.
        /// </summary>
        private void PenManager_MalfunctionedPenConnected(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            {
                    string title = penDirectorApp.LocalizationManager.GetString("IDS_STATUS_WARNING");
                    string pText = String.Format(penDirectorApp.LocalizationManager.GetString("ID_ERROR_PEN_WAS_CONNECTED"), pen.GetId());
                    ToolTipIcon icon = ToolTipIcon.Warning;

                    this._lastPenConnected = pen;
                    this.ShowSystrayBaloon(title, pText, icon);
                    this.LastSysTrayNotifyType = SysTrayNotifyTypes.ERROR_PEN_CONNECTED;
            });
        }


        /// <summary>
        /// Runs in this order: tray state, Sync Now menu state and battery timer first, then the
        /// optional pen clock adjustment, then the wake-up time, then automatic synchronization,
        /// and last the battery check and a forced tooltip rebuild. An exception after the
        /// connection type has been read, such as a pen without IPenProperties, is only logged, and
        /// automatic synchronization still follows.
        /// </summary>
        private void PenManager_PenConnected(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            {
                    this.UpdateSystrayIconStatus();
                    this.UpdateSyncNowMenuItem();
                    this.UpdateBatterryCheck();
                    // The pen clock is set on connect only when the SetTimeBeforeSync setting
                    // equals the Before value.
                    if ((int)penDirectorSettings.Instance.GetProperty("SetTimeBeforeSync") == (int)PenManager.SetTimeTypeEnum.Before)
                    {
                        PenManager.AdjustPenTime(pen);
                    }

                    // Automatic sync starts only when the connection was read (not EMPTY_CONNECTION,
                    // the value kept when the connection query throws before assigning).
                    ConnectionType typeConnection = ConnectionType.EMPTY_CONNECTION;
                    try
                    {
                        typeConnection = (pen as IPenConnection).GetConnection();
                        IPenSecurity penSecurity = pen as IPenSecurity;
                        IPenProperties penProperty = pen as IPenProperties;
                        if (penProperty.HasProperty(PropertyID.PID_WAKE_UP_TIME))
                        {
                            MelnoRel.Property property = penDirectorSettings.Instance.GetProperty("WakeUpTime");
                            if (property.Enabled)
                            {
                                int wakeUpTime = (int)property;
                                // Wake-up time is accepted from 60 to 86400 seconds, or 0: a
                                // setting of 30 is skipped, 3600 is written. It is written only to
                                // a pen that is not locked, and a failed write is ignored.
                                if ((wakeUpTime >= 60 && wakeUpTime <= 86400) || wakeUpTime == 0)
                                {
                                    try
                                    {
                                        if ((penProperty != null) && (penSecurity != null) && !penSecurity.IsLocked())
                                        {
                                            penProperty.SetProperty(PropertyID.PID_WAKE_UP_TIME, wakeUpTime);
                                        }
                                    }
                                    catch { }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        FileLoggerImpl.Instance.error("PenManager_PenConnected handler exception", ex);
                    }
                    
                    // Automatic sync happens unless SyncMode is Manually, and only in an active
                    // console session; it goes through the ask step, so Ask mode shows a
                    // confirmation window first.
                    if ((int)penDirectorSettings.Instance.GetProperty("SyncMode") != (int)SyncronizationTab.SyncronizationTypeEnum.Manually)
                    {
                        if (ConsoleSession.CurrentSession.Active)
                        {
                            if (typeConnection != ConnectionType.EMPTY_CONNECTION)
                            {
                                this.StartFullSynchronizationForPen((IPen) pen);
                            }
                        }
                        else
                        {
                            FileLoggerImpl.Instance.info(string.Format("Skipping automatic pen synchronization as session is not active"));
                        }
                    }
                    this.CheckBatteryLevel();
                    // Overwrites the pen stored by a malfunction event, so a later balloon click
                    // refers to the most recently connected pen.
                    this._lastPenConnected = pen;
                    this.UpdateSystrayText(true);
            });
        }

        /// <summary>
        /// UpdateBatterryCheck stops the battery timer and hides the alert once no pen is docked;
        /// CheckBatteryLevel then recomputes the alert for the pens that remain.
        /// </summary>
        void PenManager_PenDisconnected(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate
            {
                this.UpdateSystrayIconStatus();
                this.UpdateSyncNowMenuItem();
                this.UpdateBatterryCheck();
                this.CheckBatteryLevel();
                UpdateSystrayText(true);
            });
        }

        /// <summary>
        /// Interactive pens are synchronized first, then each docked pen without the ask step. Pens
        /// reporting an error state are skipped, and a pen whose error query throws is logged and
        /// skipped as well.
        /// </summary>
        public void StartSynchronizationForAllPens()
        {
            int cnt = penDirectorApp.ISManager.SynchronizeAll(new PenSynchronizationVisualizer(this));
            IPen[] pens = PenManager.Instance.GetDockedPens();
            foreach (IPen pen in pens)
            {
                try
                {
                    IErrorPen errPen = pen as IErrorPen;
                    //if the pen is corrupted dont ask for unlock
                    if ((errPen != null) && (errPen.GetError() != PEN_ERROR.PEN_ERR_NONE ))
                    {
                       continue;
                    }
                    this.StartNoAskSynchronizationForPen(pen);
                    ++cnt;
                }
                catch (Exception ex)
                {
                    FileLoggerImpl.Instance.error("Failed to get pen error state", ex);
                }
            }

        }

        #endregion

        /// <summary>
        /// In Ask mode a confirmation window is shown for the pen; any other mode goes straight to
        /// the unlock step. Errors are logged and the pen is not synchronized.
        /// </summary>
        public void SynchronizationRunAskProcedure(IPen pen)
        {
            try
            {
                if ((int)penDirectorSettings.Instance.GetProperty("SyncMode") == (int)SyncronizationTab.SyncronizationTypeEnum.Ask)
                {//confirm sync
                    SynchronizationMode _notify = new SynchronizationMode(pen);
                    _notify.Show();
                }
                else
                {// auto sync
                    this.SynchronizationRunUnlockProcedure(pen);
                }
            }
            catch (Exception ex)
            {
                FileLoggerImpl.Instance.error("Pen synchronization wasn't started because of error", ex);
            }
        }

        /// <summary>
        /// Removing a serial that is not tracked does nothing.
        /// </summary>
        public void RemoveUnlockDialogFromTrackList(string penSerial)
        {
            _currentUnlockDialogs.Remove(penSerial);
        }

        public void RegisterUnlockDialog(UnlockPenDlg dialog, string penSerial)
        {
            // The indexer replaces any dialog already tracked for the same serial.
            _currentUnlockDialogs[penSerial] = dialog;
        }

        /// <summary>
        /// Brings an open unlock dialog for the serial to the front and returns true; returns false
        /// when none is tracked, so the caller builds one.
        /// </summary>
        public bool ActivateUnlockDialog(string penSerial)
        {
            bool result = _currentUnlockDialogs.ContainsKey(penSerial);
            if (result)
            {
                _currentUnlockDialogs[penSerial].Activate();
            }

            return result;
        }

        /// <summary>
        /// A locked pen gets an unlock dialog with the sync reason, or its existing one is
        /// activated; a pen that is unlocked or has no security interface is synchronized at once.
        /// Errors are logged and stop the run.
        /// </summary>
        public void SynchronizationRunUnlockProcedure(IPen pen)
        {
            try
            {
                IPenSecurity penSecurity = pen as IPenSecurity;
                if ((penSecurity != null) && penSecurity.IsLocked())
                {
                    string penSerial = pen.GetId();
                    if (!ActivateUnlockDialog(penSerial))
                    {
                        UnlockPenDlg unlockDialog = new UnlockPenDlg(pen, true);
                        unlockDialog.UnlockReasonIdStr = "IDS_REASON_SYNC";
                        RegisterUnlockDialog(unlockDialog, penSerial);
                        unlockDialog.Show();
                    }
                }
                else
                {
                    this.RunSynchronizationForPen(pen);
                }
            }
            catch (Exception ex)
            {
                FileLoggerImpl.Instance.error("Pen synchronization wasn't started because of error", ex);
            }
        }

        /// <summary>
        /// The lock is checked again, so a pen still locked is skipped without any message. The job
        /// reports to three visualizers: the blinking and transaction report, the progress dialog
        /// driver and the page sheet freeze and refresh.
        /// </summary>
        public void RunSynchronizationForPen(IPen pen)
        {
            IPenSecurity penSecurity = pen as IPenSecurity;
            if ((penSecurity == null) || !penSecurity.IsLocked())
            {
                PenManager.Instance.SynchronizePen(pen, new JobVisualList(new PenSynchronizationVisualizer(this),
                    _progressBarDialogDrv, new PenUpdateUIAfterSyncVisualizer(pen, this)));
            }
        }

        /// <summary>
        /// Nothing happens when the page sheet has not been created.
        /// </summary>
        public void DisableDataChange(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate()
                {
                    if (this._pageSheet != null)
                    {
                        this._pageSheet.DisableDataChange(pen);
                    }
                }
                );
        }

        /// <summary>
        /// Nothing happens when the page sheet has not been created.
        /// </summary>
        public void UpdateDataAfterSync(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate()
            {
                if (this._pageSheet != null)
                {
                    this._pageSheet.UpdateDataAfterSync(pen);
                }
            }
                );
        }



        /// <summary>
        /// Only pens offering IPenStrokes are synchronized; other pens are ignored without a
        /// message.
        /// </summary>
        public void StartFullSynchronizationForPen(IPen pen)
        {
            if (pen is IPenStrokes)
            {
                this.SynchronizationRunAskProcedure(pen);
            }
        }

        /// <summary>
        /// Same IPenStrokes filter as StartFullSynchronizationForPen, but skips the ask step and
        /// goes straight to the unlock step.
        /// </summary>
        public void StartNoAskSynchronizationForPen(IPen pen)
        {
            if (pen is IPenStrokes)
            {
                this.SynchronizationRunUnlockProcedure(pen);
            }
        }


        /// <summary>
        /// Dispatches on the last notify type, which is not reset here, so later clicks use the
        /// same type until something sets another. The tray icon is refreshed afterwards in every
        /// case.
        /// </summary>
        private void penDirectorSysTray_BalloonTipClicked(object sender, EventArgs e)
        {
            switch (LastSysTrayNotifyType)
            {
                case SysTrayNotifyTypes.ERROR_PEN_CONNECTED:
                    if (_lastPenConnected != null)
                    {
                        // ShowMainform creates the page sheet if needed, so NotifyTab below has a
                        // sheet to use.
                        this.ShowMainform(typeof(PenSettingsTab));
                        this._pageSheet.NotifyTab(typeof(PenSettingsTab), new SheetPageNotifyArgs(SheetPageNotifyArgs.SheetPageEvent.SheetPageNotifyShowPen, _lastPenConnected));
                    }
                    break;
                case SysTrayNotifyTypes.TRANSACTION:
                    if (_lastTransaction != null)
                    {
                        GeneralTab.ShowSyncHistoryForm(_lastTransaction.id);
                    }
                    break;
                default:
                    break;
            }
            this.UpdateSystrayIconStatus();
        }

        private void penDirectorSysTray_BalloonTipClosed(object sender, EventArgs e)
        {
            this.UpdateSystrayIconStatus();
        }

        /// <summary>
        /// The failed icon matches neither branch, so while it is shown the blink leaves it in
        /// place.
        /// </summary>
        private void _blinkTimer_Tick(object sender, EventArgs e)
        {
            if ((this.penDirectorSysTray.Icon == this._dockedIcon) ||
                (this.penDirectorSysTray.Icon == this._undockedIcon))
            {
                // If any icon other than synch, show sync.
                this.penDirectorSysTray.Icon = this._syncInProgressIcon;
            }
            else if (this.penDirectorSysTray.Icon == this._syncInProgressIcon)
            {
                // If icon is sync, show one as appropriate for current state.
                this.UpdateSystrayIconStatus();
            }
        }

        private void _checkBatteryTimer_Tick(object sender, EventArgs e)
        {
            this.CheckBatteryLevel();
        }

        /// <summary>
        /// Returns before touching the UI when nothing is waiting. A visible dialog is only brought
        /// to the front; a hidden one that is already reposting is left alone; otherwise its items
        /// are reloaded and reposting starts.
        /// </summary>
        private void _automaticRepostTimer_Tick(object sender, EventArgs e)
        {
            if (!RepostDialog.IsAnythingToPost(FileLoggerImpl.Instance))
            {
                return;
            }
            this.InvokeOnOtherThreadIfRequired((Action)delegate
            {
                RepostDialog repostDlg = penDirectorApp.MainForm.GetRepostDialog();
                if (repostDlg.Visible)
                {
                    repostDlg.BringToFront();
                }
                else
                {
                    if (repostDlg.IsReposting())
                    {
                        //no need to start reposting procedure, it is already busy
                        return;
                    }
                    else
                    {
                        repostDlg.UpdateRepostItems();
                        repostDlg.StartReposting();

                    }
                }
            });
        }

        /// <summary>
        /// Forces the form hidden whenever its visibility changes, keeping only the tray icons
        /// visible.
        /// </summary>
        private void MainForm_VisibleChanged(object sender, EventArgs e)
        {
            this.Visible = false;
        }

        #region Menu handlers

        /// <summary>
        /// ShowBluetoothmanager click event.
        /// Callback when the link "ShowBluetoothmanager" is clicked.
        /// </summary>
        /// <param name="sender">The object that raised the event.</param>
        /// <param name="e">A<see cref="T:System.EventArgs"/> describing the event.</param>
        private void bluetoothToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            this.ShowMainform(typeof(BluetoothTab));
        }

        /// <summary>
        /// PenSettingsStripMenuItem click event.
        /// Callback when the link "PenSettingsStripMenuItem" is clicked.
        /// </summary>
        /// <param name="sender">The object that raised the event.</param>
        /// <param name="e">A<see cref="T:System.EventArgs"/> describing the event.</param>
        private void PenSettingsStripMenuItem_Click(object sender, System.EventArgs e)
        {
            this.ShowMainform(typeof(PenSettingsTab));
        }

        /// <summary>
        /// penDirectorSysTray click event.
        /// Callback when the link "penDirectorSysTray" is clicked.
        /// </summary>
        /// <param name="sender">The object that raised the event.</param>
        /// <param name="e">A<see cref="T:System.EventArgs"/> describing the event.</param>
        private void penDirectorSysTray_Click(object sender, EventArgs e)
        {
            // NotifyIcon raises Click with MouseEventArgs (Mono: EventArgs.Empty, the button unknown).
            // Menu texts are refreshed on right-click, just before the menu opens, so a language
            // change shows there.
            MouseEventArgs me = e as MouseEventArgs;
            if (me == null || me.Button == MouseButtons.Right)
            {
                this.UpdateSystrayMenu();
            }
        }

        /// <summary>
        /// exitToolStripMenuItem click event.
        /// Callback when the link "exitToolStripMenuItem" is clicked.
        /// </summary>
        /// <param name="sender">The object that raised the event.</param>
        /// <param name="e">A<see cref="T:System.EventArgs"/> describing the event.</param>
        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Close comes first so FormClosing stops threads and timers and unhooks handlers
            // before the message loop ends.
            this.Close();
            Application.Exit();
        }

        /// <summary>
        /// generalToolStripMenuItem click event.
        /// Callback when the link "generalToolStripMenuItem" is clicked.
        /// </summary>
        /// <param name="sender">The object that raised the event.</param>
        /// <param name="e">A<see cref="T:System.EventArgs"/> describing the event.</param>
        private void generalToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.ShowMainform(typeof(GeneralTab));
        }

        /// <summary>
        /// MainForm Load event.
        /// Callback when the form "MainForm" is Load.
        /// </summary>
        /// <param name="sender">The object that raised the event.</param>
        /// <param name="e">A<see cref="T:System.EventArgs"/> describing the event.</param>
        private void MainForm_Load(object sender, System.EventArgs e)
        {
            FileLoggerImpl.Instance.error(string.Format("Terminal session is active: {0}", ConsoleSession.CurrentSession.Active));
            // PenManager events are subscribed here rather than in the constructor, then the menu,
            // icon and battery state are set once for pens already docked.
            PenManager.PenConnected += this.PenManager_PenConnected;
            PenManager.PenDisconnected += this.PenManager_PenDisconnected;
            PenManager.PenNotification += this.PenManager_PenNotification;
            PenManager.MalfunctionedPenConnected += this.PenManager_MalfunctionedPenConnected;
            this.UpdateSyncNowMenuItem();
            this.UpdateSystrayIconStatus();
            this.UpdateBatterryCheck();
            // The first repost check happens five minutes after load.
            this._automaticPostTimer.Start();
            this._checkBtBatteryTimer.Start();
        }

        /// <summary>
        /// An ERROR_NOTIFY shows a message box with the data. A PEN_NOTIFY has spaces removed and
        /// is lowercased before the match, so {"PSend" : true} becomes {"psend":true} and matches;
        /// it then starts a sync without the ask step, only in an active console session.
        /// </summary>
        private void PenManager_PenNotification(IPen pen, NotifyType type, string data)
        {
            this.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate() 
            {
                if (type == NotifyType.ERROR_NOTIFY)
                {
                    MessageBox.Show(string.Format(this._localizationManager.GetString("IDS_UNSUPPORTED_PEN"), data));
                }
                else if (type == NotifyType.PEN_NOTIFY)
                {
                    string text = data.Replace(" ", "");
                    text = text.ToLower();
                    if (ConsoleSession.CurrentSession.Active && text.Contains("\"psend\":true"))
                    {
                        string penSerial = "N/A";
                        try
                        {
                            // The id is only for the log line, so a failure keeps "N/A" and the
                            // sync still starts.
                            penSerial = pen.GetId();
                        }
                        catch { }
                        FileLoggerImpl.Instance.info(string.Format("Send pidget notification received for pen with id {0}. Getting stroke file.", penSerial));
                        this.StartNoAskSynchronizationForPen(pen);
                    }
                }
            }
            );
        }

        /// <summary>
        /// synchronizationMenuItem click event.
        /// Callback when the link "synchronizationMenuItem" is clicked.
        /// </summary>
        /// <param name="sender">The object that raised the event.</param>
        /// <param name="e">A<see cref="T:System.EventArgs"/> describing the event.</param>
        private void synchronizationMenuItem_Click(object sender, System.EventArgs e)
        {
            this.ShowMainform(typeof(SyncronizationTab));
        }

        /// <summary>
        /// penDispatcherMenu click event.
        /// Callback when the link "penDispatcherMenu" is clicked.
        /// </summary>
        /// <param name="sender">The object that raised the event.</param>
        /// <param name="e">A<see cref="T:System.EventArgs"/> describing the event.</param>
        private void penDispatcherMenuItem_Click(object sender, System.EventArgs e)
        {
            this.ShowMainform(typeof(penDispatcherTab));
        }

        /// <summary>
        /// Same path as a left double-click on the tray icon.
        /// </summary>
        private void synchronizeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.StartSynchronizationForAllPens();
        }
        /// <summary>
        /// At most one battery worker and one tooltip worker run at a time; FormClosing aborts
        /// either if still alive.
        /// </summary>
        private System.Threading.Thread _checkBatteryLevelThread;
        private System.Threading.Thread _updateTrayIconThread;
        /// <summary>
        /// A disabled alert hides the icon and starts no worker. While a worker is alive a new call
        /// is dropped. The worker flags low battery at the first docked pen below the threshold,
        /// using strict less-than: with a threshold of 20, a pen at 15 is low and a pen at 20 is
        /// not.
        /// </summary>
        public void CheckBatteryLevel()
        {
            Property powerNotification = penDirectorSettings.Instance.GetProperty("BatteryAlert");
            if (!powerNotification.Enabled)
            {
                if (LowBatteryIcon.Visible)
                {
                    HideIconAlertBattery();
                }
                return;
            }
            if (_checkBatteryLevelThread != null && _checkBatteryLevelThread.IsAlive) return;

            this._checkBatteryLevelThread =
            this.UpdateUIAsync(() =>
            {
                bool isBatteryLow = false;
                foreach (var pen in PenManager.Instance.GetDockedPens())
                {
                    try
                    {
                        // Pens of the USB firmware type are not checked.
                        if (pen.GetPenType() == Evmetix.Live.PenAccess.Common.PenType.USB_FW_PEN_TYPE)
                            continue;
                        
                        // Locked pens are skipped only when their type is not one of the Bluetooth
                        // types; Bluetooth pens are read even when locked.
                        if (pen.GetPenType() != Evmetix.Live.PenAccess.Common.PenType.BLUETOOTH_PEN_TYPE &&
                            pen.GetPenType() != PenType.BLUETOOTH_COMPAT_PEN_TYPE)
                        {
                            var penSecurity = pen as IPenSecurity;
                            if ((penSecurity != null) && penSecurity.IsLocked())
                            {
                                continue;
                            }
                        }


                        // Bluetooth-connected pens are read only when the flag is set, that is
                        // after a Bluetooth timer tick or on the first pass.
                        if ((pen as IPenConnection).GetConnection() == ConnectionType.BLUETOOTH_CONNECTION && !_timeToCheckBtPens)
                        {
                            continue;
                        }

                        if (pen.GetBatteryStatus() < (int)powerNotification)
                        {
                            isBatteryLow = true;
                            break;
                        }
                    }
                    catch (Exception e)
                    {
                        // A failing pen is logged and the loop moves on to the next one.
                        FileLoggerImpl.Instance.error("Unexpected exception", e);
                    }
                }
                // Cleared even when the loop stopped early at a low pen, so Bluetooth pens wait
                // for the next Bluetooth tick.
                _timeToCheckBtPens = false;
                return isBatteryLow;
            },
            (res) =>
            {
                if (res.Result)
                {
                    // Rebuilds the alert when the threshold differs from the one shown or the icon
                    // is hidden; otherwise the visible alert is left untouched.
                    if (this._BatteryLevelShowed != (int) powerNotification || !LowBatteryIcon.Visible)
                    {
                        this.ShowIconAlertBattery((int) powerNotification);
                    }
                }
                else
                {
                    if (LowBatteryIcon.Visible)
                    {
                        this.HideIconAlertBattery();
                    }
                }
            }
            );
        }

        /// <summary>
        /// Remembers the threshold for the next comparison and sets the tip through ExtendNotify so
        /// localized text longer than 63 characters fits.
        /// </summary>
        private void ShowIconAlertBattery(int level)
        {
            _BatteryLevelShowed = level;
            string BatteryIconText = String.Format(_localizationManager.GetString("IDS_BATTARY_LEVEL_TIP"), level);
            this.ExtendNotify(this.LowBatteryIcon, BatteryIconText);
            this.LowBatteryIcon.Visible = true;
        }

        private void HideIconAlertBattery()
        {
            this.LowBatteryIcon.Visible = false;
        }

        /// <summary>
        /// Workers still running are aborted before handlers are removed, and the battery timer is
        /// stopped so no new check starts during shutdown.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (_checkBatteryLevelThread != null && _checkBatteryLevelThread.IsAlive)
            {
                _checkBatteryLevelThread.Abort();
            }
            _checkBatteryTimer.Stop();
            if (this._updateTrayIconThread != null && this._updateTrayIconThread.IsAlive)
            {
                this._updateTrayIconThread.Abort();
            }
            PenManager.PenConnected -= PenManager_PenConnected;
            PenManager.PenDisconnected -= PenManager_PenDisconnected;
            _localizationManager.ChangeLanguage -= localizationManager_ChangeLanguage;
            penDirectorApp.ISManager.PenStateChanged -= OnInteractiveStrokesUpdated;
            penDirectorApp.ISManager.PenConnected -= OnInteractivePenConnected;
            penDirectorApp.ISManager.PenDisconnected -= OnInteractivePenDisconnected;
            penDirectorApp.ISManager.StartSynchronization -= OnInteractivePenStartSynchronization;
            // The console session is disposed here, so its Active state is not read after the form
            // closes.
            ConsoleSession.CurrentSession.Dispose();
            // Mono: the tray icons are taken down here; a tray icon still shown when the program ends
            // is removed by its finalizer after the display has closed, which ends the process.
            this.penDirectorSysTray.Visible = false;
            this.LowBatteryIcon.Visible = false;
        }

        /// <summary>
        /// The running-scan flag lets only one pairing flow run at a time; a second click while it
        /// is set does nothing. The dialog is modal, so the Bluetooth tab is notified and the flag
        /// cleared only after pairing ends.
        /// </summary>
        private void pairPenToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (!BluetoothManager.Instance.IsRunningScan())
            {
                BluetoothManager.Instance.SetRunningScan(true);
                PairDeviceStart pairStart = new PairDeviceStart(null);
                pairStart.ShowDialog();
                if (this._pageSheet != null)
                {
                    this._pageSheet.NotifyTab(typeof(BluetoothTab), new SheetPageNotifyArgs(SheetPageNotifyArgs.SheetPageEvent.SheetPageNotify));
                }
                BluetoothManager.Instance.SetRunningScan(false);
            }
        }

        private void transactionHistoryToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Called without an id, unlike the balloon click, which opens history for one
            // transaction.
            GeneralTab.ShowSyncHistoryForm();
        }
        #endregion

        #region Setup sync transaction report visualization
        /// <summary>
        /// Tray-side visualizer for one synchronization job: blinks the icon while the job runs,
        /// answers licence interruptions with a key dialog and reports the finished transaction.
        /// </summary>
        private class PenSynchronizationVisualizer : IJobVisual
        {
            private MainForm _mainForm;
            public PenSynchronizationVisualizer(MainForm mainForm)
            {
                _mainForm = mainForm;
            }

            public void JobStarted(string penSerial)
            {
                _mainForm.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate()
                {
                    _mainForm._blinkTimer.Start();
                }
                );
            }

            public bool JobProgressing(int percents, object stateInfoObject)
            {
                // Progress is ignored and the answer is true for every value.
                return true;
            }

            /// <summary>
            /// Only NoLicense (a prolink key is needed) is handled; every other interruption is cancelled.
            /// </summary>
            public InterupResult JobInterrupt(InterruptReason reason, object failingObject)
            {
                InterupResult res = InterupResult.Cancel;
                if (reason == InterruptReason.NoLicense)
                {
                    IPen pen = failingObject as IPen;
                    // The progress dialog is hidden while the licence dialog is open and shown
                    // again only if it was visible before.
                    bool progressDlgVisible = false;
                    if (penDirectorApp.MainForm.ProgressDlgDriver != null)
                    {
                        progressDlgVisible = penDirectorApp.MainForm.ProgressDlgDriver.Visible;
                        if (progressDlgVisible)
                        {
                            penDirectorApp.MainForm.ProgressDlgDriver.Hide();
                        }
                    }
                    AddProlinkKeyDlg prolinkDlg = new AddProlinkKeyDlg(pen);
                    _mainForm.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate()
                    {
                        prolinkDlg.ShowDialog();
                        res = prolinkDlg.Result;
                    }
                    );
                    if (progressDlgVisible)
                    {
                        penDirectorApp.MainForm.ProgressDlgDriver.Show();
                    }
                }

                return res;
            }

            //signal that sync is complete
            public void JobCompleted(ITransaction transactionReport)
            {
                // Blinking stops before anything else so the icon refresh below is not undone by a
                // later tick. The notify setting is chosen by status: a failed job with
                // NotifyFailed not 1 skips the refresh, while a job that did not fail is refreshed
                // whatever NotifyAction holds.
                _mainForm.InvokeOnOtherThreadIfRequired((MethodInvoker)delegate()
                {
                    _mainForm._blinkTimer.Stop();
                    VisualizeTransactionReport(transactionReport);
                    string notifyProperty = (transactionReport.Common.Status == StatusType.FAILED)? "NotifyFailed" : "NotifyAction";
                    if (((int)penDirectorSettings.Instance.GetProperty(notifyProperty) == 1) || (transactionReport.Common.Status != StatusType.FAILED))
                    {
                        _mainForm.UpdateSystrayIconStatus();
                        _mainForm.UpdateSyncNowMenuItem();
                        _mainForm.UpdateBatterryCheck();
                    }
                }
                );
            }

            /// <summary>
            /// A NODATA report does not notify the pen settings tab, nor does any report while no
            /// page sheet exists; every report is passed to Feedback.
            /// </summary>
            private void VisualizeTransactionReport(ITransaction transactionReport)
            {
                if ((transactionReport.Common.Status != StatusType.NODATA) &&
                    (_mainForm._pageSheet != null))
                {
                    _mainForm._pageSheet.NotifyTab(
                        typeof(PenSettingsTab), new SheetPageNotifyArgs(SheetPageNotifyArgs.SheetPageEvent.SheetPageNotify, transactionReport.Common.PenId));
                }
                Feedback.Instance.ProcessTransaction(transactionReport);
            }
        }

        /// <summary>
        /// Blocks data changes on the page sheet for the pen while it syncs and refreshes them
        /// afterwards. It gives no answer to interruptions, so in the JobVisualList the answer of the
        /// visualizer that asks the user (the licence key dialog) stands.
        /// </summary>
        private class PenUpdateUIAfterSyncVisualizer : IJobVisual
        {
            private IPen _pen;
            private MainForm _mainForm;

            public PenUpdateUIAfterSyncVisualizer(IPen pen, MainForm mainForm)
            {
                _pen = pen;
                _mainForm = mainForm;
            }

            public void JobStarted(string syncObject)
            {
                _mainForm.DisableDataChange(_pen);
            }

            public bool JobProgressing(int progressPercentage, object stateInfoObject)
            {
                return true;
            }

            public void JobCompleted(ITransaction report)
            {
                _mainForm.UpdateDataAfterSync(_pen);
            }

            public InterupResult JobInterrupt(InterruptReason reason, object failingObject)
            {
                return InterupResult.NotApplicable;
            }
        }
        #endregion

        /// <summary>
        /// A left double-click, or one whose button cannot be read, synchronizes all pens.
        /// </summary>
        private void penDirectorSysTray_DoubleClick(object sender, EventArgs e)
        {
            MouseEventArgs me = e as MouseEventArgs;
            if (me == null || me.Button == MouseButtons.Left)
            {
                this.StartSynchronizationForAllPens();
            }
        }

        /// <summary>
        /// F1 help is gated by HelpEnabled; the menu path below has no check because its item is
        /// hidden when help is disabled.
        /// </summary>
        private void MainForm_HelpRequested(object sender, HelpEventArgs hlpevent)
        {
            if ((bool)penDirectorSettings.Instance.GetProperty("HelpEnabled"))
            {
                HelpHandler.ShowHelp(this);
            }
        }

        private void helpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            HelpHandler.ShowHelp(this);
        }

        private void penDirectorSysTray_MouseDoubleClick(object sender, MouseEventArgs e)
        {

        }

        /// <summary>
        /// The designer container owns both tray icons and the context menu, so disposing it
        /// removes them as well.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Builds the tray icon with its context menu in display order and a second, hidden
        /// low-battery icon. The English menu texts are placeholders that UpdateSystrayMenu
        /// replaces, and the form is set to opacity 0 with no taskbar entry.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.penDirectorSysTray = new System.Windows.Forms.NotifyIcon(this.components);
            this.sysTrayMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.synchronizeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.transactionHistoryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.pairPenToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.bluetoothToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.synchronizationMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.penSettingsStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.penDispatcherMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.generalToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.LowBatteryIcon = new System.Windows.Forms.NotifyIcon(this.components);
            this.sysTrayMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // penDirectorSysTray
            // 
            this.penDirectorSysTray.ContextMenuStrip = this.sysTrayMenu;
            this.penDirectorSysTray.Icon = ((System.Drawing.Icon)(resources.GetObject("penDirectorSysTray.Icon")));
            this.penDirectorSysTray.Text = "penDirector";
            this.penDirectorSysTray.Visible = true;
            this.penDirectorSysTray.Click += new System.EventHandler(this.penDirectorSysTray_Click);
            this.penDirectorSysTray.DoubleClick += new System.EventHandler(this.penDirectorSysTray_DoubleClick);
            this.penDirectorSysTray.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.penDirectorSysTray_MouseDoubleClick);
            this.penDirectorSysTray.MouseMove += new System.Windows.Forms.MouseEventHandler(this.penDirectorSysTray_MouseMove);
            // 
            // sysTrayMenu
            // 
            this.sysTrayMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.synchronizeToolStripMenuItem,
            this.transactionHistoryToolStripMenuItem,
            this.toolStripSeparator1,
            this.pairPenToolStripMenuItem,
            this.bluetoothToolStripMenuItem,
            this.toolStripSeparator2,
            this.synchronizationMenuItem,
            this.penSettingsStripMenuItem,
            this.toolStripSeparator3,
            this.penDispatcherMenuItem,
            this.toolStripSeparator4,
            this.generalToolStripMenuItem,
            this.helpToolStripMenuItem,
            this.toolStripSeparator5,
            this.exitToolStripMenuItem});
            this.sysTrayMenu.Name = "sysTrayMenu";
            this.sysTrayMenu.Size = new System.Drawing.Size(176, 254);
            // 
            // synchronizeToolStripMenuItem
            // 
            this.synchronizeToolStripMenuItem.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold);
            this.synchronizeToolStripMenuItem.Name = "synchronizeToolStripMenuItem";
            this.synchronizeToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.synchronizeToolStripMenuItem.Text = "Synchronize";
            this.synchronizeToolStripMenuItem.Click += new System.EventHandler(this.synchronizeToolStripMenuItem_Click);
            // 
            // transactionHistoryToolStripMenuItem
            // 
            this.transactionHistoryToolStripMenuItem.Name = "transactionHistoryToolStripMenuItem";
            this.transactionHistoryToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.transactionHistoryToolStripMenuItem.Text = "Transaction history";
            this.transactionHistoryToolStripMenuItem.Click += new System.EventHandler(this.transactionHistoryToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(172, 6);
            // 
            // pairPenToolStripMenuItem
            // 
            this.pairPenToolStripMenuItem.Name = "pairPenToolStripMenuItem";
            this.pairPenToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.pairPenToolStripMenuItem.Text = "Pair pen";
            this.pairPenToolStripMenuItem.Click += new System.EventHandler(this.pairPenToolStripMenuItem_Click);
            // 
            // bluetoothToolStripMenuItem
            // 
            this.bluetoothToolStripMenuItem.Name = "bluetoothToolStripMenuItem";
            this.bluetoothToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.bluetoothToolStripMenuItem.Text = "Bluetooth";
            this.bluetoothToolStripMenuItem.Click += new System.EventHandler(this.bluetoothToolStripMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(172, 6);
            // 
            // synchronizationMenuItem
            // 
            this.synchronizationMenuItem.Name = "synchronizationMenuItem";
            this.synchronizationMenuItem.Size = new System.Drawing.Size(175, 22);
            this.synchronizationMenuItem.Text = "Synchronization";
            this.synchronizationMenuItem.Click += new System.EventHandler(this.synchronizationMenuItem_Click);
            // 
            // penSettingsStripMenuItem
            // 
            this.penSettingsStripMenuItem.Name = "penSettingsStripMenuItem";
            this.penSettingsStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.penSettingsStripMenuItem.Text = "Pen settings";
            this.penSettingsStripMenuItem.Click += new System.EventHandler(this.PenSettingsStripMenuItem_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(172, 6);
            // 
            // penDispatcherMenuItem
            // 
            this.penDispatcherMenuItem.Name = "penDispatcherMenuItem";
            this.penDispatcherMenuItem.Size = new System.Drawing.Size(175, 22);
            this.penDispatcherMenuItem.Text = "penDispatcher";
            this.penDispatcherMenuItem.Click += new System.EventHandler(this.penDispatcherMenuItem_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(172, 6);
            // 
            // generalToolStripMenuItem
            // 
            this.generalToolStripMenuItem.Name = "generalToolStripMenuItem";
            this.generalToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.generalToolStripMenuItem.Text = "General";
            this.generalToolStripMenuItem.Click += new System.EventHandler(this.generalToolStripMenuItem_Click);
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.helpToolStripMenuItem.Text = "Help";
            this.helpToolStripMenuItem.Click += new System.EventHandler(this.helpToolStripMenuItem_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(172, 6);
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.exitToolStripMenuItem.Text = "Shutdown";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // LowBatteryIcon
            // 
            this.LowBatteryIcon.Icon = ((System.Drawing.Icon)(resources.GetObject("LowBatteryIcon.Icon")));
            this.LowBatteryIcon.Text = "LowBatteryIcon";
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(169, 101);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainForm";
            this.Opacity = 0D;
            this.ShowInTaskbar = false;
            this.Text = "Evmetix penDirector";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.VisibleChanged += new System.EventHandler(this.MainForm_VisibleChanged);
            this.HelpRequested += new System.Windows.Forms.HelpEventHandler(this.MainForm_HelpRequested);
            this.sysTrayMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Owns the NotifyIcons and the context menu created in InitializeComponent; Dispose
        /// releases them together.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.NotifyIcon penDirectorSysTray;
        private System.Windows.Forms.ContextMenuStrip sysTrayMenu;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem generalToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripMenuItem bluetoothToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem penSettingsStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem synchronizationMenuItem;
        private System.Windows.Forms.ToolStripMenuItem penDispatcherMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem synchronizeToolStripMenuItem;
        /// <summary>
        /// Second tray icon, visible only while CheckBatteryLevel finds a docked pen below the
        /// alert threshold.
        /// </summary>
        private System.Windows.Forms.NotifyIcon LowBatteryIcon;
        private System.Windows.Forms.ToolStripMenuItem pairPenToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem transactionHistoryToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;

    }
}
