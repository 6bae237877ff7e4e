/*
 * Implements a Windows Forms settings page for one connected pen. It shows battery, memory, clock,
 * Bluetooth, connection, left-hand, owner name, password and license state, and writes edits back
 * to the pen. The outer control owns the widgets, the localized labels and the enable/disable
 * rules. The nested LivePen2Info holds the pen and does all pen I/O: each refresh or action passes
 * a work delegate and a completion delegate to UpdateUIAsync. The work delegate reads the pen into
 * the inherited _UIValues, and the completion delegate copies those values into the widgets with
 * UpdateUIValues. BindUserControls must run before edits are tracked, because the modify handlers
 * attach only while a pages owner is set. A language change unbinds the info object, relabels the
 * page and rebinds it.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using CommonLogging;
using penDirector;
using penDirectorLogic;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;

namespace penDirector
{
    /// <summary>
    /// Describes live pen settings layout
    /// </summary>
    public class LivePen2SettingsCtrl : UserControl, IPenSettingsLayout
    {
		/// <summary>
		/// Spinner shown while a refresh is running; the constructor attaches it to the pen status
		/// group box, and UpdateInfo shows it and hides it in the completion's finally block.
		/// </summary>
		private LoadingAnimationControl loadingAnimationControl = new LoadingAnimationControl();

        /// <summary>
        /// Application-wide localization manager; every label text comes from it, and its
        /// ChangeLanguage event re-runs localizationManager_ChangeLanguage.
        /// </summary>
        private LanguageManager _localizationManager;
        /// <summary>
        /// Info object currently bound to this control, set and cleared through PenInfo; the
        /// language handler unbinds and rebinds it around relabeling so its handlers are detached
        /// while labels and the battery combo are rebuilt.
        /// </summary>
        private PenSettingsInfo _penSettingInfo;
        /// <summary>
        /// Backing value for PasswordSet; it decides whether the password button reads as set or
        /// change.
        /// </summary>
        private bool _passwordIsSet = false;
        /// <summary>
        /// Last value given to SetConnectionTypeText, kept so the label can be re-localized after a
        /// language change without asking the pen again.
        /// </summary>
        private ConnetionTypeInternal _cachedConnectionType;

		/// <summary>
		/// Description constructor
		/// </summary>
		public LivePen2SettingsCtrl()
        {
            try
            {
                InitializeComponent();
                _localizationManager = penDirectorApp.LocalizationManager;
                // Subscribes before the first call below, so later language switches relabel the
                // control the same way the initial call does.
                _localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
                // Applies the current language at once; this also fills the battery notification
                // combo, which UpdateComboNotificationPower later searches.
                localizationManager_ChangeLanguage();
                loadingAnimationControl.createLoadingAnimationControl(grbPenStatus);
            }
            catch (LanguageException ex)
            {
                // Only localization failures are caught and shown in a message box; any other
                // exception leaves the constructor.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Per-pen settings model bound to one LivePen2SettingsCtrl. Reads from the pen go through
        /// the work delegates into _UIValues, and UpdateUIValues pushes those values into the
        /// control's widgets.
        /// </summary>
        public class LivePen2Info : PafPenSettingsInfo
        {
            /// <summary>
            /// Set by SetPageModified on the first user edit and cleared after each refresh, save
            /// and bind, so IsModified reports only edits made since then.
            /// </summary>
            private bool _isModified;
            private IPen _pen;

			/// <summary>
			/// Control that every update writes into; UpdateInfo returns at once when it is null.
			/// </summary>
			private LivePen2SettingsCtrl _bindedUserCtrl;
            /// <summary>
            /// Last password state read by UpdatePasswordInfo; btnChangePassword_Click uses it to
            /// choose between the change dialog and the set dialog.
            /// </summary>
            private bool _isPasswordSet;
            /// <summary>
            /// Page sheet given to BindUserControls and cleared by UnbindUserControls; the modify
            /// handlers are attached or detached only while it is non-null.
            /// </summary>
            private IPagesSheet _pagesOwner;
            /// <summary>
            /// Password dialog currently open from btnChangePassword_Click, or null; UpdateInfo and
            /// DisableDataChange forward enable and disable calls to it.
            /// </summary>
            private PasswordBaseDlg _passwordDialog;
            /// <summary>
            /// Pen id cached by GetPenSerial; it stays empty until that call succeeds, and local
            /// stroke lookups use whatever value it holds as their key.
            /// </summary>
            private string _cachedSerial = "";

            /// <summary>
            /// Descr constructor
            /// </summary>
            public LivePen2Info(IPen pen, LivePen2SettingsCtrl userCtrl, PenSettingsTab settingsTab)
                : base(settingsTab, pen)
            {
                _bindedUserCtrl = userCtrl;
                _pen = pen;
                GetPenTitleAsync(pen);
            }

            /// <summary>
            /// Reports whether new info differs; this pen never reports a change
            /// </summary>
            /// <param name="newInfo"></param>
            /// <returns>Always false</returns>

            public override bool InfoChanged(Object newInfo)
            {
                return false;
            }

            /// <summary>
            /// Update info on account of device changes
            /// </summary>
            public override void UpdateInfo()
            {
                // Without a bound control there is nothing to clear or fill, so the refresh is
                // skipped.
                if (_bindedUserCtrl == null) return;

                // Blanks and disables the widgets first so old values are not shown during the
                // read; the modified flag is reset after this because ClearValues raises the
                // change events that SetPageModified listens to.
                _bindedUserCtrl.ClearValues();
                _isModified = false;
                if (_pagesOwner != null)
                {
                   _pagesOwner.SetNotModified();
                }

                // A refresh still running from an earlier call is aborted and its spinner hidden,
                // so only the new refresh fills _UIValues and drives the spinner.
                if (_currentRunningThread != null && _currentRunningThread.IsAlive)
                {
                    _currentRunningThread.Abort();
                    _bindedUserCtrl.HideLoadingAnimation();
                }

                _bindedUserCtrl.ShowLoadingAnimation();

                // The returned handle is kept so the next UpdateInfo call can test it with IsAlive
                // and abort it.
                _currentRunningThread = _bindedUserCtrl.UpdateUIAsync(
                  () =>
                  {
                      try
                      {
                          // Detaches the modify handlers so that UpdateUIValues setting widget
                          // values in the completion does not mark the page modified; the
                          // PenLocked and success branches attach them again.
                          UnbindThoseThatModify();
                          IPenSecurity security = _pen as IPenSecurity;
                          // A locked pen is reported before any property is read; pens without
                          // IPenSecurity are never treated as locked.
                          if (security != null && security.IsLocked())
                          {
                              return UpdateInfoResult.PenLocked;
                          }

                          // Each reader fills one part of _UIValues. The Bluetooth, address,
                          // connection and left-hand readers rethrow only an in_progress
                          // PenException and turn other failures into null, None or false, so one
                          // unreadable property does not stop the others.
                          UpdatePenInfo();
                          UpdatePenOwnerInfo();
                          UpdateBluetoothState();
                          UpdateBluetoothDiscoveryState();
                          UpdateBTAddress();
                          UpdateConnectionType();
                          UpdateLeftHand();
                          UpdatePasswordInfo();
                      }
                      catch (PenException ex)
                      {
                          FileLoggerImpl.Instance.error("Failed to update pen information", ex);
                          // An in_progress error becomes InProgressError, which makes the
                          // completion start a new refresh. Any other PenException code is only
                          // logged and falls through to the success result, so the values read
                          // before the failure are still shown.
                          if (ex.ErrorCode == PEN_ERROR.in_progress)
                          {
                              return UpdateInfoResult.InProgressError;
                          }
                      }
                      catch (Exception ex)
                      {
                          FileLoggerImpl.Instance.error("Failed to update pen information", ex);
                          // Non-pen exceptions become OtherError, which the completion handles the
                          // same way as success and so displays whatever _UIValues holds.
                          return UpdateInfoResult.OtherError;
                      }

                      return UpdateInfoResult.Succes;
                  },
                  (res) =>
                  {
                      try
                      {
                          switch (res.Result)
                          {
                              // Each in_progress result clears the widgets and starts another full
                              // UpdateInfo; this switch keeps no count of attempts.
                              case UpdateInfoResult.InProgressError:
                                  _bindedUserCtrl.ClearValues();
                                  UpdateInfo();
                                  break;
                              // For a locked pen only Unlock and Factory reset are enabled; every
                              // other widget stays disabled from ClearValues, and the modify
                              // handlers are attached again.
                              case UpdateInfoResult.PenLocked:
                                  {
                                      _bindedUserCtrl.ClearValues();
                                      _bindedUserCtrl.btnUnlockPen.Enabled = true;
                                      _bindedUserCtrl.buttonFactoryReset.Enabled = true;
                                      _isModified = false;
                                      if (_pagesOwner != null)
                                      {
                                          _pagesOwner.SetNotModified();
                                      }
                                      BindThoseThatModify();
                                  }
                                  break;
                              case UpdateInfoResult.Succes:
                              case UpdateInfoResult.OtherError:
                                  {
                                      // Reselects the saved battery alert level before the widgets
                                      // are enabled.
                                      UpdateComboNotificationPower();
                                      // Enables widgets according to the application settings,
                                      // then disables Unlock again because reaching this branch
                                      // means the pen was not reported as locked.
                                      _bindedUserCtrl.UpdateControlsState(true);
                                      _bindedUserCtrl.btnUnlockPen.Enabled = false;


                                      UpdateLocalStrokesInfo();

                                      // UpdateSupportedUI runs after UpdateControlsState, so its
                                      // enable values for the password and left-hand widgets
                                      // replace the settings-based ones.
                                      UpdateUIValues();
                                      UpdateSupportedUI();

                                      // The tab's combo items and the modified state are refreshed
                                      // after the widgets hold the new values; binding last keeps
                                      // these assignments from counting as user edits.
                                      _settingsTab.UpdateComboItems();
                                      _isModified = false;
                                      if (_pagesOwner != null)
                                      {
                                          _pagesOwner.SetNotModified();
                                      }

                                      BindThoseThatModify();
                                  }
                                  break;
                              default:
                                  break;
                          }
                      }
                      finally
                      {
                          // The spinner is hidden on every result, including when one of the
                          // branches throws.
                          _bindedUserCtrl.HideLoadingAnimation();
                      }
                  });

                // This runs as soon as the refresh has been started, not when it completes; it
                // re-enables an open password dialog that DisableDataChange had locked.
                if (_passwordDialog != null)
                {
                    _passwordDialog.EnableDataChange();
                }
            }

            /// <summary>
            /// Copies the cached _UIValues into the widgets. Nullable flags that could not be read
            /// (null) are shown as unchecked, so an unknown Bluetooth or left-hand state looks the
            /// same as off.
            /// </summary>
            private void UpdateUIValues()
            {
                _bindedUserCtrl.lblBatteryStatusValue.Text = _UIValues.BatteryStatus;
                _bindedUserCtrl.lblUsedMemoryValue.Text = _UIValues.UsedMemory;
                _bindedUserCtrl.lblPenClockValue.Text = _UIValues.PenTime;

                _bindedUserCtrl.edtFirstName.Text = _UIValues.Name;
                _bindedUserCtrl.cmbBluetoothEnabled.Checked = _UIValues.IsBtOn.HasValue ? _UIValues.IsBtOn.Value : false;

                _bindedUserCtrl.textBoxBtAddress.Text = _UIValues.BtAddress;
                // Writes the Bluetooth address to standard output each time the values are
                // applied.
                Console.WriteLine("LP: BT address {0}", _UIValues.BtAddress);

                // Also caches the connection type in the control so a later language change can
                // relabel it.
                _bindedUserCtrl.SetConnectionTypeText(_UIValues.ConnectionType);
                _bindedUserCtrl.LeftHandCheckBox.Checked = _UIValues.LeftHand.HasValue ? _UIValues.LeftHand.Value : false;
                // The setter changes the button text only when the value differs from the current
                // one.
                _bindedUserCtrl.PasswordSet = _UIValues.IsPasswordSet;
                _bindedUserCtrl.tbLicenseExpireText.Text = _UIValues.LicExpire;
                // Reselects the saved battery alert level; this also undoes a selection left by
                // ClearValues.
                UpdateComboNotificationPower();

            }

            private void UpdateSupportedUI()
            {
                // Password editing depends only on the pen supporting IPenSecurity; this overrides
                // the PenAccessEnabled rule applied earlier by UpdateControlsState.
                _bindedUserCtrl.btnChangePassword.Enabled = _pen is IPenSecurity;

                PenType penType = _pen.GetPenType();
                // For the two demo pen types the left-hand option is always disabled, even after
                // UpdateControlsState enabled it.
                if (penType == PenType.SmartpenProDemo || penType == PenType.PageWriterDemo)
                {
                    _bindedUserCtrl.LeftHandCheckBox.Enabled = false;
                }
            }

            public override void UpdateMemoryInfo()
            {
                // Recomputes only the used memory percentage in _UIValues; the caller must still
                // call UpdateUIValues to show it.
                UpdateMemoryStatusInfo();
            }

            public override void UpdateSpecificInfo()
            {
            }

            /// <summary>
            /// Evaluates control modifications since last update/save operation
            /// </summary>
            /// <returns>Control modifications evaluation</returns>
            public override bool IsModified()
            {
                return _isModified;
            }

            /// <summary>
            /// Saves information modifications
            /// </summary>
            public override void SaveInfo()
            {
                // All widget values are read here, before the asynchronous call, and the work
                // delegate uses only these locals.
                NotificationItem batteryAlert = _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedItem as NotificationItem;
                bool btEnabled = _bindedUserCtrl.cmbBluetoothEnabled.Checked;
                string fullName = _bindedUserCtrl.edtFirstName.Text.Trim();

                // The name is written to the pen only if its edit box was both enabled and visible
                // at save time; UpdateControlsState enables the box only when owner data is
                // allowed in the settings.
                bool firstNameVisible = _bindedUserCtrl.edtFirstName.Enabled && _bindedUserCtrl.edtFirstName.Visible;

                bool leftHandChecked = _bindedUserCtrl.LeftHandCheckBox.Checked;

                // The battery alert level is an application setting rather than a pen property, so
                // it is stored at once instead of inside the work delegate.
                SaveNotificationPower(batteryAlert);

                _settingsTab.UpdateUIAsync(
                  () =>
                  {
                      // The pen is written first and then read back, so the completion shows what
                      // the pen reports after the save rather than what was typed.
                      SavePenOwnerInfo(fullName, firstNameVisible);
                      SaveBluetoothSettings(btEnabled);
                      SaveLeftHandSettings(leftHandChecked);

                      // The flag is cleared inside the work delegate, before the completion runs.
                      _isModified = false;

                      UpdatePenOwnerInfo();
                      UpdateBluetoothState();
                      UpdateLeftHand();
                  },
                  (res) =>
                  {
                      // After the read-back, the tab's combo items and the widgets are refreshed
                      // from _UIValues.
                      _settingsTab.UpdateComboItems();
                      UpdateUIValues();
                  });
            }

            /// <summary>
            /// Obtains pen serial
            /// </summary>
            /// <returns>Pen serial</returns>
            public override string GetPenSerial()
            {
                try
                {
                    // The pen is queried only while the cache is empty. For example, a first call
                    // that gets "P123" stores it, and later calls return "P123" without touching
                    // the pen; if GetId returns an empty string, the next call asks the pen again.
                    if (_cachedSerial == "" && _pen != null)
                    {
                        return _cachedSerial = _pen.GetId();
                    }
                    else
                    {
                        return _cachedSerial;
                    }
                }
                catch (Exception ex)
                {
                    // A failed read is logged and the cache is left unchanged, so the method
                    // returns an empty string and tries again on the next call.
                    FileLoggerImpl.Instance.error("Failed to get pen serial", ex);
                }
                return "";
            }

            /// <summary>
            /// Obtains pen title
            /// </summary>
            /// <returns>Pen title</returns>
            public override string GetPenTitle()
            {
                // Combines the inherited serial and owner fields; the owner part changes when
                // UpdatePenOwnerInfo or SavePenOwnerInfo assigns _penOwner.
                return penDirectorLogic.Utils.FormatPenIdPlusPenOwner(_penSerial, _penOwner);
            }

            /// <summary>
            /// Binds settings tab controls to localization and validation events
            /// </summary>
            public override void BindUserControls(IPagesSheet sheet)
            {
                // The owner must be stored before BindControls, because BindThoseThatModify
                // returns without attaching anything while no owner is set.
                _pagesOwner = sheet;
                BindControls();
                _isModified = false;
                // Registering with the control lets its language handler unbind and rebind this
                // object around relabeling.
                _bindedUserCtrl.PenInfo = this;
            }

            /// <summary>
            /// Unbinds settings tab controls from localization and validation events
            /// </summary>
            public override void UnbindUserControls()
            {
                // The handlers are detached while the owner is still set, because
                // UnbindThoseThatModify does nothing without one.
                UnbindControls();
                _pagesOwner = null;
                // Once this is null, later language changes no longer rebind this object's
                // handlers.
                _bindedUserCtrl.PenInfo = null;
            }

            /// <summary>
            /// Attaches SetPageModified to the five editable inputs: the battery combo (selection
            /// and text), the Bluetooth check box, the name box and the left-hand check box.
            /// </summary>
            private void BindThoseThatModify()
            {
                if (_pagesOwner == null) return;

                _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndexChanged += new EventHandler(SetPageModified);
                _bindedUserCtrl.cmbBatteryNotifyLevel.TextChanged += new EventHandler(SetPageModified);

                _bindedUserCtrl.cmbBluetoothEnabled.CheckedChanged += new EventHandler(SetPageModified);

                _bindedUserCtrl.edtFirstName.TextChanged += new EventHandler(SetPageModified);
                _bindedUserCtrl.LeftHandCheckBox.CheckedChanged += new EventHandler(SetPageModified);
            }

            /// <summary>
            /// Binds controls of settings tab to supporting events methods.
            /// </summary>
            public override void BindControls()
            {
                // The action buttons are attached without regard to the owner; only the modify
                // handlers depend on it.
                _bindedUserCtrl.btnClearPenMemory.Click += new EventHandler(btnClearPenMemory_Click);
                _bindedUserCtrl.btnClearLocalStrokes.Click += new EventHandler(btnClearLocalStrokes_Click);
                _bindedUserCtrl.btnSetPenClock.Click += new EventHandler(btnSetPenClock_Click);
                _bindedUserCtrl.buttonBTDisc.Click += new EventHandler(buttonBTDisc_Click);
                _bindedUserCtrl.buttonFactoryReset.Click += new EventHandler(buttonFactoryReset_Click);
                _bindedUserCtrl.btnShipmentMode.Click += new EventHandler(btnSetShipmentMode_Click);

                _bindedUserCtrl.btnChangePassword.Click += new EventHandler(btnChangePassword_Click);
                _bindedUserCtrl.btnUnlockPen.Click += new EventHandler(btnUnlockPen_Click);

                BindThoseThatModify();
            }

            private void UnbindThoseThatModify()
            {
                if (_pagesOwner == null) return;

                // Removing a new delegate built from the same method and target detaches one
                // matching subscription, so each unbind undoes one earlier bind.
                _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndexChanged -= new EventHandler(SetPageModified);
                _bindedUserCtrl.cmbBatteryNotifyLevel.TextChanged -= new EventHandler(SetPageModified);

                _bindedUserCtrl.cmbBluetoothEnabled.CheckedChanged -= new EventHandler(SetPageModified);

                _bindedUserCtrl.edtFirstName.TextChanged -= new EventHandler(SetPageModified);
                _bindedUserCtrl.LeftHandCheckBox.CheckedChanged -= new EventHandler(SetPageModified);
            }

            /// <summary>
            /// Removes supporting events methods.
            /// </summary>
            public override void UnbindControls()
            {
                // Detaches the action buttons in the same set that BindControls attached, then the
                // modify handlers.
                _bindedUserCtrl.btnShipmentMode.Click -= new EventHandler(btnSetShipmentMode_Click);

                _bindedUserCtrl.btnClearPenMemory.Click -= new EventHandler(btnClearPenMemory_Click);
                _bindedUserCtrl.btnClearLocalStrokes.Click -= new EventHandler(btnClearLocalStrokes_Click);
                _bindedUserCtrl.btnSetPenClock.Click -= new EventHandler(btnSetPenClock_Click);
                _bindedUserCtrl.buttonBTDisc.Click -= new EventHandler(buttonBTDisc_Click);
                _bindedUserCtrl.buttonFactoryReset.Click -= new EventHandler(buttonFactoryReset_Click);


                _bindedUserCtrl.btnChangePassword.Click -= new EventHandler(btnChangePassword_Click);
                _bindedUserCtrl.btnUnlockPen.Click -= new EventHandler(btnUnlockPen_Click);

                UnbindThoseThatModify();
            }

            /// <summary>
            /// Obtains binded user control. Use it while dock/undock
            /// </summary>
            /// <returns>Binded user control or null</returns>
            public override IPenSettingsLayout GetBindedCtrl()
            {
                return _bindedUserCtrl;
            }

            /// <summary>
            /// Evaluates control in error mode
            /// </summary>
            /// <returns>Error mode state</returns>
            public override bool IsInErrorMode()
            {
                // Error state and error text both come from the shared error helper for this pen.
                return ErrorPenPropertiesHelper.IsInErrorMode(_pen);
            }

            /// <summary>
            /// Retrieves error message.
            /// </summary>
            /// <returns>Error message text or empty string.</returns>
            public override string ErrorMessage
            {
                get
                {
                    return ErrorPenPropertiesHelper.ErrorMessage(_pen);
                }
            }

            /// <summary>
            /// Tries to recover pen error state in case if pen supports recover
            /// </summary>
            /// <returns>True - no errors indicated, false otherwise.</returns>
            public override bool TryToRecover()
            {
                try
                {
                    // Recovery is attempted only for pens that implement IErrorPen and currently
                    // report an error other than pr_none; it succeeds only if Recover itself
                    // returns pr_none.
                    IErrorPen errPen = _pen as IErrorPen;
                    if (errPen != null && errPen.GetError() != PEN_ERROR.pr_none)
                    {
                        return errPen.Recover() == PEN_ERROR.pr_none;
                    }
                }
                catch (Exception ex)
                {
                    // A failure is logged and the method then returns true, the same result as a
                    // pen with no error or without IErrorPen.
                    FileLoggerImpl.Instance.error("Failed to get pen error state", ex);
                }

                return true;
            }

            private void SetPageModified(object sender, EventArgs e)
            {
                // Only the first edit after a reset notifies the page sheet; later edits change
                // nothing until _isModified is cleared again.
                if (!_isModified)
                {
                    _isModified = true;
                    if (_pagesOwner != null)
                    {
                        _pagesOwner.SetModified();
                    }
                }
            }

            private void UpdateComboNotificationPower()
            {
                // The stored level is cast to int, matched against each item's Value, and the
                // first match is selected.
                int battAlarmVal = (int)penDirectorSettings.Instance.GetProperty("BatteryAlert");
                bool isFound = false;

                foreach (NotificationItem item in _bindedUserCtrl.cmbBatteryNotifyLevel.Items)
                {
                    if (item.Value == battAlarmVal)
                    {
                        isFound = true;
                        _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedItem = item;
                        break;
                    }
                }

                // If no item matches, index 3 is selected. With the list built by
                // FillComboNotificationPower (None, 10%, 20%, ...), a stored 25 has no match and
                // selects index 3, the 30% entry, while a stored 20 selects the 20% entry.
                if (false == isFound)
                {
                    _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndex = 3;
                }
            }

            private void UpdatePenInfo()
            {
                if (_pen != null)
                {
                    try
                    {
                        // A battery reading of 85 is shown as "85 %"; any exception while reading
                        // shows the localized not-available string instead.
                        _UIValues.BatteryStatus = string.Format("{0} %", _pen.GetBatteryStatus());
                    }
                    catch
                    {
                        _UIValues.BatteryStatus = penDirectorApp.LocalizationManager.GetString("IDS_NA");
                    }
                    // Memory and clock are read next; UpdateTimeInfo has no handler of its own, so
                    // its exceptions reach the catch blocks in UpdateInfo's work delegate.
                    UpdateMemoryInfo();
                    UpdateTimeInfo();
                }
            }

            private void UpdateLocalStrokesInfo()
            {
                int dataSize = 0;
                // Local strokes are looked up by the cached serial, so the result depends on
                // GetPenSerial having filled it.
                LocalStrokes localStrokes = penDirectorLogic.PenManager.Instance.LocalStrokes.GetLocalStrokes(_cachedSerial);
                if (localStrokes != null)
                {
                    dataSize = localStrokes.StrokeSize;
                }

                // Clear is enabled only when there is stored data; for example, 2048 bytes shows
                // "2048 " followed by the localized bytes unit and enables the button.
                _bindedUserCtrl.btnClearLocalStrokes.Enabled = dataSize != 0;
                _bindedUserCtrl.lblLocalStrokesValue.Text = String.Format("{0} {1}", dataSize, penDirectorApp.LocalizationManager.GetString("ID_LOCAL_STROKES_BYTES"));
            }

            private void UpdateMemoryStatusInfo()
            {
                if (_pen != null)
                {
                    IPenMemory memoryInterface = _pen as IPenMemory;
                    // Pens without IPenMemory leave the previous UsedMemory text unchanged.
                    if (memoryInterface == null) return;

                    long used = memoryInterface.GetUsedMemory();
                    long total = memoryInterface.GetTotalMemory();
                    double percentage = 100;

                    // Only used < total is divided, so a total of zero or a full memory shows 100.
                    // Otherwise the percentage is rounded up: 300 of 1000 gives "30 %", and 301 of
                    // 1000 gives 30.1, which is shown as "31 %".
                    if (used < total)
                    {
                        percentage = (double)(used) / (double)(total) * 100.0;
                    }

                    _UIValues.UsedMemory = string.Format("{0} %", (Int64)Math.Ceiling(percentage));
                }
            }

            private void UpdateTimeInfo()
            {
                // Time
                DateTime penTime = (DateTime)(_pen as IPenProperties).GetProperty(PropertyID.Time);
                // ToLocalTime treats a value with Unspecified kind as UTC; the pen clock is set
                // from DateTime.UtcNow in btnSetPenClock_Click, and the value is formatted as a
                // long time in the current culture.
                _UIValues.PenTime = penTime.ToLocalTime().ToLongTimeString();
            }

            private void UpdatePenOwnerInfo()
            {
                IPenProperties penProperties = _pen as IPenProperties;
                if (penProperties != null)
                {
                    // The name is read only when owner data is enabled in the application
                    // settings; a non-string value becomes null through the as cast. The result is
                    // stored both for the title and for the name box.
                    if ((bool)penDirectorSettings.Instance.GetProperty("PenOwnerDataEnabled"))
                    {
                        _penOwner = _UIValues.Name = penProperties.GetProperty(PropertyID.Name) as string;
                    }
                }
            }

            /// <summary>
            /// Updates Bluetooth control state
            /// </summary>
            private void UpdateBluetoothState()
            {
                IPenProperties props = _pen as IPenProperties;
                if (props != null)
                {
                    try
                    {
                        // An in_progress PenException is rethrown so UpdateInfo can retry; every
                        // other failure stores null, which UpdateUIValues shows as unchecked.
                        _UIValues.IsBtOn = (bool) props.GetProperty(PropertyID.BluetoothPower);
                    }
                    catch (PenException ex)
                    {
                        if (ex.ErrorCode == PEN_ERROR.in_progress)
                        {
                            throw;
                        }
                        _UIValues.IsBtOn = null;
                    }
                    catch
                    {
                        _UIValues.IsBtOn = null;
                    }
                }
            }

            /// <summary>
            /// Updates Bluetooth Discovery control state
            /// </summary>
            private void UpdateBluetoothDiscoveryState()
            {
                IPenProperties props = _pen as IPenProperties;
                if (props != null)
                {
                    try
                    {                        
                        // BtDisc is set to true when the discovery property can be read and to
                        // false when reading it fails with anything other than in_progress.
                        bool isBtDisc = (bool)props.GetProperty(PropertyID.BluetoothDiscovery);
                        _UIValues.BtDisc = true;
                    }
                    catch (PenException ex)
                    {
                        if (ex.ErrorCode == PEN_ERROR.in_progress)
                        {
                            throw;
                        }
                        _UIValues.BtDisc = false;
                    }
                    catch
                    {
                        _UIValues.BtDisc = false;
                    }
                }
            }

            /// <summary>
            /// Updates Connection control state
            /// </summary>
            private void UpdateConnectionType()
            {
                try
                {
                    IPenConnection penConnection = _pen.PenConnection;
                    // USB maps to Usb and every other connection type maps to Bluetooth; a failure
                    // maps to None, which blanks the connection label.
                    ConnectionType connectionType = penConnection.GetConnection();
                    _UIValues.ConnectionType = connectionType == ConnectionType.Usb ? ConnetionTypeInternal.Usb : ConnetionTypeInternal.Bluetooth;
                }
                catch (PenException ex)
                {
                    if (ex.ErrorCode == PEN_ERROR.in_progress)
                    {
                        throw;
                    }
                    _UIValues.ConnectionType = ConnetionTypeInternal.None;
                }
                catch
                {
                    _UIValues.ConnectionType = ConnetionTypeInternal.None;
                }
            }

            private void UpdateBTAddress()
            {
                try
                {
                    IPenProperties props = _pen as IPenProperties;
                     // A pen without IPenProperties makes props null, and the resulting exception
                     // is caught below and stores a null address.
                     _UIValues.BtAddress = (string)props.GetProperty(PropertyID.BluetoothAddress);
                }
                catch (PenException ex)
                {
                    if (ex.ErrorCode == PEN_ERROR.in_progress)
                    {
                        // An in_progress error is rethrown before the license part below runs, so
                        // the license text is not recomputed on that pass.
                        throw;
                    }
                    _UIValues.BtAddress = null;
                }
                catch
                {
                     _UIValues.BtAddress = null;
                }
                



                try
                {
                    string licenseInfoText = "";

                    // A non-empty duration takes priority. A duration of 2,592,000,000 ms gives
                    // "30days. Not Activated". Otherwise both the expiry text and the days-left
                    // text must be non-empty to give "<date>, <n>days."; if either is empty the
                    // result is "N/A".
                    string patternLicenseDuration = GetPatternLicenseDuration();
                    if (patternLicenseDuration == string.Empty)
                    {
                        string patternLicenseExpireDate = GetPatternLicenseExpireDate();
                        string patternLicenseLeftDays = GetPatternLicenseLeftDays();
                        if (patternLicenseExpireDate != string.Empty && patternLicenseLeftDays != string.Empty)
                        {
                            licenseInfoText = patternLicenseExpireDate + ", " + patternLicenseLeftDays + "days.";
                        }
                        else
                        {
                            licenseInfoText = "N/A";
                        }
                    }
                    else
                    {
                        licenseInfoText = patternLicenseDuration + "days. Not Activated";
                    }

                    _UIValues.LicExpire = licenseInfoText;
                }
               catch
               {
                     // Any exception while building the text stores null, which leaves the license
                     // box empty.
                     _UIValues.LicExpire = null;
               }


            }

            private String GetPatternLicenseExpireDate()
            {
                string patternLicenseExpireDataText = string.Empty;
                
                // get expire date
                IPenPatternLicense m_patternLicense = _pen as IPenPatternLicense;
                if (m_patternLicense != null)
                {
                    // The expiry text always uses en-US month names and time format, whatever the
                    // user's language.
                    CultureInfo provider = CultureInfo.CreateSpecificCulture("en-US");

                    try
                    {
                        // get timestamp
                        double rawExpirationTime = m_patternLicense.GetExpiration() / 1000.0;

                        // Convert from unix timestamp to DateTime
                        DateTime licenseExpirationDate = new System.DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc);
                        licenseExpirationDate = licenseExpirationDate.AddSeconds(rawExpirationTime).ToLocalTime();

                        // Produces the abbreviated month name, a two-digit day and a four-digit
                        // year, followed by the en-US short time.
                        patternLicenseExpireDataText = $"{licenseExpirationDate.ToString("MMM dd yyyy", provider)} {licenseExpirationDate.ToString("t", provider)}";
                    }
                    catch (Exception me)
                    {
                    }
                }

                // Returns an empty string when the pen has no license interface or the read fails;
                // GetPatternLicenseDuration's caller treats empty as missing.
                return patternLicenseExpireDataText;
            }


            private String GetPatternLicenseLeftDays()
            {
                string patternLicenseLeftDays = string.Empty;

                CultureInfo provider = CultureInfo.CreateSpecificCulture("en-US");
                DateTime today = DateTime.Today;

                // get expire date
                IPenPatternLicense m_patternLicense = _pen as IPenPatternLicense;
                if (m_patternLicense != null)
                {
                    try
                    {
                        // get timestamp
                        double rawExpirationTime = m_patternLicense.GetExpiration() / 1000.0;

                        // Convert from unix timestamp to DateTime
                        DateTime licenseExpirationDate = new System.DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc);
                        licenseExpirationDate = licenseExpirationDate.AddSeconds(rawExpirationTime).ToLocalTime();
                        // Days are counted from today's local midnight to the local expiry time,
                        // so an expiry 42 hours after midnight gives 1.75, formatted with F0 as
                        // "2"; a past expiry gives a negative count.
                        double leftDays = (licenseExpirationDate - today).TotalDays;
                        patternLicenseLeftDays = string.Format("{0:F0}", leftDays);
                        // Writes the unformatted day count to standard output.
                        Console.WriteLine("Total Days = {0}", leftDays);
                    }
                    catch (Exception me)
                    {
                    }
                }

                return patternLicenseLeftDays;
            }



            private string GetPatternLicenseDuration()
            {
                String patternLicenseDurationDate = string.Empty;

                IPenPatternLicense m_patternLicense = _pen as IPenPatternLicense;
                if ( m_patternLicense != null)
                {
                    try
                    {
                        ulong duration = m_patternLicense.GetDuration();
                        // A zero duration leaves the result empty, so the caller falls back to the
                        // expiry date; a positive duration is converted from milliseconds to whole
                        // days with F0.
                        if (duration > 0)
                        {
                            TimeSpan ts = TimeSpan.FromMilliseconds((double)duration);
                            patternLicenseDurationDate = $"{ts.TotalDays:F0}";
                        }
                    }
                    catch (Exception me)
                    {
                    }


                    return patternLicenseDurationDate;
                }

                return patternLicenseDurationDate;
            }

            private void UpdateLeftHand()
            {
                try
                {
                    IPenProperties props = _pen as IPenProperties;
                    // Same pattern as the Bluetooth readers: in_progress is rethrown, and any
                    // other failure, including a pen without IPenProperties, stores null and shows
                    // as unchecked.
                    _UIValues.LeftHand = (bool) props.GetProperty(PropertyID.LeftHand);
                }
                catch (PenException ex)
                {
                    if (ex.ErrorCode == PEN_ERROR.in_progress)
                    {
                        throw;
                    }
                    _UIValues.LeftHand = null;
                }
                catch
                {
                    _UIValues.LeftHand = null;
                }
            }

            private void UpdatePasswordInfo()
            {
                IPenSecurity penSecurity = _pen as IPenSecurity;
                if (penSecurity != null)
                {
                    // Read only for IPenSecurity pens and only when pen access is enabled in the
                    // settings; otherwise both the UI value and _isPasswordSet keep their previous
                    // values.
                    if ((bool)penDirectorSettings.Instance.GetProperty("PenAccessEnabled"))
                    {
                        _UIValues.IsPasswordSet = _isPasswordSet = penSecurity.IsPasswordSet();
                    }
                }
            }

            private void SaveNotificationPower(NotificationItem item)
            {
                // A null selection (nothing chosen) stores nothing, so the previous level stays in
                // the settings.
                if (item != null)
                {
                    penDirectorSettings.Instance.SetProperty("BatteryAlert", item.Value);
                }
            }

            private void SaveBluetoothSettings(bool NewSetting)
            {
                //Bluetooth
                if ((bool)penDirectorSettings.Instance.GetProperty("BTOnOffEnabled"))
                {
                    try
                    {
                        IPenProperties props = _pen as IPenProperties;
                        if (props != null)
                        {
                            props.SetProperty(PropertyID.BluetoothPower, NewSetting);
                        }
                    }
                    catch (Exception ex)
                    {
                        FileLoggerImpl.Instance.error("Failed to set Bluetooth on/off property", ex);
                    }
                }
            }

            private void SaveBluetoothDiscoverySettings()
            {
                // Gated by the same Bluetooth on/off setting as the power switch, and it always
                // writes true; discovery is never turned off here.
                if ((bool)penDirectorSettings.Instance.GetProperty("BTOnOffEnabled"))
                {
                    try
                    {
                        IPenProperties props = _pen as IPenProperties;
                        if (props != null)
                        {
                            props.SetProperty(PropertyID.BluetoothDiscovery, true);
                        }
                    }
                    catch (Exception ex)
                    {
                        FileLoggerImpl.Instance.error("Failed to set Bluetooth Discovery property", ex);
                    }
                }
            }

            private void SavePenOwnerInfo(string fullName, bool firstNameVisible)
            {
                if (_pen != null)
                {
                    IPenProperties props = _pen as IPenProperties;
                    if (props != null)
                    {
                        try
                        {
                            // Writes only if the name box was usable at capture time and the pen
                            // exposes a Name property; on success the title owner is updated too,
                            // so GetPenTitle shows the new name.
                            if (firstNameVisible && props.HasProperty(PropertyID.Name))
                            {
                                props.SetProperty(PropertyID.Name, fullName);
                                _penOwner = fullName;
                            }
                        }
                        catch (Exception ex)
                        {
                            FileLoggerImpl.Instance.error("Failed to set Name property", ex);
                        }
                    }
                }
            }


            private void SaveLeftHandSettings(bool NewSetting)
            {
                try
                {
                    IPenProperties props = _pen as IPenProperties;
                    if (props != null)
                    {
                        // A pen without IPenProperties writes nothing; exceptions are logged and
                        // not rethrown, like the other save helpers.
                        props.SetProperty(PropertyID.LeftHand, NewSetting);
                    }
                }
                catch (Exception ex)
                {
                    FileLoggerImpl.Instance.error("Failed to set left hand property", ex);
                }
            }


            private void buttonBTDisc_Click(object sender, EventArgs e)
            {
                // Turns discovery on and then re-reads the Bluetooth power state, so the check box
                // shows the pen's state afterwards.
                _bindedUserCtrl.UpdateUIAsync(
                  () =>
                  {
                      SaveBluetoothDiscoverySettings();
                      UpdateBluetoothState();                      
                  },
                  (res) =>
                  {
                      UpdateUIValues();
                  });

            }

            private void buttonFactoryReset_Click(object sender, EventArgs e)
            {
                // The address is read before the reset. A PenException leaves it empty, and the
                // unpairing step below is then skipped.
                string bluetoothAddress = "";

                try
                {
                    IPenProperties props = _pen as IPenProperties;
                    bluetoothAddress = (string)props.GetProperty(PropertyID.BluetoothAddress);
                }
                catch (PenException)
                {
                }

                IPenMaintenance penMaint = _pen as IPenMaintenance;

                // Only pens implementing IPenMaintenance offer the reset, and it runs only after
                // the user answers Yes.
                if (penMaint != null)
                {
                    if (MessageBox.Show(penDirectorApp.LocalizationManager.GetString("IDS_FACTORY_RESET_MESSAGE"),
                                        penDirectorApp.LocalizationManager.GetString("ID_MAIN_TITLE"),
                                        MessageBoxButtons.YesNo,
                                        MessageBoxIcon.Exclamation) == DialogResult.Yes)
                    {
                        _bindedUserCtrl.UpdateUIAsync(
                            () =>
                            {
                                try
                                {
                                    // A failed reset is only logged; the completion still runs the
                                    // unpairing step.
                                    penMaint.FactoryReset();
                                }
                                catch (Exception ex)
                                {
                                    FileLoggerImpl.Instance.error("Failed to reset pen to factory settings", ex);
                                }
                            },
                            (res) =>
                            {
                                // Delete BT Pairing
                                Evmetix.Bluetooth.Pairing.BluetoothService bluetoothService = new Evmetix.Bluetooth.Pairing.BluetoothService();
                                List<penDirectorLogic.PenDirectorBTDevice> pairedDevices = penDirectorLogic.BluetoothManager.Instance.GetPairedDevices(bluetoothService);
                                // Each paired device's byte address is turned into a hex string,
                                // and the first one contained in the pen's address string is
                                // removed; the Bluetooth tab is then notified so it can refresh
                                // its list.
                                if (bluetoothAddress != "")
                                {
                                    foreach (PenDirectorBTDevice d in pairedDevices)
                                    {
                                        string pairedDevice = BluetoothManager.ConvertByteAddressToHexString(d.Address);
                                        if (bluetoothAddress.Contains(pairedDevice))
                                        {
                                            PenDirectorBTDevice device = d;
                                            BluetoothManager.Instance.RemoveDevice(ref device);

                                            penDirectorApp.MainForm.PageSheet.NotifyTab(typeof(BluetoothTab),
                                                    new SheetPageNotifyArgs(SheetPageNotifyArgs.SheetPageEvent.SheetPageNotify));
                                            break;
                                        }
                                    }
                                }

                            });
                    }

                }
            }

            private void btnClearPenMemory_Click(object sender, EventArgs e)
            {
                if (_pen != null)
                {
                    // Strokes are deleted only on IPenStrokes pens, and the memory percentage is
                    // recomputed in the same work delegate before the completion shows it.
                    _bindedUserCtrl.UpdateUIAsync(
                        () =>
                        {
                            try
                            {
                                IPenStrokes penStroke = _pen as IPenStrokes;
                                if (penStroke != null)
                                {
                                    penStroke.RemoveStrokes();
                                }
                                UpdateMemoryStatusInfo();
                            }
                            catch (Exception ex)
                            {
                                FileLoggerImpl.Instance.error("Failed to delete strokes", ex);
                            }
                        },
                        (res) =>
                        {
                            try
                            {
                                // Update UI to display real values
                                UpdateUIValues();
                            }
                            catch (Exception ex)
                            {
                                FileLoggerImpl.Instance.error("Failed to update memory status after strokes deletion", ex);
                            }
                        });
                }
            }

            private void btnClearLocalStrokes_Click(object sender, EventArgs e)
            {
                // Runs synchronously: resets the local strokes stored under the cached serial,
                // saves the stroke store to disk, then updates the size label and the Clear
                // button.
                LocalStrokes localStrokes = penDirectorLogic.PenManager.Instance.LocalStrokes.GetLocalStrokes(_cachedSerial);
                if (localStrokes != null)
                {
                    localStrokes.Reset();
                    penDirectorLogic.PenManager.Instance.LocalStrokes.SaveToDisk();
                    UpdateLocalStrokesInfo();
                }
            }

            private void btnSetPenClock_Click(object sender, EventArgs e)
            {
                // Sets the pen clock to the current UTC time and then reads it back, so the label
                // shows the pen's value, not the PC's.
                _bindedUserCtrl.UpdateUIAsync(
                  () =>
                  {
                      try
                      {
                          if (_pen != null)
                          {
                              (_pen as IPenProperties).SetProperty(PropertyID.Time, DateTime.UtcNow);
                              UpdateTimeInfo();
                          }
                      }
                      catch (Exception ex)
                      {
                          FileLoggerImpl.Instance.error("Failed to set pen clock", ex);
                      }
                  },
                  (res) =>
                  {
                      // Update UI to display real values
                      try
                      {
                          UpdateUIValues();
                      }
                      catch (Exception ex)
                      {
                          FileLoggerImpl.Instance.error("Failed to update time info after setting pen clock", ex);
                      }
                  });
            }

            private void btnSetShipmentMode_Click(object sender, EventArgs e)
            {
                // Builds a shipment-mode record from the pen title, firmware and battery level
                // (the localized not-available text if the read fails), sets the ShipmentMode
                // property, and appends the record to the transaction log.
                _bindedUserCtrl.UpdateUIAsync(
                    () =>
                    {
                        TransactionsShipmentModeTrans shipmentMode = null;
                        try
                        {
                            if (_pen != null)
                            {
                                shipmentMode = new TransactionsShipmentModeTrans();
                                shipmentMode.Common = new PenMeta();
                                shipmentMode.Common.PenId = this.GetPenTitle();
                                shipmentMode.Firmware = _pen.GetFirmareVersion();
                                try
                                {
                                    shipmentMode.BatteryLevel = Convert.ToString(_pen.GetBatteryStatus());
                                }
                                catch
                                {
                                    // Failed to get battery level
                                    shipmentMode.BatteryLevel = penDirectorApp.LocalizationManager.GetString("IDS_NA");
                                }
                                (_pen as IPenProperties).SetProperty(PropertyID.ShipmentMode, true);
                                // SUCCESS is set only after the pen has accepted ShipmentMode.
                                shipmentMode.Common.Status = StatusType.SUCCESS;
                                shipmentMode.Common.Connection = penDirectorLogic.Utils.GetPenConnectionType(_pen);
                            }
                        }
                        catch (Exception ex)
                        {
                            // On failure the error is logged and the record's status is set to
                            // FAILED before it is logged as a transaction.
                            FileLoggerImpl.Instance.error(string.Format("Failed to set shipment mode for pen {0}", _penSerial), ex);
                            shipmentMode.Common.Status = StatusType.FAILED;
                        }
                        if (shipmentMode != null)
                        {
                            JobRouter.Instance.TransactionLog.AddTransaction(shipmentMode);
                        }
                    },
                    (res) =>
                    {
                    });
            }

            private void btnChangePassword_Click(object sender, EventArgs e)
            {
                try
                {
                    // Chooses the change dialog when a password was last read as set, and the set
                    // dialog otherwise.
                    if (_isPasswordSet)
                    {
                        _passwordDialog = new ChangePasswordDlg();
                    }
                    else
                    {
                        _passwordDialog = new SetPasswordDlg();
                    }

                    _passwordDialog.SetPen(_pen as IPenSecurity, _pen.GetPenType());
                    // ShowDialog blocks until the dialog closes; on OK the password state is
                    // re-read in the background and the button text is refreshed.
                    if (_passwordDialog.ShowDialog() == DialogResult.OK)
                    {
                        _bindedUserCtrl.UpdateUIAsync(
                          () =>
                          {
                              try
                              {
                                  UpdatePasswordInfo();
                              }
                              catch (Exception ex)
                              {
                                  FileLoggerImpl.Instance.error("Failed to update password information", ex);
                              }
                          },
                          (res) =>
                          {
                              UpdateUIValues();
                          });
                    }
                }
                catch (Exception ex)
                {
                    FileLoggerImpl.Instance.error("Failed to update password information (GetId)", ex);
                }
                // Cleared after the modal dialog closes, so UpdateInfo and DisableDataChange stop
                // forwarding to it.
                _passwordDialog = null;
            }

            void btnUnlockPen_Click(object sender, EventArgs e)
            {
                // After a successful unlock a full UpdateInfo runs, which enables the other
                // widgets; the tab's combo items are refreshed whatever the dialog result.
                UnlockPenDlg dlg = new UnlockPenDlg(_pen, false);

                dlg.UnlockReasonIdStr = "IDS_REASONT_SETTINGS";
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    UpdateInfo();
                }
                _settingsTab.UpdateComboItems();
            }

            public override void DisableDataChange()
            {
                // Disables every widget and Unlock, and locks an open password dialog too;
                // UpdateInfo re-enables them through its completion and EnableDataChange.
                _bindedUserCtrl.UpdateControlsState(false);
                _bindedUserCtrl.btnUnlockPen.Enabled = false;
                if (_passwordDialog != null)
                {
                    _passwordDialog.DisableDataChange();
                }
            }
        }

        /// <summary>
        /// Sets settings info
        /// </summary>
        public PenSettingsInfo PenInfo
        {
            // Write-only; BindUserControls sets it to the info object and UnbindUserControls sets
            // it to null.
            set { _penSettingInfo = value; }
        }




        /// <summary>
        /// Reloads connection type encoding
        /// </summary>

        private void ReloadConnectionTypeText()
        {
            // Re-applies the last connection type so the label text changes to the new language.
            SetConnectionTypeText(_cachedConnectionType);
        }


        /// <summary>
        /// Sets connection type
        /// </summary>
        /// <param name="value">Encoded connection type value</param>
        public void SetConnectionTypeText(ConnetionTypeInternal value)
        {
            // The value is cached before the label is set. Usb and Bluetooth get localized text,
            // None clears the label, and any other value leaves the label text unchanged.
            _cachedConnectionType = value;
            if (value == ConnetionTypeInternal.Usb)
            {
                lbConnectionType.Text = _localizationManager.GetString("IDS_CONNECTED_VIA_USB");
            }
            else if (value == ConnetionTypeInternal.Bluetooth)
            {
                lbConnectionType.Text = _localizationManager.GetString("IDS_CONNECTED_VIA_BT");
            }
            else if (value == ConnetionTypeInternal.None)
            {
                lbConnectionType.Text = "";
            }
        }


        /// <summary>
        /// Clears control indicators
        /// </summary>
        public void ClearValues()
        {
            // Disables the widgets and blanks their values; these assignments raise the change
            // events, which is why UpdateInfo resets the modified flag afterwards.
            UpdateControlsState(false);
            lblBatteryStatusValue.Text = "";
            lblUsedMemoryValue.Text = "";
            lblPenClockValue.Text = "";
            textBoxBtAddress.Text = "";
            lblLocalStrokesValue.Text = "";
            edtFirstName.Text = "";
            LeftHandCheckBox.Checked = false;
            cmbBluetoothEnabled.Checked = false;

            SetConnectionTypeText(ConnetionTypeInternal.None);

            // Index 0 is the None entry of the battery list; an empty combo is left alone, since
            // selecting an index would fail.
            if (cmbBatteryNotifyLevel.Items.Count > 0)
            {
                cmbBatteryNotifyLevel.SelectedIndex = 0;
            }
        }


        /// <summary>
        /// Updates state for controls
        /// </summary>
        /// <param name="ControlEnable">Enable/Disable controls</param>
        public void UpdateControlsState(bool ControlEnable)
        {
            lblBatteryStatusValue.Enabled = ControlEnable;
            lblUsedMemoryValue.Enabled = ControlEnable;
            btnClearPenMemory.Enabled = ControlEnable;
            btnSetPenClock.Enabled = ControlEnable;
            lblPenClockValue.Enabled = ControlEnable;
            lblLocalStrokesValue.Enabled = ControlEnable;
            btnClearLocalStrokes.Enabled = ControlEnable;
            buttonFactoryReset.Enabled = ControlEnable;

            // Show shipment mode button if set in preferences
            btnShipmentMode.Enabled = ControlEnable;
            // Visibility depends only on the setting, so the button can be visible while disabled.
            btnShipmentMode.Visible = (bool)penDirectorSettings.Instance.GetProperty("ShipmentModeVisible");

            // Secure button updates
            edtFirstName.Enabled = (bool)penDirectorSettings.Instance.GetProperty("PenOwnerDataEnabled") && ControlEnable;

            // Secure button updates
            btnChangePassword.Enabled = (bool)penDirectorSettings.Instance.GetProperty("PenAccessEnabled") && ControlEnable;
            btnUnlockPen.Enabled = (bool)penDirectorSettings.Instance.GetProperty("PenAccessEnabled") && ControlEnable;

            // btnSetPenClock and btnClearPenMemory were set from ControlEnable alone above; these
            // later assignments, gated by their settings, are the values that stay.
            btnSetPenClock.Enabled = (bool)penDirectorSettings.Instance.GetProperty("SetPenClockManEnabled") && ControlEnable;

            btnClearPenMemory.Enabled = (bool)penDirectorSettings.Instance.GetProperty("DeleteDataFromPenManEnabled") && ControlEnable;

            cmbBatteryNotifyLevel.Enabled = (bool)penDirectorSettings.Instance.GetProperty("BatteryAlertEnabled") && ControlEnable;

            textBoxBtAddress.Enabled = ControlEnable;
            // Bluetooth power and discovery share one setting, so both are enabled or disabled
            // together.
            bool isBTChangeEnabled = (bool)penDirectorSettings.Instance.GetProperty("BTOnOffEnabled") && ControlEnable;
            cmbBluetoothEnabled.Enabled = isBTChangeEnabled;
            buttonBTDisc.Enabled = isBTChangeEnabled;

            LeftHandCheckBox.Enabled = ControlEnable;
            buttonFactoryReset.Enabled = ControlEnable;
        }


        /// <summary>
        /// Obtains additional UI layout for docking
        /// </summary>
        /// <returns>Additional UI layout for docking</returns>
        public UserControl GetAdditionalLayout()
        {
            // The control itself is the extra layout used for docking.
            return this;
        }


        /// <summary>
        /// Indicates operation in progress
        /// </summary>
        public void ShowLoadingAnimation()
        {
			loadingAnimationControl.ShowLoadingAnimation();
        }


        /// <summary>
        /// Does not indicate operation in progress
        /// </summary>
        public void HideLoadingAnimation()
        {
			loadingAnimationControl.HideLoadingAnimation();
        }


        private void localizationManager_ChangeLanguage()
        {
            try
            {
                // Detaches the info object's handlers first, so that relabeling and refilling the
                // battery combo raise no modify events.
                if (_penSettingInfo != null)
                {
                    _penSettingInfo.UnbindControls();
                }

                grbPenStatus.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_GROUP1");
                lblBatteryStatus.Text = _localizationManager.GetString("ID_PENSETTINGS_BATT_STATUS");
                lblLowBattery.Text = _localizationManager.GetString("ID_PENSETTINGS_PNOTIFICATION_LEVEL");
                lblUsedMemory.Text = _localizationManager.GetString("ID_PENSETTINGS_USED_MEMORY");
                lblPenClock.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_CLOCK");
                cmbBluetoothEnabled.Text = _localizationManager.GetString("ID_PENSETTINGS_BT_ON_OFF_ENABLED");
                buttonBTDisc.Text = _localizationManager.GetString("ID_PENSETTINGS_BTDISC_ON_OFF_ENABLED");
                lblFirstName.Text = _localizationManager.GetString("IDS_NAME");
                btnClearPenMemory.Text = _localizationManager.GetString("ID_PENSETTINGS_DELETE_ALL");
                btnSetPenClock.Text = _localizationManager.GetString("ID_PENSETTINGS_SET_PEN_CLOCK");
                labelBtAddress.Text = _localizationManager.GetString("ID_PENSETTINGS_BT_ADDRESS");
                LeftHandCheckBox.Text = _localizationManager.GetString("ID_PENSETTINGS_LEFT_HAND");
                buttonFactoryReset.Text = _localizationManager.GetString("ID_PENSETTINGS_FACTORY_RESET");

                penDataGroupBox.Text = _localizationManager.GetString("ID_LOCAL_STROKES_GROUP_NAME");
                lblLocalStrokes.Text = _localizationManager.GetString("ID_LOCAL_STROKES_SIZE");
                btnClearLocalStrokes.Text = _localizationManager.GetString("ID_LOCAL_STROKES_CLEAR");

                btnShipmentMode.Text = _localizationManager.GetString("ID_PENSETTINGS_SHIPMENT_MODE");

                grbPenAccess.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_GROUP3");
                btnUnlockPen.Text = _localizationManager.GetString("ID_PENSETTINGS_UNBLOCK_PEN");

                ReloadConnectionTypeText();

                UpdatePassButtonText();

                // The selection is kept by position, which holds because
                // FillComboNotificationPower always builds the same list in the same order; on the
                // first call the index is -1, so nothing is selected.
                int selValue = cmbBatteryNotifyLevel.SelectedIndex;
                FillComboNotificationPower();
                cmbBatteryNotifyLevel.SelectedIndex = selValue;
            }
            catch
            { }
            finally
            {
                // Runs even after the empty catch above has swallowed an error, so the handlers
                // are always attached again.
                if (_penSettingInfo != null)
                {
                    _penSettingInfo.BindControls();
                }
            }
        }


        private void FillComboNotificationPower()
        {
            // Builds seven items: None with Value 0, then 10% to 60% in steps of 10, so index i (i
            // ≥ 1) holds 10·i percent, and Value is the number stored in the battery alert
            // setting.
            cmbBatteryNotifyLevel.Items.Clear();

            cmbBatteryNotifyLevel.Items.Add(new NotificationItem(_localizationManager.GetString("IDS_NONE"), 0));
            int[] arrayPercent = { 10, 20, 30, 40, 50, 60 };
            for (int count = 0; count < arrayPercent.Length; count++)
            {
                string presenttext = String.Format("{0}%", arrayPercent[count]);
                cmbBatteryNotifyLevel.Items.Add(new NotificationItem(presenttext, arrayPercent[count]));
            }
        }


        private void edtFirstName_TextChanged(object sender, EventArgs e)
        {
            string str = edtFirstName.Text;
            // When the UTF-8 length exceeds 24 bytes, the last character of the text (not the one
            // at the caret) is removed. Setting Text raises this event again, so trimming repeats
            // until the text fits. For example, 23 ASCII letters plus one two-byte character is 25
            // bytes and is cut back to the 23 letters.
            if (System.Text.Encoding.UTF8.GetByteCount(str) > 24)
            {
                str = str.Remove(str.Length - 1);
                edtFirstName.Text = str;
                // Puts the caret at the end of the trimmed text.
                edtFirstName.Select(edtFirstName.Text.Length, 0);
            }
        }


        /// <summary>
        /// Gets and sets password indicator
        /// </summary>
        public bool PasswordSet
        {
            get
            {
                return _passwordIsSet;
            }
            set
            {
                // Updates the button text only on a real change, so repeated refreshes with the
                // same state do no extra relabeling.
                if (value != _passwordIsSet)
                {
                    _passwordIsSet = value;
                    UpdatePassButtonText();
                }
            }
        }

        private void UpdatePassButtonText()
        {
            // Shows the change label when a password is set and the set label otherwise, always in
            // the current language.
            btnChangePassword.Text = _passwordIsSet ?
              _localizationManager.GetString("IDS_BUTTON_CHANGE_PASS") :
              _localizationManager.GetString("IDS_BUTTON_SET_PASS");
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer component container when it exists, then lets the base class
            // release the rest.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.grbPenStatus = new System.Windows.Forms.GroupBox();
            this.lbConnectionType = new System.Windows.Forms.Label();
            this.btnShipmentMode = new System.Windows.Forms.Button();
            this.buttonFactoryReset = new System.Windows.Forms.Button();
            this.LeftHandCheckBox = new System.Windows.Forms.CheckBox();
            this.buttonBTDisc = new System.Windows.Forms.Button();
            this.textBoxBtAddress = new System.Windows.Forms.TextBox();
            this.labelBtAddress = new System.Windows.Forms.Label();
            this.edtFirstName = new System.Windows.Forms.TextBox();
            this.lblFirstName = new System.Windows.Forms.Label();
            this.cmbBatteryNotifyLevel = new System.Windows.Forms.ComboBox();
            this.lblPenClockValue = new System.Windows.Forms.Label();
            this.lblUsedMemoryValue = new System.Windows.Forms.Label();
            this.lblBatteryStatusValue = new System.Windows.Forms.Label();
            this.btnClearPenMemory = new System.Windows.Forms.Button();
            this.btnSetPenClock = new System.Windows.Forms.Button();
            this.cmbBluetoothEnabled = new System.Windows.Forms.CheckBox();
            this.lblPenClock = new System.Windows.Forms.Label();
            this.lblUsedMemory = new System.Windows.Forms.Label();
            this.lblLowBattery = new System.Windows.Forms.Label();
            this.lblBatteryStatus = new System.Windows.Forms.Label();
            this.penDataGroupBox = new System.Windows.Forms.GroupBox();
            this.btnClearLocalStrokes = new System.Windows.Forms.Button();
            this.lblLocalStrokesValue = new System.Windows.Forms.Label();
            this.lblLocalStrokes = new System.Windows.Forms.Label();
            this.grbPenAccess = new System.Windows.Forms.GroupBox();
            this.btnChangePassword = new System.Windows.Forms.Button();
            this.btnUnlockPen = new System.Windows.Forms.Button();
            this.lExpireDate = new System.Windows.Forms.Label();
            this.tbLicenseExpireText = new System.Windows.Forms.TextBox();
            this.grbPenStatus.SuspendLayout();
            this.penDataGroupBox.SuspendLayout();
            this.grbPenAccess.SuspendLayout();
            this.SuspendLayout();
            // 
            // grbPenStatus
            // 
            this.grbPenStatus.Controls.Add(this.lbConnectionType);
            this.grbPenStatus.Controls.Add(this.btnShipmentMode);
            this.grbPenStatus.Controls.Add(this.buttonFactoryReset);
            this.grbPenStatus.Controls.Add(this.LeftHandCheckBox);
            this.grbPenStatus.Controls.Add(this.buttonBTDisc);
            this.grbPenStatus.Controls.Add(this.textBoxBtAddress);
            this.grbPenStatus.Controls.Add(this.labelBtAddress);
            this.grbPenStatus.Controls.Add(this.edtFirstName);
            this.grbPenStatus.Controls.Add(this.lblFirstName);
            this.grbPenStatus.Controls.Add(this.cmbBatteryNotifyLevel);
            this.grbPenStatus.Controls.Add(this.lblPenClockValue);
            this.grbPenStatus.Controls.Add(this.lblUsedMemoryValue);
            this.grbPenStatus.Controls.Add(this.lblBatteryStatusValue);
            this.grbPenStatus.Controls.Add(this.btnClearPenMemory);
            this.grbPenStatus.Controls.Add(this.btnSetPenClock);
            this.grbPenStatus.Controls.Add(this.cmbBluetoothEnabled);
            this.grbPenStatus.Controls.Add(this.lblPenClock);
            this.grbPenStatus.Controls.Add(this.lblUsedMemory);
            this.grbPenStatus.Controls.Add(this.lblLowBattery);
            this.grbPenStatus.Controls.Add(this.lblBatteryStatus);
            this.grbPenStatus.Location = new System.Drawing.Point(0, 0);
            this.grbPenStatus.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.grbPenStatus.Name = "grbPenStatus";
            this.grbPenStatus.Padding = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.grbPenStatus.Size = new System.Drawing.Size(431, 296);
            this.grbPenStatus.TabIndex = 0;
            this.grbPenStatus.TabStop = false;
            this.grbPenStatus.Text = "Pen status";
            // 
            // lbConnectionType
            // 
            this.lbConnectionType.AutoSize = true;
            this.lbConnectionType.Location = new System.Drawing.Point(13, 22);
            this.lbConnectionType.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lbConnectionType.Name = "lbConnectionType";
            this.lbConnectionType.Size = new System.Drawing.Size(0, 12);
            this.lbConnectionType.TabIndex = 22;
            // 
            // btnShipmentMode
            // 
            this.btnShipmentMode.Location = new System.Drawing.Point(15, 262);
            this.btnShipmentMode.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.btnShipmentMode.Name = "btnShipmentMode";
            this.btnShipmentMode.Size = new System.Drawing.Size(182, 22);
            this.btnShipmentMode.TabIndex = 20;
            this.btnShipmentMode.Text = "Set shipment mode";
            this.btnShipmentMode.UseVisualStyleBackColor = true;
            this.btnShipmentMode.Visible = false;
            // 
            // buttonFactoryReset
            // 
            this.buttonFactoryReset.Location = new System.Drawing.Point(295, 262);
            this.buttonFactoryReset.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.buttonFactoryReset.Name = "buttonFactoryReset";
            this.buttonFactoryReset.Size = new System.Drawing.Size(119, 23);
            this.buttonFactoryReset.TabIndex = 21;
            this.buttonFactoryReset.Text = "Factory reset";
            this.buttonFactoryReset.UseVisualStyleBackColor = true;
            // 
            // LeftHandCheckBox
            // 
            this.LeftHandCheckBox.AutoSize = true;
            this.LeftHandCheckBox.Location = new System.Drawing.Point(15, 182);
            this.LeftHandCheckBox.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.LeftHandCheckBox.Name = "LeftHandCheckBox";
            this.LeftHandCheckBox.Size = new System.Drawing.Size(76, 16);
            this.LeftHandCheckBox.TabIndex = 15;
            this.LeftHandCheckBox.Text = "Left hand";
            this.LeftHandCheckBox.UseVisualStyleBackColor = true;
            // 
            // buttonBTDisc
            // 
            this.buttonBTDisc.Location = new System.Drawing.Point(232, 152);
            this.buttonBTDisc.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.buttonBTDisc.Name = "buttonBTDisc";
            this.buttonBTDisc.Size = new System.Drawing.Size(182, 22);
            this.buttonBTDisc.TabIndex = 14;
            this.buttonBTDisc.Text = "Enable bluetooth discovery";
            this.buttonBTDisc.UseVisualStyleBackColor = true;
            // 
            // textBoxBtAddress
            // 
            this.textBoxBtAddress.Location = new System.Drawing.Point(182, 209);
            this.textBoxBtAddress.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.textBoxBtAddress.Name = "textBoxBtAddress";
            this.textBoxBtAddress.ReadOnly = true;
            this.textBoxBtAddress.Size = new System.Drawing.Size(232, 21);
            this.textBoxBtAddress.TabIndex = 17;
            // 
            // labelBtAddress
            // 
            this.labelBtAddress.AutoSize = true;
            this.labelBtAddress.Location = new System.Drawing.Point(11, 214);
            this.labelBtAddress.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.labelBtAddress.Name = "labelBtAddress";
            this.labelBtAddress.Size = new System.Drawing.Size(111, 12);
            this.labelBtAddress.TabIndex = 16;
            this.labelBtAddress.Text = "Bluetooth address:";
            // 
            // edtFirstName
            // 
            this.edtFirstName.Location = new System.Drawing.Point(182, 236);
            this.edtFirstName.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.edtFirstName.Name = "edtFirstName";
            this.edtFirstName.Size = new System.Drawing.Size(232, 21);
            this.edtFirstName.TabIndex = 19;
            this.edtFirstName.TextChanged += new System.EventHandler(this.edtFirstName_TextChanged);
            // 
            // lblFirstName
            // 
            this.lblFirstName.AutoSize = true;
            this.lblFirstName.Location = new System.Drawing.Point(11, 239);
            this.lblFirstName.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblFirstName.Name = "lblFirstName";
            this.lblFirstName.Size = new System.Drawing.Size(43, 12);
            this.lblFirstName.TabIndex = 18;
            this.lblFirstName.Text = "Name:";
            // 
            // cmbBatteryNotifyLevel
            // 
            this.cmbBatteryNotifyLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbBatteryNotifyLevel.Location = new System.Drawing.Point(346, 67);
            this.cmbBatteryNotifyLevel.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.cmbBatteryNotifyLevel.Name = "cmbBatteryNotifyLevel";
            this.cmbBatteryNotifyLevel.Size = new System.Drawing.Size(68, 20);
            this.cmbBatteryNotifyLevel.TabIndex = 3;
            // 
            // lblPenClockValue
            // 
            this.lblPenClockValue.AutoSize = true;
            this.lblPenClockValue.Location = new System.Drawing.Point(144, 130);
            this.lblPenClockValue.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblPenClockValue.Name = "lblPenClockValue";
            this.lblPenClockValue.Size = new System.Drawing.Size(0, 12);
            this.lblPenClockValue.TabIndex = 11;
            // 
            // lblUsedMemoryValue
            // 
            this.lblUsedMemoryValue.AutoSize = true;
            this.lblUsedMemoryValue.Location = new System.Drawing.Point(144, 97);
            this.lblUsedMemoryValue.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblUsedMemoryValue.Name = "lblUsedMemoryValue";
            this.lblUsedMemoryValue.Size = new System.Drawing.Size(0, 12);
            this.lblUsedMemoryValue.TabIndex = 5;
            // 
            // lblBatteryStatusValue
            // 
            this.lblBatteryStatusValue.AutoSize = true;
            this.lblBatteryStatusValue.Location = new System.Drawing.Point(144, 42);
            this.lblBatteryStatusValue.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblBatteryStatusValue.Name = "lblBatteryStatusValue";
            this.lblBatteryStatusValue.Size = new System.Drawing.Size(0, 12);
            this.lblBatteryStatusValue.TabIndex = 1;
            // 
            // btnClearPenMemory
            // 
            this.btnClearPenMemory.Location = new System.Drawing.Point(232, 93);
            this.btnClearPenMemory.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.btnClearPenMemory.Name = "btnClearPenMemory";
            this.btnClearPenMemory.Size = new System.Drawing.Size(182, 23);
            this.btnClearPenMemory.TabIndex = 6;
            this.btnClearPenMemory.Text = "Clear pen memory";
            this.btnClearPenMemory.UseVisualStyleBackColor = true;
            // 
            // btnSetPenClock
            // 
            this.btnSetPenClock.Location = new System.Drawing.Point(232, 123);
            this.btnSetPenClock.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.btnSetPenClock.Name = "btnSetPenClock";
            this.btnSetPenClock.Size = new System.Drawing.Size(182, 23);
            this.btnSetPenClock.TabIndex = 12;
            this.btnSetPenClock.Text = "Set pen clock";
            this.btnSetPenClock.UseVisualStyleBackColor = true;
            // 
            // cmbBluetoothEnabled
            // 
            this.cmbBluetoothEnabled.AutoSize = true;
            this.cmbBluetoothEnabled.Location = new System.Drawing.Point(15, 155);
            this.cmbBluetoothEnabled.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.cmbBluetoothEnabled.Name = "cmbBluetoothEnabled";
            this.cmbBluetoothEnabled.Size = new System.Drawing.Size(125, 16);
            this.cmbBluetoothEnabled.TabIndex = 13;
            this.cmbBluetoothEnabled.Text = "Bluetooth enabled";
            this.cmbBluetoothEnabled.UseVisualStyleBackColor = true;
            // 
            // lblPenClock
            // 
            this.lblPenClock.AutoSize = true;
            this.lblPenClock.Location = new System.Drawing.Point(11, 129);
            this.lblPenClock.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblPenClock.Name = "lblPenClock";
            this.lblPenClock.Size = new System.Drawing.Size(65, 12);
            this.lblPenClock.TabIndex = 10;
            this.lblPenClock.Text = "Pen clock:";
            // 
            // lblUsedMemory
            // 
            this.lblUsedMemory.AutoSize = true;
            this.lblUsedMemory.Location = new System.Drawing.Point(11, 99);
            this.lblUsedMemory.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblUsedMemory.Name = "lblUsedMemory";
            this.lblUsedMemory.Size = new System.Drawing.Size(89, 12);
            this.lblUsedMemory.TabIndex = 4;
            this.lblUsedMemory.Text = "Used memory:";
            // 
            // lblLowBattery
            // 
            this.lblLowBattery.AutoSize = true;
            this.lblLowBattery.Location = new System.Drawing.Point(11, 69);
            this.lblLowBattery.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblLowBattery.Name = "lblLowBattery";
            this.lblLowBattery.Size = new System.Drawing.Size(169, 12);
            this.lblLowBattery.TabIndex = 2;
            this.lblLowBattery.Text = "Low battery notification level:";
            // 
            // lblBatteryStatus
            // 
            this.lblBatteryStatus.AutoSize = true;
            this.lblBatteryStatus.Location = new System.Drawing.Point(11, 46);
            this.lblBatteryStatus.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblBatteryStatus.Name = "lblBatteryStatus";
            this.lblBatteryStatus.Size = new System.Drawing.Size(86, 12);
            this.lblBatteryStatus.TabIndex = 0;
            this.lblBatteryStatus.Text = "Battery status:";
            // 
            // penDataGroupBox
            // 
            this.penDataGroupBox.Controls.Add(this.btnClearLocalStrokes);
            this.penDataGroupBox.Controls.Add(this.lblLocalStrokesValue);
            this.penDataGroupBox.Controls.Add(this.lblLocalStrokes);
            this.penDataGroupBox.Location = new System.Drawing.Point(0, 300);
            this.penDataGroupBox.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.penDataGroupBox.Name = "penDataGroupBox";
            this.penDataGroupBox.Padding = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.penDataGroupBox.Size = new System.Drawing.Size(431, 46);
            this.penDataGroupBox.TabIndex = 3;
            this.penDataGroupBox.TabStop = false;
            this.penDataGroupBox.Text = "Pen Data";
            // 
            // btnClearLocalStrokes
            // 
            this.btnClearLocalStrokes.Location = new System.Drawing.Point(325, 16);
            this.btnClearLocalStrokes.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.btnClearLocalStrokes.Name = "btnClearLocalStrokes";
            this.btnClearLocalStrokes.Size = new System.Drawing.Size(88, 22);
            this.btnClearLocalStrokes.TabIndex = 2;
            this.btnClearLocalStrokes.Text = "Clear";
            this.btnClearLocalStrokes.UseVisualStyleBackColor = true;
            // 
            // lblLocalStrokesValue
            // 
            this.lblLocalStrokesValue.AutoSize = true;
            this.lblLocalStrokesValue.Location = new System.Drawing.Point(218, 20);
            this.lblLocalStrokesValue.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblLocalStrokesValue.Name = "lblLocalStrokesValue";
            this.lblLocalStrokesValue.Size = new System.Drawing.Size(86, 12);
            this.lblLocalStrokesValue.TabIndex = 1;
            this.lblLocalStrokesValue.Text = "dataSizeValue";
            // 
            // lblLocalStrokes
            // 
            this.lblLocalStrokes.AutoSize = true;
            this.lblLocalStrokes.Location = new System.Drawing.Point(10, 20);
            this.lblLocalStrokes.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblLocalStrokes.Name = "lblLocalStrokes";
            this.lblLocalStrokes.Size = new System.Drawing.Size(103, 12);
            this.lblLocalStrokes.TabIndex = 0;
            this.lblLocalStrokes.Text = "Data size (bytes)";
            // 
            // grbPenAccess
            // 
            this.grbPenAccess.Controls.Add(this.btnChangePassword);
            this.grbPenAccess.Controls.Add(this.btnUnlockPen);
            this.grbPenAccess.Location = new System.Drawing.Point(0, 352);
            this.grbPenAccess.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.grbPenAccess.Name = "grbPenAccess";
            this.grbPenAccess.Padding = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.grbPenAccess.Size = new System.Drawing.Size(431, 52);
            this.grbPenAccess.TabIndex = 30;
            this.grbPenAccess.TabStop = false;
            this.grbPenAccess.Text = "Pen access";
            // 
            // btnChangePassword
            // 
            this.btnChangePassword.Location = new System.Drawing.Point(270, 16);
            this.btnChangePassword.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.btnChangePassword.Name = "btnChangePassword";
            this.btnChangePassword.Size = new System.Drawing.Size(141, 23);
            this.btnChangePassword.TabIndex = 3;
            this.btnChangePassword.Text = "Change password";
            this.btnChangePassword.UseVisualStyleBackColor = true;
            // 
            // btnUnlockPen
            // 
            this.btnUnlockPen.Location = new System.Drawing.Point(122, 16);
            this.btnUnlockPen.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.btnUnlockPen.Name = "btnUnlockPen";
            this.btnUnlockPen.Size = new System.Drawing.Size(120, 23);
            this.btnUnlockPen.TabIndex = 2;
            this.btnUnlockPen.Text = "Unlock pen";
            this.btnUnlockPen.UseVisualStyleBackColor = true;
            // 
            // lExpireDate
            // 
            this.lExpireDate.AutoSize = true;
            this.lExpireDate.Location = new System.Drawing.Point(2, 413);
            this.lExpireDate.Name = "lExpireDate";
            this.lExpireDate.Size = new System.Drawing.Size(78, 12);
            this.lExpireDate.TabIndex = 23;
            this.lExpireDate.Text = "License Info:";
            // 
            // tbLicenseExpireText
            // 
            this.tbLicenseExpireText.Location = new System.Drawing.Point(79, 408);
            this.tbLicenseExpireText.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.tbLicenseExpireText.Name = "tbLicenseExpireText";
            this.tbLicenseExpireText.ReadOnly = true;
            this.tbLicenseExpireText.Size = new System.Drawing.Size(352, 21);
            this.tbLicenseExpireText.TabIndex = 24;
            // 
            // LivePen2SettingsCtrl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tbLicenseExpireText);
            this.Controls.Add(this.penDataGroupBox);
            this.Controls.Add(this.lExpireDate);
            this.Controls.Add(this.grbPenStatus);
            this.Controls.Add(this.grbPenAccess);
            this.Margin = new System.Windows.Forms.Padding(4, 2, 4, 2);
            this.Name = "LivePen2SettingsCtrl";
            this.Size = new System.Drawing.Size(442, 451);
            this.grbPenStatus.ResumeLayout(false);
            this.grbPenStatus.PerformLayout();
            this.penDataGroupBox.ResumeLayout(false);
            this.penDataGroupBox.PerformLayout();
            this.grbPenAccess.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		#region Windows Forms Designer generated controls

		private System.ComponentModel.IContainer components;

        private System.Windows.Forms.GroupBox grbPenStatus;
        /// <summary>
        /// Holds NotificationItem entries built by FillComboNotificationPower; the selected item's
        /// Value is what SaveNotificationPower stores.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbBatteryNotifyLevel;
        private System.Windows.Forms.Label lblPenClockValue;
        private System.Windows.Forms.Label lblUsedMemoryValue;
        private System.Windows.Forms.Label lblBatteryStatusValue;
        private System.Windows.Forms.Button btnClearPenMemory;
        private System.Windows.Forms.Button btnSetPenClock;
        private System.Windows.Forms.CheckBox cmbBluetoothEnabled;
        private System.Windows.Forms.Label lblPenClock;
        private System.Windows.Forms.Label lblUsedMemory;
        private System.Windows.Forms.Label lblLowBattery;
        private System.Windows.Forms.Label lblBatteryStatus;
        private System.Windows.Forms.TextBox edtFirstName;
        private System.Windows.Forms.Label lblFirstName;


        private System.Windows.Forms.Label labelBtAddress;
        private System.Windows.Forms.TextBox textBoxBtAddress;
        private System.Windows.Forms.Button buttonBTDisc;
        private System.Windows.Forms.CheckBox LeftHandCheckBox;
        private System.Windows.Forms.Button buttonFactoryReset;
        private System.Windows.Forms.Button btnShipmentMode;
        private System.Windows.Forms.GroupBox penDataGroupBox;
        private System.Windows.Forms.Button btnClearLocalStrokes;
        private System.Windows.Forms.Label lblLocalStrokesValue;
        private System.Windows.Forms.Label lblLocalStrokes;

        private System.Windows.Forms.GroupBox grbPenAccess;
        private System.Windows.Forms.Button btnChangePassword;
        private System.Windows.Forms.Button btnUnlockPen;
        /// <summary>
        /// Text comes only from SetConnectionTypeText and is empty for None.
        /// </summary>
        private System.Windows.Forms.Label lbConnectionType;
        private System.Windows.Forms.Label lExpireDate;
        /// <summary>
        /// Read-only box that shows the license text built in UpdateBTAddress; it is empty when
        /// that text is null.
        /// </summary>
        private System.Windows.Forms.TextBox tbLicenseExpireText;
    }
	#endregion
}
