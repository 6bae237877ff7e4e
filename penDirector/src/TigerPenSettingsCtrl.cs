/*
 * Shows a pen's battery level, clock and Bluetooth address in a group box and offers buttons to
 * enable Bluetooth discovery, factory-reset the pen and set shipment mode. The nested TigerPenInfo
 * holds the pen and one control instance. BindUserControls attaches its click handlers and
 * registers it as the control's PenInfo, and UnbindUserControls undoes that. UpdateInfo clears the
 * view, shows a loading animation and reads pen values on a worker through UpdateUIAsync into
 * _UIValues; the completion callback then copies them into the controls and hides the animation. A
 * language change relabels the controls, unbinding and rebinding the pen info's handlers around
 * the relabeling.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Text;
using System.Windows.Forms;

using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.LocalizationLibrary;
using penDirectorLogic;
using PenManager = penDirectorLogic.PenManager;


namespace penDirector
{
    /// <summary>
    /// User control that serves as the IPenSettingsLayout for this pen type; its nested
    /// TigerPenInfo reaches the labels, text box and buttons through its own reference to the
    /// control.
    /// </summary>
    public class TigerPenSettingsCtrl : UserControl, IPenSettingsLayout
    {
        #region TigerPenInfo

        /// <summary>
        /// This class specific view for Pen class
        /// </summary>
        public class TigerPenInfo : PafPenSettingsInfo
        {
            #region Public methods

            /// <summary>
            /// Constructor that add link to Tiger pen specific UI.
            /// </summary>
            public TigerPenInfo(IPen pen, TigerPenSettingsCtrl userCtrl, PenSettingsTab settingsTab)
                : base(settingsTab, pen)
            {
                // Every update, binding and button action goes through this control reference, so
                // it must be set before any of them runs.
                _bindedUserCtrl = userCtrl;
                _pen = pen;
                // Starts the pen title lookup as soon as the object exists, using the pen passed
                // in rather than the stored field.
                GetPenTitleAsync(pen);
            }

            /// <summary>
            /// Method that compare pen reference and pen from received arguments
            /// </summary>
            /// <param name="newInfo">Eventargs received from pen info change event</param>
            /// <returns>True if info changed</returns>
            override public bool InfoChanged(object newInfo)
            {
                // Ignores the argument and always answers false, so pen info change notifications
                // never trigger a refresh through this method.
                return false;
            }

            /// <summary>
            /// Method that update the UI settings values with new values
            /// </summary>
            override public void UpdateInfo()
            {
                // Without a bound control there are no labels to fill, so the update is skipped
                // entirely.
                if (_bindedUserCtrl == null)
                {
                    return;
                }

                // Blanks and disables the value controls so values from an earlier read are not
                // shown while loading, then resets the modified flag both here and on the owning
                // sheet.
                _bindedUserCtrl.ClearValues();
                _isModified = false;
                if (_pagesOwner != null)
                    _pagesOwner.SetNotModified();

                /// Make sure that thread is stopped

                if (_currentRunningThread != null && _currentRunningThread.IsAlive)
                {
                    // An earlier update still running is aborted and its animation hidden before a
                    // new one starts, so the next show is paired with a matching hide.
                    _currentRunningThread.Abort();
                    _bindedUserCtrl.HideLoadingAnimation();
                }
                _bindedUserCtrl.ShowLoadingAnimation();
                
                // The worker returns an UpdateInfoResult that reaches the completion callback as
                // res.Result; the returned thread is kept so a later call can abort it.
                _currentRunningThread = _bindedUserCtrl.UpdateUIAsync<penDirector.UpdateInfoResult>(
                              () =>
                              {
                                  try
                                  {
                                      // A locked pen is not queried; the clear runs through
                                      // InvokeOnOtherThreadIfRequired because this lambda runs on
                                      // the worker. This branch still ends in Succes, so the
                                      // completion refresh runs as for an unlocked pen.
                                      IPenSecurity penSecurity = _pen as IPenSecurity;
                                      if ((penSecurity != null) && penSecurity.IsLocked())
                                      {
                                          _bindedUserCtrl.InvokeOnOtherThreadIfRequired(new MethodInvoker(_bindedUserCtrl.ClearValues));
                                      }
                                      else
                                      {
                                          // Order of reads: battery, memory and clock first, then
                                          // discovery state, then address; an exception from any
                                          // of them skips the rest.
                                          UpdatePenInfo();
                                          UpdateBluetoothDiscoveryState();
                                          UpdateBTAddress();                                         
                                      }

                                  }
                                  catch (PenException penEx)
                                  {
                                      // Every PenException is logged, but only the in-progress
                                      // code returns early; any other pen error falls out of the
                                      // catch and reaches the Succes return.
                                      CommonLogging.FileLoggerImpl.Instance.error("Failed to update pen information", penEx);
                                      if (penEx.ErrorCode == PEN_ERROR.PEN_GENERAL_PEN_IN_PROGRESS)
                                      {
                                          return UpdateInfoResult.InProgressError;
                                      }
                                  }
                                  catch (System.Exception ex)
                                  {
                                      // Non-pen failures map to OtherError, which the completion
                                      // callback handles the same way as success.
                                      CommonLogging.FileLoggerImpl.Instance.error("Failed to update pen information", ex);                                      
                                      return UpdateInfoResult.OtherError;
                                  }
                                  return UpdateInfoResult.Succes;
                              },
                              (res) =>
                              {
                                  try
                                  {
                                      // Runs after the worker finishes and decides between a retry
                                      // and a refresh of the controls.
                                      switch (res.Result)
                                      {
                                          //try to update info again
                                          case UpdateInfoResult.InProgressError:
                                              // On InProgressError the whole update cycle is
                                              // started again; there is no retry count or delay
                                              // here, so a pen that keeps reporting in progress
                                              // keeps being polled.
                                              _bindedUserCtrl.ClearValues();
                                              this.UpdateInfo();
                                              return;

                                          case UpdateInfoResult.Succes:
                                          case UpdateInfoResult.OtherError://show the UI and do nothing
                                              // Copies whatever the worker managed to collect into
                                              // the controls, re-enables them and refreshes the
                                              // tab's combo items, then clears the modified flag
                                              // so the reload itself does not count as a user
                                              // edit.
                                              UpdateLocalStrokesInfo();
                                              _bindedUserCtrl.UpdateControlsState(true);
                                              UpdateUIValues();
                                              _settingsTab.UpdateComboItems();
                                              this._isModified = false;
                                              if (_pagesOwner != null)
                                                  _pagesOwner.SetNotModified();
                                              break;
                                      }
                                  }
                                  finally
                                  {
                                      // The finally block hides the animation even if the refresh
                                      // above throws.
                                      _bindedUserCtrl.HideLoadingAnimation();
                                  }
                              }
                          );
            }

            /// <summary>
            /// Copies the three displayed strings from _UIValues; a null BtAddress, stored when the
            /// address read fails, shows as an empty text box. UsedMemory and BtDisc are gathered
            /// but not shown by this control.
            /// </summary>
            private void UpdateUIValues()
            {
                _bindedUserCtrl.lblBatteryStatusValue.Text = _UIValues.BatteryStatus;
                _bindedUserCtrl.lblPenClockValue.Text = _UIValues.PenTime;
                _bindedUserCtrl.textBoxBtAddress.Text = _UIValues.BtAddress;
            }

            /// <summary>
            /// Method that update the UI settings memony values with new values
            /// </summary>
            override public void UpdateMemoryInfo()
            {
                {
                    // Delegates to UpdateMemoryStatusInfo, which fills only _UIValues.UsedMemory.
                    UpdateMemoryStatusInfo();
                }
            }

            /// <summary>
            /// Method that update the UI settings specific page values with new values
            /// </summary>
            override public void UpdateSpecificInfo()
            {
            }

            /// <summary>
            /// Return status of chenged of pen settings
            /// </summary>
            /// <returns></returns>
            override public bool IsModified()
            {
                // Set to true by SetPageModified and cleared by UpdateInfo, its completion
                // callback and BindUserControls.
                return _isModified;
            }

            /// <summary>
            /// Save any changes related to pen to the pen
            /// </summary>
            override public void SaveInfo()
            {
            }

            /// <summary>
            /// Method that return pen serial specific to current Pen type
            /// </summary>
            /// <returns>Up to date pen Id value</returns>
            override public string GetPenSerial()
            {
                try
                {
                    // The serial is read from the pen once and then served from _cachedSerial;
                    // while the cached value is still empty, each call asks again. A null pen
                    // yields an empty result, and a failing read is logged and also yields an
                    // empty result.
                    if (_cachedSerial == "")
                        return _cachedSerial = _pen == null ? "" : _pen.GetId();
                    else
                        return _cachedSerial;
                }
                catch (Exception ex)
                {
                    CommonLogging.FileLoggerImpl.Instance.error("Failed to get pen serial", ex);
                }
                return "";
            }

            /// <summary>
            /// Method that return pen Title specific to current Pen type
            /// </summary>
            /// <returns>Up to date pen Id value</returns>
            override public string GetPenTitle()
            {
                // Built from _penSerial, not _cachedSerial, combined with a fixed label through
                // FormatPenIdPlusPenOwner.
                return penDirectorLogic.Utils.FormatPenIdPlusPenOwner(this._penSerial, "Lorvolin Touch Pen");
            }
            #endregion

            #region Private methods

            /// <summary>
            /// The sheet is dropped first so edits no longer notify it, then the click handlers are
            /// detached, and the control's PenInfo is cleared so a language change will not rebind
            /// this object.
            /// </summary>
            override public void UnbindUserControls()
            {
                this._pagesOwner = null;
                UnbindControls();
                _bindedUserCtrl.PenInfo = null;
            }

            /// <summary>
            /// Notifies the sheet only on the first change from unmodified to modified; repeated
            /// calls do nothing until the flag is reset.
            /// </summary>
            void SetPageModified(object sender, EventArgs e)
            {
                if (!_isModified)
                {
                    _isModified = true;
                    if (_pagesOwner != null)
                        _pagesOwner.SetModified();
                }
            }

            /// <summary>
            /// A failed battery read becomes the localized not-available text instead of stopping
            /// the update, but memory and clock reads are not guarded, so their exceptions reach
            /// the worker's catch in UpdateInfo. A null pen leaves all three values unchanged.
            /// </summary>
            private void UpdatePenInfo()
            {
                if (_pen != null)
                {
                    try
                    {
                        _UIValues.BatteryStatus = string.Format("{0} %", _pen.GetBatteryStatus());
                    }
                    catch
                    {
                        _UIValues.BatteryStatus = penDirectorApp.LocalizationManager.GetString("IDS_NA");
                    }
                    this.UpdateMemoryInfo();
                    this.UpdateTimeInfo();
                }
            }

            private void UpdateLocalStrokesInfo()
            {
                // Local strokes are looked up by _cachedSerial, which is filled only by
                // GetPenSerial.
                var localStroke = PenManager.Instance.LocalStrokes.GetLocalStrokes(this._cachedSerial);
                if (localStroke != null)
                {
                    uint size = (uint)localStroke.StrokeSize;
                }

            }

            /// <summary>
            /// Percentage used, rounded up: 300 of 1200 gives 25.0 and "25 %", while 301 of 1200
            /// gives 25.08 and "26 %". When used is not below total, including a total of 0, the
            /// value stays 100, so there is no division by zero. A pen without IPenMemory leaves
            /// UsedMemory unchanged.
            /// </summary>
            private void UpdateMemoryStatusInfo()
            {
                if (_pen != null)
                {
                    IPenMemory penMemory = _pen as IPenMemory;
                    if (penMemory == null)
                        return;
                    long usedMemory = penMemory.GetUsedMemory();
                    long totalMemory = penMemory.GetTotalMemory();
                    double value = 100.0;
                    if (usedMemory < totalMemory)
                        value = ((double)usedMemory) / totalMemory * 100;
                    _UIValues.UsedMemory = string.Format("{0} %", (long)Math.Ceiling(value));
                }
            }

            private void UpdateTimeInfo()
            {
                // The clock property is unboxed to DateTime and converted with ToLocalTime, which
                // treats an Unspecified kind as UTC; ToLongTimeString formats it with the current
                // culture.
                DateTime time = (DateTime)(_pen as IPenProperties).GetProperty(PropertyID.PROP_TIME);
                _UIValues.PenTime = time.ToLocalTime().ToLongTimeString();
            }

            /// <summary>
            /// Update Bluetooth Discovery Settings values
            /// </summary>
            /// <returns></returns>
            private void UpdateBluetoothDiscoveryState()
            {
                try
                {
                    // A successful property read stores true. An in-progress PenException is
                    // rethrown so the UpdateInfo worker turns it into a retry, and every other
                    // failure stores false.
                    bool result = (bool)(_pen as IPenProperties).GetProperty(PropertyID.PROP_BT_DISCOVERABILITY_ON);
                    _UIValues.BtDisc = true;
                }
                catch (PenException ex)
                {
                    if (ex.ErrorCode == Evmetix.Live.PenAccess.Common.PEN_ERROR.PEN_GENERAL_PEN_IN_PROGRESS)
                        throw;
                    else
                        _UIValues.BtDisc = false;
                }
                catch
                {
                    _UIValues.BtDisc = false;
                }
            }

            /// <summary>
            /// Update Bluetooth address Settings values
            /// </summary>
            /// <returns></returns>
            private void UpdateBTAddress()
            {
                try
                {
                    var pen = _pen as IPenProperties;
                    // Follows the same pattern as the discovery state: in-progress errors are
                    // rethrown for the retry path, and other failures store null, which shows as
                    // an empty box.
                    _UIValues.BtAddress = (string)pen.GetProperty(PropertyID.PROP_BT_ADDRESS);
                }
                catch (PenException ex)
                {
                    if (ex.ErrorCode == Evmetix.Live.PenAccess.Common.PEN_ERROR.PEN_GENERAL_PEN_IN_PROGRESS)
                        throw;
                    else
                        _UIValues.BtAddress = null;
                }
                catch
                {
                    _UIValues.BtAddress = null;
                }
            }

            /// <summary>
            /// Save Bluetooth Discovery Settings to pen.   
            /// </summary>
            /// <returns></returns>
            private void SaveBluetoothDiscoverySettings()
            {
                try
                {
                    var pen = _pen as IPenProperties;
                    if (pen != null)
                    {
                        // Always writes true, so the button only switches discovery on. A pen
                        // without IPenProperties is skipped, and errors are only logged so the
                        // state read that follows still runs.
                        pen.SetProperty(PropertyID.PROP_BT_DISCOVERABILITY_ON, true);
                    }
                }
                catch (System.Exception ex)
                {
                    CommonLogging.FileLoggerImpl.Instance.error("Failed to set Bluetooth Discovery property", ex);
                }
            }

            #endregion

            #region Private events

            private void buttonBTDisc_Click(object sender, EventArgs e)
            {
                // The worker writes the setting and then re-reads the state, and the completion
                // callback refreshes the displayed values; this overload takes a worker with no
                // result.
                _bindedUserCtrl.UpdateUIAsync(
                              () =>
                              {
                                  SaveBluetoothDiscoverySettings();
                                  UpdateBluetoothDiscoveryState();
                              },
                              (res) =>
                              {
                                  UpdateUIValues();
                              }
                          );
            }

            private void buttonFactoryReset_Click(object sender, EventArgs e)
            {
                // The reset is offered only for pens implementing IPenMaintenance, and the
                // confirmation dialog is shown on the calling thread before any worker starts. A
                // failure is only logged, and the empty completion callback leaves the displayed
                // values as they were.
                var  penMaint = _pen as IPenMaintenance;
                if (penMaint != null)
                {
                    if (MessageBox.Show(penDirectorApp.LocalizationManager.GetString("IDS_FACTORY_RESET_MESSAGE"),
                        penDirectorApp.LocalizationManager.GetString("ID_MAIN_TITLE"),
                        MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                    {
                        _bindedUserCtrl.UpdateUIAsync(
                        () =>
                        {
                            try
                            {
                                penMaint.FactoryReset();

                            }
                            catch (Exception ex)
                            {
                                CommonLogging.FileLoggerImpl.Instance.error("Failed to reset pen to factory settings", ex);
                            }
                        },
                       (res) =>
                       {
                       });
                    }
                }
            }

            private void btnSetShipmentMode_Click(object sender, EventArgs e)
            {
                _bindedUserCtrl.UpdateUIAsync(
                              () =>
                              {
                                  TransactionsShipmentModeTrans shipmentModeTrans = null;
                                  try
                                  {
                                      if (_pen != null)
                                      {
                                          // The record carries the pen title as PenId, the
                                          // firmware version and the battery level. Its status
                                          // becomes SUCCESS only if setting the shipment mode
                                          // property returns without throwing.
                                          shipmentModeTrans = new TransactionsShipmentModeTrans();
                                          ((ShipmentModeTransactionType)shipmentModeTrans).Common = new PenMeta();
                                          ((ShipmentModeTransactionType)shipmentModeTrans).Common.PenId = this.GetPenTitle();
                                          ((ShipmentModeTransactionType)shipmentModeTrans).Firmware = _pen.GetFirmareVersion();

                                          // A failed battery read falls back to the localized
                                          // not-available text, so it does not stop shipment mode
                                          // from being set.
                                          try
                                          {
                                              ((ShipmentModeTransactionType)shipmentModeTrans).BatteryLevel = _pen.GetBatteryStatus().ToString();
                                          }
                                          catch
                                          {
                                              ((ShipmentModeTransactionType)shipmentModeTrans).BatteryLevel = penDirectorApp.LocalizationManager.GetString("IDS_NA");
                                          }
                                          (_pen as Evmetix.Live.PenAccess.Client.IPenProperties).SetProperty(PropertyID.PROP_SHIPMENT_MODE, true);

                                          ((ShipmentModeTransactionType)shipmentModeTrans).Common.Status = StatusType.SUCCESS;
                                      }
                                  }
                                  catch (Exception ex)
                                  {
                                      // Any other failure in building the record or setting the
                                      // mode is logged with _penSerial, and the status becomes
                                      // FAILED.
                                      CommonLogging.FileLoggerImpl.Instance.error(String.Format("Failed to set shipment mode for pen {0}", _penSerial), ex);
                                      ((ShipmentModeTransactionType)shipmentModeTrans).Common.Status = StatusType.FAILED;
                                  }
                                  // A created record is logged as a transaction whether it
                                  // succeeded or failed; with a null pen no record is created and
                                  // nothing is logged.
                                  if (shipmentModeTrans != null)
                                  {
                                      JobRouter.Instance.TransactionLog.AddTransaction(shipmentModeTrans);
                                  }
                              },
                              (res) =>
                              {
                              }
                          );
            }

            #endregion

            /// <summary>
            /// The sheet is stored first so later edits can notify it, then the handlers are
            /// attached and the flag is reset. Registering as the control's PenInfo lets language
            /// changes unbind and rebind this object's handlers.
            /// </summary>
            public override void BindUserControls(IPagesSheet sheet)
            {
                this._pagesOwner = sheet;
                BindControls();
                this._isModified = false;
                _bindedUserCtrl.PenInfo = this;                      
            }

            public override void BindControls()
            {
                // Uses += with no guard, so calling BindControls twice without UnbindControls in
                // between would attach each handler twice; the language handler unbinds before
                // rebinding for that reason.
                _bindedUserCtrl.btnShipmentMode.Click += btnSetShipmentMode_Click;
                _bindedUserCtrl.buttonBTDisc.Click += buttonBTDisc_Click;
                _bindedUserCtrl.buttonFactoryReset.Click += buttonFactoryReset_Click;
            }

            public override void UnbindControls()
            {
                // The new delegate instances still remove the handlers attached in BindControls,
                // because delegate equality compares the target and the method.
                _bindedUserCtrl.btnShipmentMode.Click -= new System.EventHandler(btnSetShipmentMode_Click);
                _bindedUserCtrl.buttonBTDisc.Click -= new System.EventHandler(buttonBTDisc_Click);
                _bindedUserCtrl.buttonFactoryReset.Click -= new System.EventHandler(buttonFactoryReset_Click);
            }

            public override IPenSettingsLayout GetBindedCtrl()
            {
                return _bindedUserCtrl;
            }

            public override bool IsInErrorMode()
            {
                // Error state and message both come from ErrorPenPropertiesHelper, applied to the
                // same pen.
                return ErrorPenPropertiesHelper.IsInErrorMode(_pen);
            }

            public override string ErrorMessage
            {
                get
                {
                    return ErrorPenPropertiesHelper.ErrorMessage(_pen);
                }
            }

            public override bool TryToRecover()
            {
                try
                {
                    IErrorPen errorPen = _pen as IErrorPen;
                    // Returns false only when Recover reports something other than PEN_SUCCESS. It
                    // returns true when the pen is not an IErrorPen, already reports success, or
                    // when reading the error throws.
                    if (errorPen != null && errorPen.GetError() != PEN_ERROR.PEN_SUCCESS)
                    {
                        return errorPen.Recover() == PEN_ERROR.PEN_SUCCESS;
                    }
                }
                catch (Exception ex)
                {
                    CommonLogging.FileLoggerImpl.Instance.error("Failed to get pen error state", ex);
                }
                return true;
            }

           public override void DisableDataChange()
            {
                // Disables the value labels and the discovery and reset buttons; the visibility of
                // the shipment button still follows the settings.
                _bindedUserCtrl.UpdateControlsState(false);
            }

            /// <summary>
            /// Filled by GetPenSerial and used as the key for the local strokes lookup.
            /// </summary>
            private string _cachedSerial = "";
            /// <summary>
            /// Come variables for modified flaging
            /// </summary>
            private bool _isModified = false;
            /// <summary>
            /// Every pen call in this class goes through this reference, cast to the needed
            /// interface on each use.
            /// </summary>
            private IPen _pen = null;
            private TigerPenSettingsCtrl _bindedUserCtrl;
            /// <summary>
            /// Null while unbound, which stops SetPageModified and UpdateInfo from notifying a
            /// sheet.
            /// </summary>
            private IPagesSheet _pagesOwner = null;
        }

        #endregion

        #region Public methods

        /// <summary>
        /// The control subscribes to language changes and then calls the handler once to set the
        /// initial texts. A LanguageException is shown in a message box and leaves the control in
        /// the state it reached.
        /// </summary>
        public TigerPenSettingsCtrl()
        {
            try
            {
                InitializeComponent();
                this._localizationManager = penDirectorApp.LocalizationManager;
                this._localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
                localizationManager_ChangeLanguage();
                // The single loading animation is attached to the status group box, which is why
                // show and hide calls must stay paired.
                loadingAnimationControl.createLoadingAnimationControl(grbPenStatus);
            }
            catch (LanguageException err)
            {
                MessageBox.Show(err.Message);
            }
        }

        public PenSettingsInfo PenInfo
        {
            set
            {
                // Set-only; the language handler reads it to unbind and rebind the current pen
                // info's handlers.
                _penSettingInfo = value;
            }
        }

        /// <summary>
        /// Clear data regard on current data 
        /// </summary>
        public void ClearValues()
        {
            // Disables the controls and blanks all three displayed values, including the Bluetooth
            // address.
            this.UpdateControlsState(false);
            this.lblBatteryStatusValue.Text = "";
            this.lblPenClockValue.Text = "";
            this.textBoxBtAddress.Text = "";
        }
        
        /// <summary>
        /// Update controls state
        /// </summary>
        public void UpdateControlsState(bool ControlEnable)
        {
            // The labels and the reset button follow the argument directly.
            this.lblBatteryStatusValue.Enabled = ControlEnable;
            this.lblPenClockValue.Enabled = ControlEnable;

            // The shipment button's visibility comes only from the ShipmentModeVisible setting,
            // whatever the argument is. Each setting is unboxed with a cast, which throws if the
            // value is not a boxed bool.
            this.btnShipmentMode.Visible = (bool)penDirectorSettings.Instance.GetProperty("ShipmentModeVisible");
            
            var isDemoMode = (bool)penDirectorSettings.Instance.GetProperty("PenAccessEnabled");
            // The discovery button needs both the BTOnOffEnabled setting and the argument; for
            // example, with the setting false it stays disabled even after a successful load.
            this.buttonBTDisc.Enabled = (bool)penDirectorSettings.Instance.GetProperty("BTOnOffEnabled") && ControlEnable;            
            this.buttonFactoryReset.Enabled = ControlEnable;
        }

        /// <summary>
        /// Created once per control at field initialization and attached to the group box in the
        /// constructor.
        /// </summary>
        private LoadingAnimationControl loadingAnimationControl = new LoadingAnimationControl();

        public void ShowLoadingAnimation()
        {
            loadingAnimationControl.ShowLoadingAnimation();
        }

        public void HideLoadingAnimation()
        {
            loadingAnimationControl.HideLoadingAnimation();
        }

        public UserControl GetAdditionalLayout()
        {
            // The control itself is the additional layout that the settings page hosts.
            return this;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Localization
        /// </summary>
        private void localizationManager_ChangeLanguage()
        {
            try
            {               
                // Handlers are detached before relabeling and reattached in finally, so a language
                // switch never doubles the click handlers, even if a lookup fails.
                if (_penSettingInfo != null)
                {
                    this._penSettingInfo.UnbindControls();
                }

                // A failing string lookup is swallowed by the empty catch; texts set before the
                // failure keep their new values and the rest keep their old ones.
                grbPenStatus.Text = this._localizationManager.GetString("ID_PENSETTINGS_PEN_GROUP1");
                lblBatteryStatus.Text = this._localizationManager.GetString("ID_PENSETTINGS_BATT_STATUS");
                lblPenClock.Text = this._localizationManager.GetString("ID_PENSETTINGS_PEN_CLOCK");
                buttonBTDisc.Text = this._localizationManager.GetString("ID_PENSETTINGS_BTDISC_ON_OFF_ENABLED");
                labelBtAddress.Text = this._localizationManager.GetString("ID_PENSETTINGS_BT_ADDRESS");
                buttonFactoryReset.Text = this._localizationManager.GetString("ID_PENSETTINGS_FACTORY_RESET");
                btnShipmentMode.Text = this._localizationManager.GetString("ID_PENSETTINGS_SHIPMENT_MODE");
            }
            catch
            {
            }
            finally
            {
                if (_penSettingInfo != null)
                {
                    this._penSettingInfo.BindControls();
                }
            }
        }

        #endregion

        #region Private members

        /// <summary>
        /// Handle de languages
        /// </summary>
        private LanguageManager _localizationManager;

        /// <summary>
        /// Information that the PavaPageSheet hold
        /// </summary>
        private penDirector.PenSettingsInfo _penSettingInfo;

        #endregion

        #region Clean up code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Releases the designer container only when disposing from code and the container
            // exists.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // The base Dispose also releases the child controls, including the group box and its
            // contents.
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
            this.btnShipmentMode = new System.Windows.Forms.Button();
            this.buttonFactoryReset = new System.Windows.Forms.Button();
            this.buttonBTDisc = new System.Windows.Forms.Button();
            this.textBoxBtAddress = new System.Windows.Forms.TextBox();
            this.labelBtAddress = new System.Windows.Forms.Label();
            this.lblPenClockValue = new System.Windows.Forms.Label();
            this.lblBatteryStatusValue = new System.Windows.Forms.Label();
            this.lblPenClock = new System.Windows.Forms.Label();
            this.lblBatteryStatus = new System.Windows.Forms.Label();
            this.grbPenStatus.SuspendLayout();
            this.SuspendLayout();
            // 
            // grbPenStatus
            // 
            this.grbPenStatus.Controls.Add(this.btnShipmentMode);
            this.grbPenStatus.Controls.Add(this.buttonFactoryReset);
            this.grbPenStatus.Controls.Add(this.buttonBTDisc);
            this.grbPenStatus.Controls.Add(this.textBoxBtAddress);
            this.grbPenStatus.Controls.Add(this.labelBtAddress);
            this.grbPenStatus.Controls.Add(this.lblPenClockValue);
            this.grbPenStatus.Controls.Add(this.lblBatteryStatusValue);
            this.grbPenStatus.Controls.Add(this.lblPenClock);
            this.grbPenStatus.Controls.Add(this.lblBatteryStatus);
            this.grbPenStatus.Location = new System.Drawing.Point(0, 3);
            this.grbPenStatus.Name = "grbPenStatus";
            this.grbPenStatus.Size = new System.Drawing.Size(370, 165);
            this.grbPenStatus.TabIndex = 0;
            this.grbPenStatus.TabStop = false;
            this.grbPenStatus.Text = "Pen status";
            // 
            // btnShipmentMode
            // 
            this.btnShipmentMode.Location = new System.Drawing.Point(11, 129);
            this.btnShipmentMode.Name = "btnShipmentMode";
            this.btnShipmentMode.Size = new System.Drawing.Size(156, 23);
            this.btnShipmentMode.TabIndex = 20;
            this.btnShipmentMode.Text = "Set shipment mode";
            this.btnShipmentMode.UseVisualStyleBackColor = true;
            this.btnShipmentMode.Visible = false;
            // 
            // buttonFactoryReset
            // 
            this.buttonFactoryReset.Location = new System.Drawing.Point(251, 129);
            this.buttonFactoryReset.Name = "buttonFactoryReset";
            this.buttonFactoryReset.Size = new System.Drawing.Size(102, 25);
            this.buttonFactoryReset.TabIndex = 21;
            this.buttonFactoryReset.Text = "Factory reset";
            this.buttonFactoryReset.UseVisualStyleBackColor = true;
            // 
            // buttonBTDisc
            // 
            this.buttonBTDisc.Location = new System.Drawing.Point(197, 53);
            this.buttonBTDisc.Name = "buttonBTDisc";
            this.buttonBTDisc.Size = new System.Drawing.Size(156, 23);
            this.buttonBTDisc.TabIndex = 14;
            this.buttonBTDisc.Text = "Enable bluetooth discovery";
            this.buttonBTDisc.UseVisualStyleBackColor = true;
            // 
            // textBoxBtAddress
            // 
            this.textBoxBtAddress.Location = new System.Drawing.Point(154, 88);
            this.textBoxBtAddress.Name = "textBoxBtAddress";
            this.textBoxBtAddress.ReadOnly = true;
            this.textBoxBtAddress.Size = new System.Drawing.Size(199, 20);
            this.textBoxBtAddress.TabIndex = 17;
            // 
            // labelBtAddress
            // 
            this.labelBtAddress.AutoSize = true;
            this.labelBtAddress.Location = new System.Drawing.Point(8, 93);
            this.labelBtAddress.Name = "labelBtAddress";
            this.labelBtAddress.Size = new System.Drawing.Size(95, 13);
            this.labelBtAddress.TabIndex = 16;
            this.labelBtAddress.Text = "Bluetooth address:";
            // 
            // lblPenClockValue
            // 
            this.lblPenClockValue.AutoSize = true;
            this.lblPenClockValue.Location = new System.Drawing.Point(121, 37);
            this.lblPenClockValue.Name = "lblPenClockValue";
            this.lblPenClockValue.Size = new System.Drawing.Size(0, 13);
            this.lblPenClockValue.TabIndex = 11;
            // 
            // lblBatteryStatusValue
            // 
            this.lblBatteryStatusValue.AutoSize = true;
            this.lblBatteryStatusValue.Location = new System.Drawing.Point(121, 17);
            this.lblBatteryStatusValue.Name = "lblBatteryStatusValue";
            this.lblBatteryStatusValue.Size = new System.Drawing.Size(0, 13);
            this.lblBatteryStatusValue.TabIndex = 1;
            // 
            // lblPenClock
            // 
            this.lblPenClock.AutoSize = true;
            this.lblPenClock.Location = new System.Drawing.Point(8, 39);
            this.lblPenClock.Name = "lblPenClock";
            this.lblPenClock.Size = new System.Drawing.Size(58, 13);
            this.lblPenClock.TabIndex = 10;
            this.lblPenClock.Text = "Pen clock:";
            // 
            // lblBatteryStatus
            // 
            this.lblBatteryStatus.AutoSize = true;
            this.lblBatteryStatus.Location = new System.Drawing.Point(8, 17);
            this.lblBatteryStatus.Name = "lblBatteryStatus";
            this.lblBatteryStatus.Size = new System.Drawing.Size(74, 13);
            this.lblBatteryStatus.TabIndex = 0;
            this.lblBatteryStatus.Text = "Battery status:";
            // 
            // TigerPenSettingsCtrl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grbPenStatus);
            this.Name = "TigerPenSettingsCtrl";
            this.Size = new System.Drawing.Size(379, 174);
            this.grbPenStatus.ResumeLayout(false);
            this.grbPenStatus.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// Designer-managed fields; the pen info reaches the value controls and buttons through
        /// these names, so renaming them affects binding and refresh.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox grbPenStatus;
        private System.Windows.Forms.Label lblPenClockValue;
        private System.Windows.Forms.Label lblBatteryStatusValue;
        private System.Windows.Forms.Label lblPenClock;
        private System.Windows.Forms.Label lblBatteryStatus;
        private System.Windows.Forms.Label labelBtAddress;
        private System.Windows.Forms.TextBox textBoxBtAddress;
        private System.Windows.Forms.Button buttonBTDisc;
        private System.Windows.Forms.Button buttonFactoryReset;
        private System.Windows.Forms.Button btnShipmentMode;

        #endregion
    }
}
