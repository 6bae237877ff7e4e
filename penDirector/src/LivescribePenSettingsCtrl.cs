/*
 * A WinForms user control that shows a pen's battery level, used memory, clock and owner details,
 * and lets the user change auto power-off, the low-battery alert level and the owner fields. The
 * nested LivescribePenInfo drives one instance of the control. UpdateInfo reads the pen through
 * optional interfaces into _UIValues inside a work delegate, then copies those values to the
 * controls in a completion delegate that receives the work result. Edit handlers mark the owning
 * pages sheet as modified, and SaveInfo writes the edits back. BindUserControls must run before
 * refreshes, because the modify handlers attach only while an owner sheet is set.
 */
using System;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using CommonLogging;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using penDirectorLogic;

namespace penDirector
{
	public partial class LivescribePenSettingsCtrl : UserControl, IPenSettingsLayout
	{
		/// <summary>
		/// Shared localization manager; the constructor subscribes to its ChangeLanguage event so
		/// that labels and combo texts are rebuilt.
		/// </summary>
		LanguageManager _localizationManager;
		/// <summary>
		/// Pen info object bound to this control, or null. The language handler uses it to detach
		/// and reattach event handlers around relabeling.
		/// </summary>
		PenSettingsInfo _penSettingInfo;
        /// <summary>
        /// Last auto power-off list passed to FillComboAutopower, kept so a language change can
        /// rebuild the combo. It stays null until the first successful read.
        /// </summary>
        int[] _latestAutoPowerValues;
		/// <summary>
		/// Loading overlay; the constructor attaches it to the pen status group box.
		/// </summary>
		private LoadingAnimationControl loadingAnimationControl = new LoadingAnimationControl();
		#region Controls

		/// <summary>
		/// At this point _penSettingInfo is still null, so the language call relabels without
		/// unbinding anything. _latestAutoPowerValues is also null, so the auto power combo stays
		/// empty until a pen refresh fills it.
		/// </summary>
		public LivescribePenSettingsCtrl()
		{
			try
			{
				InitializeComponent();

                _localizationManager = penDirectorApp.LocalizationManager;
                _localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
                localizationManager_ChangeLanguage();

				loadingAnimationControl.createLoadingAnimationControl(grbPenStatus);
			}
			catch (LanguageException langException)
			{
                MessageBox.Show(langException.Message);
			}

            // Runs outside the try block, so the alert-level combo is filled even when a
            // LanguageException stopped the setup above.
            FillComboNotificationPower();
		}

        /// <summary>
        /// Write-only property. It is set by BindUserControls and cleared by UnbindUserControls.
        /// </summary>
        public PenSettingsInfo PenInfo { set { _penSettingInfo = value; } }

        /// <summary>
        /// Disables the controls and blanks every value. Combos keep their items, and only their
        /// selection is reset to the first entry.
        /// </summary>
        public void ClearValues()
        {
            UpdateControlsState(false);
            lblBatteryStatusValue.Text = "";
            lblUsedMemoryValue.Text = "";
            lblPenClockValue.Text = "";
            edtFirstName.Text = "";
            edtlLastName.Text = "";
            edtMobilePhoneNo.Text = "";
            edtEmailAddress.Text = "";
			// The auto power combo has no items until a refresh supplies supported values, so
			// setting SelectedIndex = 0 on an empty list would throw.
			if (cmbAutoPowerOff.Items.Count > 0) cmbAutoPowerOff.SelectedIndex = 0;
			if (cmbBatteryNotifyLevel.Items.Count > 0) cmbBatteryNotifyLevel.SelectedIndex = 0;
        }

        /// <summary>
        /// Each editable control is enabled only when its application setting flag and
        /// ControlEnable are both true. The owner text boxes share the single PenOwnerDataEnabled
        /// flag.
        /// </summary>
        public void UpdateControlsState(bool ControlEnable)
        {
            lblBatteryStatusValue.Enabled = ControlEnable;
            lblUsedMemoryValue.Enabled = ControlEnable;
            btnClearPenMemory.Enabled = ControlEnable;
            btnSetPenClock.Enabled = ControlEnable;
            lblPenClockValue.Enabled = ControlEnable;

			bool PenOwnerDataEnabled = (bool)penDirectorSettings.Instance.GetProperty("PenOwnerDataEnabled");
			PenOwnerDataEnabled &= ControlEnable;
			edtFirstName.Enabled = PenOwnerDataEnabled;
			edtlLastName.Enabled = PenOwnerDataEnabled;
            edtMobilePhoneNo.Enabled = PenOwnerDataEnabled;
            edtEmailAddress.Enabled = PenOwnerDataEnabled;

            bool settingKeyValue = (bool)penDirectorSettings.Instance.GetProperty("SetPenClockManEnabled");
            btnSetPenClock.Enabled = settingKeyValue & ControlEnable;

            settingKeyValue = (bool)penDirectorSettings.Instance.GetProperty("DeleteDataFromPenManEnabled");
            btnClearPenMemory.Enabled = settingKeyValue & ControlEnable;

            settingKeyValue = (bool)penDirectorSettings.Instance.GetProperty("AutoPowerEnabled");
            cmbAutoPowerOff.Enabled = settingKeyValue & ControlEnable;

            settingKeyValue = (bool)penDirectorSettings.Instance.GetProperty("BatteryAlertEnabled");
            cmbBatteryNotifyLevel.Enabled = settingKeyValue & ControlEnable;
        }

        /// <summary>
        /// Turns supported off intervals, given in seconds, into localized items. For example, {0,
        /// 900, 7200} gives Never, 15 min and 2 hour. A value outside the seven listed ones, such
        /// as 600, adds no item. A null array leaves the combo and the cached array unchanged.
        /// </summary>
        public void FillComboAutopower(int[] autoPowerValues)
        {
            if (autoPowerValues == null)
            {
                return;
            }
            _latestAutoPowerValues = autoPowerValues;
            cmbAutoPowerOff.Items.Clear();
            foreach (int value in _latestAutoPowerValues)
			{
				if (value == 0)
				{
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_NEVER"), 0));
				}
				else if (value == 900)
				{
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_15MIN"), 900));
				}
				else if (value == 1800)
				{
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_30MIN"), 1800));
				}
				else if (value == 3600)
				{
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_1HOUR"), 3600));
				}
				else if (value == 7200)
				{
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_2HOUR"), 7200));
				}
				else if (value == 14400)
				{
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_4HOUR"), 14400));
				}
				else if (value == 28800)
				{
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_8HOUR"), 28800));
				}
            }
        }
		#endregion //Controls

		#region IPenSettingsLayout Members
		/// <summary>
		/// The control is itself the layout that IPenSettingsLayout hands out.
		/// </summary>
		public UserControl GetAdditionalLayout() {
			return this;
		}
		#endregion

		#region Animation

		public void ShowLoadingAnimation()
		{
			loadingAnimationControl.ShowLoadingAnimation();
		}

		public void HideLoadingAnimation()
		{
			loadingAnimationControl.HideLoadingAnimation();
		}
		#endregion Animation

		#region Localization
		/// <summary>
		/// Item order is fixed: index 0 is None (value 0), then 10% to 60% in steps of 10.
		/// UpdateComboNotificationPower relies on index 3 being 30%.
		/// </summary>
		void FillComboNotificationPower()
		{
			cmbBatteryNotifyLevel.Items.Clear();
			cmbBatteryNotifyLevel.Items.Add(new NotificationItem(_localizationManager.GetString("IDS_NONE"), 0));
            var values = new int[] { 10, 20, 30, 40, 50, 60 };
            for (int i=0;i<values.Length;i++)
			{
				string sLevel = String.Format("{0}%", values[i]);
                cmbBatteryNotifyLevel.Items.Add(new NotificationItem(sLevel, values[i]));
			}
		}

		/// <summary>
		/// The bound info's handlers are detached first, so refilling and reselecting combos here
		/// does not fire SetPageModified and mark the page as edited. The finally block reattaches
		/// them even if a string lookup throws.
		/// </summary>
		void localizationManager_ChangeLanguage()
		{
			try
			{
				if (_penSettingInfo != null)
					_penSettingInfo.UnbindControls();				
				grbPenStatus.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_GROUP1");
				lblBatteryStatus.Text = _localizationManager.GetString("ID_PENSETTINGS_BATT_STATUS");
				lblLowBattery.Text = _localizationManager.GetString("ID_PENSETTINGS_PNOTIFICATION_LEVEL");
				lblUsedMemory.Text = _localizationManager.GetString("ID_PENSETTINGS_USED_MEMORY");
				lblPenClock.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_CLOCK");
				lblAutoPowerOff.Text = _localizationManager.GetString("ID_PENSETTINGS_AUTOPOWER");
				grbPenOwnerData.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_GROUP2");

				lblFirstName.Text = _localizationManager.GetString("ID_PENSETTINGS_FIRSTNAME");
				lblLastName.Text = _localizationManager.GetString("ID_PENSETTINGS_LASTNAME");
				lblEmailAddress.Text = _localizationManager.GetString("ID_PENSETTINGS_EMAIL");
				lblMobilePhoneNo.Text = _localizationManager.GetString("ID_PENSETTINGS_MPHONE");
                btnClearPenMemory.Text = _localizationManager.GetString("ID_PENSETTINGS_DELETE_ALL");
				btnSetPenClock.Text = _localizationManager.GetString("ID_PENSETTINGS_SET_PEN_CLOCK");
				// Selections are kept by index across the refill. SelectedIndex -1 (no selection)
				// is restored as is. If the rebuilt list is shorter, the setter throws and the
				// empty catch ends relabeling early.
				int sel = cmbAutoPowerOff.SelectedIndex;
                FillComboAutopower(_latestAutoPowerValues);
				cmbAutoPowerOff.SelectedIndex = sel;
				sel = cmbBatteryNotifyLevel.SelectedIndex;
				FillComboNotificationPower();
				cmbBatteryNotifyLevel.SelectedIndex = sel;
			}
			catch
			{
			}
			finally
			{
				if (_penSettingInfo != null)
					_penSettingInfo.BindControls();				
			}
		}
		#endregion Localization

		#region PenInfo

		#region PenProperty plugin
		/// <summary>
		/// Binds one pen to one LivescribePenSettingsCtrl. Pen reads and writes happen in delegates
		/// passed to UpdateUIAsync, and the results are applied to the controls in the completion
		/// delegates.
		/// </summary>
		public class LivescribePenInfo : PafPenSettingsInfo
		{
			/// <summary>
			/// True after the first user edit since the last refresh, save or bind. Reported
			/// through IsModified.
			/// </summary>
			bool _isModified;
			LivescribePenSettingsCtrl _bindedUserCtrl;
			IPen _pen;
			/// <summary>
			/// Sheet that receives SetModified and SetNotModified calls. While it is null, the
			/// modify handlers are neither attached nor detached.
			/// </summary>
			IPagesSheet _pagesOwner;
			/// <summary>
			/// Serial read once from the pen by GetPenSerial and reused afterwards.
			/// </summary>
			string _cachedSerial = "";

			public LivescribePenInfo(IPen pen, LivescribePenSettingsCtrl userCtrl, PenSettingsTab settingsTab)
				: base(settingsTab, pen)
			{
				_bindedUserCtrl = userCtrl;
                _pen = pen;
                GetPenTitleAsync(pen);
            }

			/// <summary>
			/// This plugin always reports that the new info is unchanged.
			/// </summary>
			public override bool InfoChanged(object newInfo)
			{
				// This "special" information is never changed!
				return false;
			}

			/// <summary>
			/// Any refresh still running is aborted before a new one starts, so two refreshes never
			/// write _UIValues at once. The abort path hides the overlay before it is shown again.
			/// </summary>
			public override void UpdateInfo()
			{
                if (_bindedUserCtrl == null)
					return;

				// Clearing current items values
				_bindedUserCtrl.ClearValues();
				// Reseting flags about control was modified by user
				_isModified = false;
                if (_pagesOwner != null)
                {
                    _pagesOwner.SetNotModified();
                }

                // _currentRunningThread holds the thread returned by the previous UpdateUIAsync
                // call.
                if (_currentRunningThread != null && _currentRunningThread.IsAlive)
                {
                    _currentRunningThread.Abort();
                    _bindedUserCtrl.HideLoadingAnimation();
                }
				_bindedUserCtrl.ShowLoadingAnimation();
                _currentRunningThread = _bindedUserCtrl.UpdateUIAsync( () =>
                {
					try
					{
						// Pens without IPenAutoPower, or whose supported-values query throws, get
						// IsOffSupportedFillOK false. The completion step then hides the auto
						// power label and combo.
						var offSupported = _pen as IPenAutoPower;
						if (offSupported != null)
						{
							try
							{
                                _UIValues.OffSupportedValues = offSupported.GetOffSupportedValues();
                                _UIValues.IsOffSupportedFillOK = true;
                            }
							catch
							{
								_UIValues.IsOffSupportedFillOK = false;
							}
						}
						else
                            _UIValues.IsOffSupportedFillOK = false;

						// Modify handlers are detached before values are reloaded, so the
						// programmatic text and selection changes in the completion step are not
						// counted as user edits. BindThoseThatModify reattaches them at the end.
						UnbindThoseThatModify();
						UpdatePenInfo();
						UpdatePenOwnerInfo();
                        UpdateComboAutopower();
					}
					catch (PenException e)
					{
						FileLoggerImpl.Instance.error("Failed to update pen information", e);
						if (e.ErrorCode == PEN_ERROR.PEN_COMM_TIMEOUT)
						{
							return UpdateInfoResult.InProgressError;
						}
					}
					catch (Exception ex)
					{
						FileLoggerImpl.Instance.error("Failed to update pen information", ex);
						return UpdateInfoResult.OtherError;
					}
					return UpdateInfoResult.Succes;
				}, 
				(res) =>
				{
					try
					{
                        _bindedUserCtrl.cmbAutoPowerOff.Visible = _UIValues.IsOffSupportedFillOK;
                        _bindedUserCtrl.lblAutoPowerOff.Visible = _UIValues.IsOffSupportedFillOK;
                        if(_UIValues.IsOffSupportedFillOK)
					    {
							_bindedUserCtrl.FillComboAutopower(_UIValues.OffSupportedValues);
					    }
						
						switch (res.Result)
						{
							// Retries by clearing the controls and starting a whole new
							// UpdateInfo. This repeats for as long as reads keep timing out.
							case UpdateInfoResult.InProgressError:
								_bindedUserCtrl.ClearValues();
								UpdateInfo();
								return;

							// Success and general failure are handled the same way: controls are
							// enabled and whatever _UIValues holds is shown. Afterwards the
							// modified state is reset and the modify handlers are reattached.
							case UpdateInfoResult.Succes:
							case UpdateInfoResult.OtherError:
								_bindedUserCtrl.UpdateControlsState(true);
                                UpdateComboNotificationPower();
                                UpdateUIValues();
							    _settingsTab.UpdateComboItems();
							    _isModified = false;
							    if (_pagesOwner != null)
								    _pagesOwner.SetNotModified();
							    BindThoseThatModify();
						        break;
						}

					}
					finally
					{
						_bindedUserCtrl.HideLoadingAnimation();
					}
				});
			}
		    /// <summary>
		    /// Copies the cached pen values into the controls. It is called from completion
		    /// delegates only, after the matching work delegate has filled _UIValues.
		    /// </summary>
		    private void UpdateUIValues()
		    {
			    _bindedUserCtrl.lblBatteryStatusValue.Text = _UIValues.BatteryStatus;
			    _bindedUserCtrl.lblUsedMemoryValue.Text = _UIValues.UsedMemory;
			    _bindedUserCtrl.lblPenClockValue.Text = _UIValues.PenTime;

			    _bindedUserCtrl.edtEmailAddress.Text = _UIValues.Email = _UIValues.Email ;
			    _bindedUserCtrl.edtMobilePhoneNo.Text = _UIValues.Phone = _UIValues.Phone ;

			    // The stored owner name is "first,last", split at the first comma only. For
			    // example, "Ann,Lee,Jr" gives first "Ann" and last "Lee,Jr", and "Ann" gives an
			    // empty last name. A null name leaves both boxes as they are.
			    if (_UIValues.Name != null)
			    {
				    string[] names = _UIValues.Name.Split(new char[] { ',' }, 2); // Take in account the max 2 splits !
				    _bindedUserCtrl.edtFirstName.Text = names[0];
				    if (names.Length > 1)
					    _bindedUserCtrl.edtlLastName.Text = names[1];
				    else
					    _bindedUserCtrl.edtlLastName.Text = "";
			    }

			    // Selects the item whose seconds equal the cached interval. If no item matches,
			    // the current selection stays unchanged.
			    foreach (AutoPowerItem item in _bindedUserCtrl.cmbAutoPowerOff.Items)
				    if (_UIValues.Autopower == item.AutoPowerTime)
				    {
					    _bindedUserCtrl.cmbAutoPowerOff.SelectedItem = item;
					    break;
				    }
                _bindedUserCtrl.lblAutoPowerOff.Visible = _UIValues.IsOffSupportedFillOK;
                _bindedUserCtrl.cmbAutoPowerOff.Visible = _UIValues.IsOffSupportedFillOK; 
                UpdateComboNotificationPower();
            }
			public override void UpdateMemoryInfo()
			{
				UpdateMemoryStatusInfo();
			}

            public override void UpdateSpecificInfo()
            {
            }
            		
			/// <summary>
			/// Only SetPageModified sets this flag. Refreshes, binds and saves clear it.
			/// </summary>
			public override bool IsModified()
			{
				return _isModified;
			}

			/// <summary>
			/// Control values are captured before the asynchronous work starts, so the work
			/// delegate uses only these locals. The alert level goes straight into the application
			/// settings and is never written to the pen. The other values are written to the pen,
			/// read back, and shown again in the completion step.
			/// </summary>
			public override void SaveInfo()
			{
				AutoPowerItem autopowerItem = _bindedUserCtrl.cmbAutoPowerOff.SelectedItem as AutoPowerItem;
				NotificationItem notificationItem = _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedItem as NotificationItem;
				string fullName = _bindedUserCtrl.edtFirstName.Text.Trim();
				string lastName = _bindedUserCtrl.edtlLastName.Text;
				string email = _bindedUserCtrl.edtEmailAddress.Text;
				string phone = _bindedUserCtrl.edtMobilePhoneNo.Text;

                // A field is written only while it is both enabled and visible. Disabled owner
                // fields therefore do not overwrite what the pen holds. The last name has no flag
                // of its own and follows the first name's flag inside the combined name.
                bool firstNameVisible = _bindedUserCtrl.edtFirstName.Enabled && _bindedUserCtrl.edtFirstName.Visible;
                bool emailVisible = _bindedUserCtrl.edtEmailAddress.Enabled && _bindedUserCtrl.edtEmailAddress.Visible;
                bool phoneVisible = _bindedUserCtrl.edtMobilePhoneNo.Enabled && _bindedUserCtrl.edtMobilePhoneNo.Visible;

                SaveNotificationPower(notificationItem);
                _settingsTab.UpdateUIAsync(() =>
                {
                    SavePenOwnerInfo(fullName, lastName, email, phone, firstNameVisible, emailVisible, phoneVisible);
					SaveAutoPowerOff(autopowerItem);                    
                    _isModified = false;
                    UpdatePenOwnerInfo();
                    UpdateComboAutopower();
                }, 
                (res) =>
                {
                    _settingsTab.UpdateComboItems();
                    UpdateUIValues();
                });
			}

			/// <summary>
			/// Returns the cached serial once one has been read. If the pen is null or GetId
			/// throws, the failure is logged where relevant, nothing is cached, and "" is returned,
			/// so the next call tries again.
			/// </summary>
			public override string GetPenSerial()
			{
				try
				{
					if (_cachedSerial == "")
					{
						if (_pen != null)
						{
							var id = _pen.GetId();
							return _cachedSerial = id;
						}
					}
					else
						return _cachedSerial;
				}
				catch (Exception e)
				{
					FileLoggerImpl.Instance.error("Failed to get pen serial", e);
				}
				return "";
			}

			/// <summary>
			/// Built from the base class's _penSerial and _penOwner. SavePenOwnerInfo updates
			/// _penOwner, so the title follows a saved owner name.
			/// </summary>
			public override string GetPenTitle()
			{
				return penDirectorLogic.Utils.FormatPenIdPlusPenOwner(_penSerial, _penOwner);
			}

			/// <summary>
			/// The owner is stored before BindControls runs, because BindThoseThatModify returns
			/// early without one. PenInfo is set last so that language changes unbind and rebind
			/// this object.
			/// </summary>
			public override void BindUserControls(IPagesSheet sheet)
			{
				_pagesOwner = sheet;
				BindControls();
				_isModified = false;
				_bindedUserCtrl.PenInfo = this;
			}

			public override void UnbindUserControls()
			{
				// The handlers are detached while the owner is still set, because
				// UnbindThoseThatModify does nothing without one.
				UnbindControls();
				_pagesOwner = null;
				_bindedUserCtrl.PenInfo = null;
			}

            /// <summary>
            /// Every edit control routes to SetPageModified. It must be paired with
            /// UnbindThoseThatModify, because each extra += adds another subscription.
            /// </summary>
            void BindThoseThatModify()
			{
				if (_pagesOwner == null)
					return;

                _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndexChanged += new EventHandler(SetPageModified);
                _bindedUserCtrl.cmbBatteryNotifyLevel.TextChanged += new EventHandler(SetPageModified);

                _bindedUserCtrl.cmbAutoPowerOff.SelectedIndexChanged += new EventHandler(SetPageModified);
                _bindedUserCtrl.cmbAutoPowerOff.TextChanged += new EventHandler(SetPageModified);

                _bindedUserCtrl.edtMobilePhoneNo.TextChanged += new EventHandler(SetPageModified);
                _bindedUserCtrl.edtEmailAddress.TextChanged += new EventHandler(SetPageModified);
                _bindedUserCtrl.edtlLastName.TextChanged += new EventHandler(SetPageModified);
                _bindedUserCtrl.edtFirstName.TextChanged += new EventHandler(SetPageModified);
			}

			/// <summary>
			/// Attaches the two button handlers, then the modify handlers.
			/// </summary>
			public override void BindControls()
			{
                _bindedUserCtrl.btnClearPenMemory.Click += new EventHandler(btnClearPenMemory_Click);
                _bindedUserCtrl.btnSetPenClock.Click += new EventHandler(btnSetPenClock_Click);
                
				BindThoseThatModify();
			}

            void UnbindThoseThatModify()
			{
				if (_pagesOwner == null)
					return;

                // A new delegate for the same instance method compares equal to the attached one,
                // so -= removes the earlier subscription.
                _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndexChanged -= new EventHandler(SetPageModified);
                _bindedUserCtrl.cmbBatteryNotifyLevel.TextChanged -= new EventHandler(SetPageModified);

                _bindedUserCtrl.cmbAutoPowerOff.SelectedIndexChanged -= new EventHandler(SetPageModified);
                _bindedUserCtrl.cmbAutoPowerOff.TextChanged -= new EventHandler(SetPageModified);

                _bindedUserCtrl.edtMobilePhoneNo.TextChanged -= new EventHandler(SetPageModified);
                _bindedUserCtrl.edtEmailAddress.TextChanged -= new EventHandler(SetPageModified);
                _bindedUserCtrl.edtlLastName.TextChanged -= new EventHandler(SetPageModified);
                _bindedUserCtrl.edtFirstName.TextChanged -= new EventHandler(SetPageModified);
			}

			public override void UnbindControls()
			{
                _bindedUserCtrl.btnClearPenMemory.Click -= new EventHandler(btnClearPenMemory_Click);
                _bindedUserCtrl.btnSetPenClock.Click -= new EventHandler(btnSetPenClock_Click);
                
                UnbindThoseThatModify();
			}

			public override IPenSettingsLayout GetBindedCtrl()
			{
				return _bindedUserCtrl;
			}

            /// <summary>
            /// Only the first edit after a reset notifies the sheet, and later edits do nothing
            /// until _isModified is cleared again.
            /// </summary>
            void SetPageModified(object sender, EventArgs e)
			{
				if (!_isModified)
				{
					_isModified = true;
					if (_pagesOwner != null)
					{
						_pagesOwner.SetModified();
					}
				}
			}

			/// <summary>
			/// Only fills _UIValues.Autopower; UpdateUIValues later selects the matching combo
			/// item. When the setting is on, the pen is read, and 0 is used if it lacks
			/// IPenAutoPower. When it is off, the application default is used and the pen is not
			/// queried.
			/// </summary>
			void UpdateComboAutopower()
			{
				int offInterval = 0;
				if ((bool)penDirectorSettings.Instance.GetProperty("AutoPowerEnabled"))
				{
					if (_pen != null)
					{
						var autoPower = _pen as IPenAutoPower;
						if (autoPower != null)
						{
							offInterval = autoPower.GetOffInterval();
						}
					}
					_UIValues.Autopower = offInterval;
				}
				else
				{
					offInterval = penDirectorLogic.Utils.GetDefaultAutoPowerOffInSeconds();
					_UIValues.Autopower = offInterval;
				}
			}

            /// <summary>
            /// Shows the alert level stored in the application settings, not one read from the pen.
            /// A stored value with no matching item, such as 25, falls back to index 3, which is
            /// 30%.
            /// </summary>
            void UpdateComboNotificationPower()
			{                
                int AlertValue = (int)penDirectorSettings.Instance.GetProperty("BatteryAlert");
                bool value_exists = false;
                foreach (NotificationItem item in _bindedUserCtrl.cmbBatteryNotifyLevel.Items)
                {
                    if (item.Value == AlertValue)
                    {
                        value_exists = true;
                        _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedItem = item;
                        break;
                    }
                }
                if (value_exists == false)			
					_bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndex = 3;
			}

			/// <summary>
			/// A battery read failure shows the localized not-available text. Memory and time read
			/// errors are not caught here and reach UpdateInfo's handlers.
			/// </summary>
			void UpdatePenInfo()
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

					UpdateMemoryInfo();
					UpdateTimeInfo();
				}
			}

			/// <summary>
			/// Percentage is rounded up. For example, 300 of 1000 bytes used gives "30 %", and 1 of
			/// 1000 gives 0.1, which is shown as "1 %". When used is not below total, including a
			/// total of 0, the value is 100, so no division by zero happens.
			/// </summary>
			void UpdateMemoryStatusInfo()
			{
				if (_pen != null)
				{
					var memory = _pen as IPenMemory;
                    if (memory == null)
                        return;
					long usedMemory = memory.GetUsedMemory();
				    long totalMemory = memory.GetTotalMemory();
				    double percent=100;
				    if (usedMemory < totalMemory)
				        percent = (((double)usedMemory) / ((double)totalMemory)) * 100;
                    _UIValues.UsedMemory = string.Format("{0} %", (long)Math.Ceiling(percent));
				}
			}

			/// <summary>
			/// The pen clock is taken from the MEMORY_LAST_SESSION_TIME property and shown as a
			/// local long time string.
			/// </summary>
			void UpdateTimeInfo()
			{
                var convertedVal = (DateTime)(_pen as IPenProperties).GetProperty(PropertyID.MEMORY_LAST_SESSION_TIME);
                _UIValues.PenTime = convertedVal.ToLocalTime().ToLongTimeString();
			}

			/// <summary>
			/// Each owner field is read separately. A timeout is rethrown so the refresh can retry,
			/// while any other failure blanks only that field. Nothing is read when owner data is
			/// disabled in the settings.
			/// </summary>
			void UpdatePenOwnerInfo()
			{
				var pen = _pen as IPenProperties;
				if (pen != null)
				{
					if ((bool)penDirectorSettings.Instance.GetProperty("PenOwnerDataEnabled"))
					{
					    try
					    {
                            _UIValues.Email = pen.GetProperty(PropertyID.OWNER_EMAIL) as string;
					    }
					    catch (PenException e)
                        {
						    if (e.ErrorCode == PEN_ERROR.PEN_COMM_TIMEOUT)
						    {
							    throw;
							}
							else
                                _UIValues.Email = null;
						}
						catch
                        {
                            _UIValues.Email = null;
                        }

					    try
					    {
                            _UIValues.Phone = pen.GetProperty(PropertyID.OWNER_MOBILE_PHONE) as string;
					    }
					    catch (PenException e)
                        {
						    if (e.ErrorCode == PEN_ERROR.PEN_COMM_TIMEOUT)
						    {
							    throw;
							}
							else
                                _UIValues.Phone = null;
						}
						catch
                        {
                            _UIValues.Phone = null;
                        }

                        try
                        {
                            _UIValues.Name = pen.GetProperty(PropertyID.OWNER_NAME) as string;
                        }
                        catch (PenException e)
						{
							if (e.ErrorCode == PEN_ERROR.PEN_COMM_TIMEOUT)
							{
								throw;
							}
							else
                                _UIValues.Name = null;
						}
						catch
                        {
                            _UIValues.Name = null;
                        }
					}
				}
			}

			/// <summary>
			/// Does nothing when no item is selected or the pen lacks IPenAutoPower.
			/// </summary>
			void SaveAutoPowerOff(AutoPowerItem item)
			{
				if (_pen != null && item != null)
				{
					var autoPower = _pen as IPenAutoPower;
					if (autoPower != null)
						autoPower.SetOffInterval((int)item.AutoPowerTime);
				}
			}

            void SaveNotificationPower(NotificationItem item)
			{
                if (item != null)
                {
                    penDirectorSettings.Instance.SetProperty("BatteryAlert", item.Value);
                }
			}

            /// <summary>
            /// A non-empty last name is appended after a comma, matching the split in
            /// UpdateUIValues. For example, " Ann " and " Lee " become "Ann,Lee". Each property is
            /// written only if the pen reports having it.
            /// </summary>
            void SavePenOwnerInfo(string fullName, string lastName, string email, string phone, bool firstNameVisible, bool emailVisible, bool phoveVisible)
            {
				if (_pen != null)
				{
					var pen = _pen as IPenProperties;
					if (pen != null)
					{
                        if (lastName.Length > 0)
                        {
                            fullName = string.Format("{0},{1}", fullName, lastName.Trim());
                        }
                        if (firstNameVisible && pen.HasProperty(PropertyID.OWNER_NAME))
						{
							pen.SetProperty(PropertyID.OWNER_NAME, fullName);
                            _penOwner = fullName;
						}
                        if (emailVisible && pen.HasProperty(PropertyID.OWNER_EMAIL))
						{
							pen.SetProperty(PropertyID.OWNER_EMAIL, email);
                        }
                        if (phoveVisible && pen.HasProperty(PropertyID.OWNER_MOBILE_PHONE))
						{
							pen.SetProperty(PropertyID.OWNER_MOBILE_PHONE, phone);
						}
					}
				}
			}

            /// <summary>
            /// Removes the pen's strokes when it supports IPenStrokes, then recomputes the memory
            /// percentage. Failures are logged, and the completion step refreshes the labels either
            /// way.
            /// </summary>
            void btnClearPenMemory_Click(object sender, EventArgs e)
			{
				if (_pen != null)
				{
					_bindedUserCtrl.UpdateUIAsync(() =>
						{
							try
							{
								var strokes = _pen as IPenStrokes;
								if (strokes != null)
								{
									strokes.RemoveStrokes();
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
                                UpdateUIValues();
							}
							catch (Exception ex)
							{
								FileLoggerImpl.Instance.error("Failed to update memory status after strokes deletion", ex);
							}
						});
				}
			}

            /// <summary>
            /// Writes the current UTC time into the pen's MEMORY_LAST_SESSION_TIME property and
            /// reads it back for display. Errors are logged rather than shown to the user.
            /// </summary>
            void btnSetPenClock_Click(object sender, EventArgs e)
			{
                _bindedUserCtrl.UpdateUIAsync(() =>
                    {
				        try
				        {
					        if (_pen != null)
					        {
						        var properties = _pen as IPenProperties;

						        properties.SetProperty(PropertyID.MEMORY_LAST_SESSION_TIME, DateTime.UtcNow);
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

            /// <summary>
            /// Disables every value and edit control through the bound control's
            /// UpdateControlsState.
            /// </summary>
            public override void DisableDataChange()
            {
                _bindedUserCtrl.UpdateControlsState(false);
            }
        }

        #endregion Penproperty plugin
		#endregion PenInfo
	}
}
