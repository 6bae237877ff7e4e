using System;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Util;
using CommonLogging;
using penDirectorLogic;

namespace penDirector
{
	/// <summary>
	/// User control to display pen settings for USB connected pen. 
	/// This user control should be shown within a PenSettingsFormDlg (use Dock='Fill').
	/// </summary>
	public partial class UsbPenSettingsCtrl : UserControl, IPenSettingsLayout
	{
		private LanguageManager _localizationManager;
		private bool _passwordIsSet;
		private PenSettingsInfo _penSettingInfo;
		/// <summary>
		/// Kept so a language change can rebuild the auto-power list with new texts. Null until a
		/// pen has reported its supported values.
		/// </summary>
		private int[] _latestAutoPowerValues;

		/// <summary>
		/// Default Constructor.
		/// </summary>
		public UsbPenSettingsCtrl()
		{
			try
			{
				InitializeComponent();
				_localizationManager = penDirectorApp.LocalizationManager;
				// Subscribes for later changes and applies the current language once right away.
				_localizationManager.ChangeLanguage += new ChangeLanguageEvent(localizationManager_ChangeLanguage);
				localizationManager_ChangeLanguage();
				loadingAnimationControl.createLoadingAnimationControl(grbPenStatus);
			}
			catch (LanguageException lex)
			{
				MessageBox.Show(lex.Message);
			}

			// Placed after the try, so a LanguageException above doesn't skip filling the list.
			FillComboNotificationPower();

			// The user must not see the password
			if ((bool)penDirectorSettings.Instance.GetProperty("BTPinCodeMask"))
				edtCurrentPIN.PasswordChar = '*';
		}

		/// <summary>
		/// Must be binded to PenSettingsInfo.
		/// </summary>
		public PenSettingsInfo PenInfo
		{
			get { return _penSettingInfo; }
			set { _penSettingInfo = value; }
		}

		/// <summary>
		/// LanguageChange event handler; change the UI strings to next language
		/// </summary>
		private void localizationManager_ChangeLanguage()
		{
			try
			{
				// Setting texts and refilling combos fires change events. Handlers are detached
				// first so this doesn't mark the page modified, and they are reattached in finally
				// even if a string lookup throws.
				if (_penSettingInfo != null)
					_penSettingInfo.UnbindControls();
			
				grbPenStatus.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_GROUP1"); 
				lblBatteryStatus.Text = _localizationManager.GetString("ID_PENSETTINGS_BATT_STATUS");
				lblLowBattery.Text = _localizationManager.GetString("ID_PENSETTINGS_PNOTIFICATION_LEVEL");
				lblUsedMemory.Text = _localizationManager.GetString("ID_PENSETTINGS_USED_MEMORY");
				lblPenClock.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_CLOCK");
				lblAutoPowerOff.Text = _localizationManager.GetString("ID_PENSETTINGS_AUTOPOWER");
				cmbBluetoothEnabled.Text =  _localizationManager.GetString("ID_PENSETTINGS_BT_ON_OFF_ENABLED");
                chbBluetoothDiscovery.Text = _localizationManager.GetString("ID_PENSETTINGS_BTDISC_ON_OFF_ENABLED");
				grbPenOwnerData.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_GROUP2");
				lblFirstName.Text = _localizationManager.GetString("ID_PENSETTINGS_FIRSTNAME");
				lblLastName.Text = _localizationManager.GetString("ID_PENSETTINGS_LASTNAME");
				lblEmailAddress.Text = _localizationManager.GetString("ID_PENSETTINGS_EMAIL");
				lblMobilePhoneNo.Text = _localizationManager.GetString("ID_PENSETTINGS_MPHONE");
				grbPenAccess.Text = _localizationManager.GetString("ID_PENSETTINGS_PEN_GROUP3");
				lblCurrentPIN.Text = _localizationManager.GetString("ID_PENSETTINGS_CURRENT_PIN");
				btnChangePIN.Text = _localizationManager.GetString("ID_PENSETTINGS_CHANGE_PIN");
				btnUnlockPen.Text = _localizationManager.GetString("ID_PENSETTINGS_UNBLOCK_PEN");

				btnClearPenMemory.Text = _localizationManager.GetString("ID_PENSETTINGS_DELETE_ALL");
				btnSetPenClock.Text = _localizationManager.GetString("ID_PENSETTINGS_SET_PEN_CLOCK");
				
				UpdatePassButtonText();

				// Preserve the index of item that is selected
				int selIndex = cmbAutoPowerOff.SelectedIndex;
				// Rebuilds from the last values the pen supplied. While these are still null,
				// FillComboAutopower returns early and the items are kept.
				FillComboAutopower(_latestAutoPowerValues);
				cmbAutoPowerOff.SelectedIndex = selIndex;

				selIndex = cmbBatteryNotifyLevel.SelectedIndex;
				FillComboNotificationPower();
				cmbBatteryNotifyLevel.SelectedIndex = selIndex;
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

		/// <summary>
		/// Determines whether to show 'Set password' ot 'Change password'
		/// </summary>
		public bool PasswordSet
		{
			get { return _passwordIsSet; }
			set 
			{ 
				// The button text is redone only when the flag actually changes.
				if (value != _passwordIsSet)
				{
					_passwordIsSet = value; 
					UpdatePassButtonText();
				}
			}
		}

		/// <summary>
		/// Updates the change/set password button text
		/// </summary>
		private void UpdatePassButtonText()
		{
			btnChangePassword.Text = _passwordIsSet ? _localizationManager.GetString("IDS_BUTTON_CHANGE_PASS") : _localizationManager.GetString("IDS_BUTTON_SET_PASS");
		}

		/// <summary>
		/// Fills the autopower drop down list depending on the supplied values. 
		/// </summary>
		/// <param name="autoPowerValues">List of all possible values supported by the pen</param>
		public void FillComboAutopower(int[] autoPowerValues)
		{
			if (autoPowerValues == null)
				return;

			_latestAutoPowerValues = autoPowerValues;
			cmbAutoPowerOff.Items.Clear();

			foreach (int i in _latestAutoPowerValues)
			{
				// Values without a label here are skipped, so the combo can hold fewer entries
				// than the pen reports. For example, 900 pairs with the 15-minute label and 28800
				// with the 8-hour label.
				if (i == 0)
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_NEVER"), 0));
				else if (i == 900)
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_15MIN"), 900));
				else if (i == 1800)
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_30MIN"), 1800));
				else if (i == 3600)
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_1HOUR"), 3600));
				else if (i == 7200)
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_2HOUR"), 7200));
				else if (i == 14400)
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_4HOUR"), 14400));
				else if (i == 28800)
					cmbAutoPowerOff.Items.Add(new AutoPowerItem(_localizationManager.GetString("IDS_AUTOPOWER_8HOUR"), 28800));
			}
		}

		/// <summary>
		/// Fills the low battery notification power drop down list.
		/// </summary>
		private void FillComboNotificationPower()
		{
			cmbBatteryNotifyLevel.Items.Clear();
			// "None" (value 0) is always index 0, followed by 10 %…60 % at indices 1…6.
			cmbBatteryNotifyLevel.Items.Add(new NotificationItem(_localizationManager.GetString("IDS_NONE"), 0));

			int[] steps = new int[] {10, 20, 30, 40, 50, 60};
			for (int i = 0; i < steps.Length; i++)
			{
				// For example, step 10 gives the text "10%".
				string text = String.Format("{0}%", steps[i]);
				cmbBatteryNotifyLevel.Items.Add(new NotificationItem(text, steps[i]));
			}
		}

		/// <summary>
		/// Clears the values.
		/// </summary>
		public void ClearValues()
		{
			UpdateControlsState(false);
			lblBatteryStatusValue.Text = "";
			lblUsedMemoryValue.	Text = "";
			lblPenClockValue.Text = "";
			edtFirstName.Text = "";
			edtlLastName.Text = "";
			edtMobilePhoneNo.Text = "";
			edtEmailAddress.Text = "";
			edtCurrentPIN.Text = "";
			
			// Setting SelectedIndex on an empty combo throws, so index 0 is chosen only when the
			// list has items.
			if (cmbAutoPowerOff.Items.Count > 0)
				cmbAutoPowerOff.SelectedIndex = 0;

			if (cmbBatteryNotifyLevel.Items.Count > 0)
				cmbBatteryNotifyLevel.SelectedIndex = 0;
		}

		/// <summary>
		/// Updates the state of the controls depending on user rights
		/// </summary>
		/// <param name="ControlEnable">Set true if pen is ready to recieve commands</param>
		public void UpdateControlsState(bool ControlEnable)
		{
			// btnChangePIN, btnChangePassword, btnSetPenClock and btnClearPenMemory are assigned
			// again below. The last assignment wins, so their final state also depends on the
			// matching app setting.
			lblBatteryStatusValue.Enabled = ControlEnable;
			lblUsedMemoryValue.Enabled = ControlEnable;
			btnClearPenMemory.Enabled = ControlEnable;
			btnSetPenClock.Enabled = ControlEnable;
			lblPenClockValue.Enabled = ControlEnable;
			btnChangePIN.Enabled = ControlEnable;
			btnChangePassword.Enabled = ControlEnable;

			// Each group is enabled only when its app setting allows it and the pen can take
			// commands.
			bool coDataVisible = (bool)penDirectorSettings.Instance.GetProperty("PenOwnerDataEnabled") && ControlEnable;
			edtFirstName.Enabled = coDataVisible;
			edtlLastName.Enabled = coDataVisible;
			edtMobilePhoneNo.Enabled = coDataVisible;
			edtEmailAddress.Enabled = coDataVisible;

			bool penAccess = (bool)penDirectorSettings.Instance.GetProperty("PenAccessEnabled") && ControlEnable;
			edtCurrentPIN.Enabled = penAccess;
			btnChangePIN.Enabled = penAccess;
			btnChangePassword.Enabled = penAccess;
			btnUnlockPen.Enabled = penAccess;
			
			bool manClock = (bool)penDirectorSettings.Instance.GetProperty("SetPenClockManEnabled");
			btnSetPenClock.Enabled = manClock && ControlEnable;
			
			bool manMemory = (bool)penDirectorSettings.Instance.GetProperty("DeleteDataFromPenManEnabled");
			btnClearPenMemory.Enabled = manMemory && ControlEnable;

			bool autoPower = (bool)penDirectorSettings.Instance.GetProperty("AutoPowerEnabled");
			cmbAutoPowerOff.Enabled = autoPower && ControlEnable;

			bool batWarning = (bool)penDirectorSettings.Instance.GetProperty("BatteryAlertEnabled");
			cmbBatteryNotifyLevel.Enabled = batWarning && ControlEnable;

			bool bt = (bool)penDirectorSettings.Instance.GetProperty("BTOnOffEnabled") && ControlEnable;
			cmbBluetoothEnabled.Enabled = bt;
			chbBluetoothDiscovery.Enabled = bt;
		}
		
		/// <summary>
		/// Returns the UserControl with additional layout to be shown. Can return null if no layout is needed
		/// </summary>
		/// <returns>Contorl with additional layout</returns>
		public UserControl GetAdditionalLayout()
		{
			return this;
		}

		#region Update control status
		/// <summary>
		/// Field initializers run before the constructor body, so this instance already exists when
		/// it is attached to grbPenStatus.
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
		#endregion

		#region UsbPenInfo class
		///-------------------------------------------------------------
		///  Class UsbPenInfo
		///-------------------------------------------------------------   
		/// <summary>
		/// Class thats saves all pen settings info (for internal use)
		/// </summary>
		public class UsbPenInfo : PafPenSettingsInfo
		{
			#region Member variables
			private string _cachedSerial = "";

			private bool _isModified = false;

			private bool _isPasswordSet;
			private IPen _pen;
			private UsbPenSettingsCtrl _bindedUserCtrl;
			private IPagesSheet _pagesOwner;
			#endregion

			#region Constructor            

			/// <summary>
			/// Constructor for USB pen info.
			/// </summary>
			/// <param name="pen">Pen interface (pen Connection must be opened)</param>
			/// <param name="userCtrl">Pen settings control to bind</param>
			/// <param name="settingsTab">PenSettingsTab to update owner name and serial</param>
			public UsbPenInfo(IPen pen, UsbPenSettingsCtrl userCtrl, PenSettingsTab settingsTab) :
				base(settingsTab, pen)
			{
				
				_bindedUserCtrl = userCtrl;
				_pen = pen;
				// Starts fetching the title while the constructor returns.
				GetPenTitleAsync(pen);
			}
			#endregion

			public override bool InfoChanged(object newInfo)
			{
				// Always reports no change.
				return false;
			}
		
			#region Update methods
			/// <summary>
			/// Updates the pen info, newInfo should be here something  that we support.
			/// </summary>
			public override void UpdateInfo()
			{
				if (_bindedUserCtrl == null)
					return;

				_bindedUserCtrl.ClearValues();
		
				_isModified = false;
				if (_pagesOwner != null)
					_pagesOwner.SetNotModified();

				// Only one refresh may fill _UIValues at a time, so a refresh still running is
				// aborted first. Its animation is hidden here so that each Show is matched by one
				// Hide.
				if (_currentRunningThread != null && _currentRunningThread.IsAlive)
				{
					_currentRunningThread.Abort();
					_bindedUserCtrl.HideLoadingAnimation();
				}

				_bindedUserCtrl.ShowLoadingAnimation();

				// The first delegate only talks to the pen and fills _UIValues. The second
				// receives its result and copies those values into the controls.
				_currentRunningThread = _bindedUserCtrl.UpdateUIAsync(() =>
				{
					try
					{
						// Supported auto-power values are fetched before the lock check. This way
						// the completion can show or hide the auto-power combo even for a locked
						// pen.
						IPenAutoPower autoPower = _pen as IPenAutoPower;
						if (autoPower != null)
						{
							try
							{
								_UIValues.OffSupportedValues = autoPower.GetOffSupportedValues();
								_UIValues.IsOffSupportedFillOK = true;
							}
							catch
							{
								_UIValues.IsOffSupportedFillOK = false;
							}
						}
						else
							_UIValues.IsOffSupportedFillOK = false;

						// Modify-events are detached before the read so that filling the controls
						// doesn't mark the page as changed. They are attached again in the
						// PenLocked and Succes/OtherError branches; the InProgressError branch
						// leaves that to the refresh it restarts.
						UnbindThoseThatModify();
						IPenSecurity sec = _pen as IPenSecurity;
						if (sec != null && sec.IsLocked())
						{
							// The remaining reads are skipped for a locked pen. The completion
							// leaves everything cleared except the unlock button.
							return UpdateInfoResult.PenLocked;
						}

						UpdatePenInfo();
						UpdatePenOwnerInfo();
						UpdatePinInfo();
						UpdatePasswordInfo();
						UpdateBluetoothState();
                        UpdateBluetoothDiscoveryState();
						UpdateComboAutopower();


					}
					catch (PenException pex)
					{
						FileLoggerImpl.Instance.error("Failed to update pen information", pex);

						// Only IN_PROGRESS is reported. Any other PenException falls through to
						// Succes, and the completion shows whatever was read before the failure.
						if(pex.ErrorCode == PEN_ERROR.IN_PROGRESS)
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

				}, (res) =>
				{
					try
					{
						_bindedUserCtrl.cmbAutoPowerOff.Visible = _UIValues.IsOffSupportedFillOK;
						_bindedUserCtrl.lblAutoPowerOff.Visible = _UIValues.IsOffSupportedFillOK;

						// The combo must be refilled before UpdateUIValues, which selects the
						// entry matching _UIValues.Autopower among the current items.
						if (_UIValues.IsOffSupportedFillOK)
							_bindedUserCtrl.FillComboAutopower(_UIValues.OffSupportedValues);

						switch (res.Result)
						{
							// Starts a fresh read that clears the fields again. This repeats for
							// as long as the pen keeps answering IN_PROGRESS.
							case UpdateInfoResult.InProgressError:
								_bindedUserCtrl.ClearValues();
								UpdateInfo();
								break;
							case UpdateInfoResult.PenLocked:
								_bindedUserCtrl.ClearValues();
								_bindedUserCtrl.btnUnlockPen.Enabled = true;
								_isModified = false;
								if (_pagesOwner != null)
									_pagesOwner.SetNotModified();
								BindThoseThatModify();
								break;
							case UpdateInfoResult.Succes:
							case UpdateInfoResult.OtherError:
								_bindedUserCtrl.UpdateControlsState(!_bindedUserCtrl.PenInfo.IsInErrorMode());
								_bindedUserCtrl.btnUnlockPen.Enabled = false;
								UpdateComboNotificationPower();
								UpdateUIValues();
								_settingsTab.UpdateComboItems();

								// The modified flag is reset only after the values are in the
								// controls and before rebinding. Otherwise the refill itself would
								// count as a user edit.
								_isModified = false;
								if (_pagesOwner != null)
									_pagesOwner.SetNotModified();
								BindThoseThatModify();
								break;
						}
					}
					finally
					{
						// Runs even if the completion throws, so the animation is never left
						// showing.
						_bindedUserCtrl.HideLoadingAnimation();
					}
				});
			}

			/// <summary>
			/// Updates UI values
			/// </summary>
			private void UpdateUIValues()
			{
				// BATTERY, MEMORY, CLOCK
				_bindedUserCtrl.lblBatteryStatusValue.Text = _UIValues.BatteryStatus;
				_bindedUserCtrl.lblUsedMemoryValue.Text = _UIValues.UsedMemory;
				_bindedUserCtrl.lblPenClockValue.Text = _UIValues.PenTime;

				// OWNER DATA
				_bindedUserCtrl.edtEmailAddress.Text = _UIValues.Email;
				_bindedUserCtrl.edtMobilePhoneNo.Text = _UIValues.Phone;
				if (_UIValues.Name != null)
				{
					// The owner is stored as "first,last" (see SavePenOwnerInfo). Only the first
					// comma splits, so "A,B,C" gives first "A" and last "B,C". When Name is null,
					// both fields keep their current text.
					string[] names = _UIValues.Name.Split(new char[]{','}, 2);
					_bindedUserCtrl.edtFirstName.Text = names[0];
					if (names.Length > 1)
						_bindedUserCtrl.edtlLastName.Text = names[1];
					else
						_bindedUserCtrl.edtlLastName.Text = "";
				}

				// PEN ACCESS
				_bindedUserCtrl.edtCurrentPIN.Text = _UIValues.Pin;
				_bindedUserCtrl.edtCurrentPIN.Enabled = _bindedUserCtrl.btnChangePIN.Enabled = (bool)penDirectorSettings.Instance.GetProperty("PenAccessEnabled") && !_bindedUserCtrl.PenInfo.IsInErrorMode();
				_bindedUserCtrl.PasswordSet = _UIValues.IsPasswordSet;

				// PEN SETTINGS: BT ON/OFF, AUTOPOWER OFF, NOTIFICATION LEVEL
				_bindedUserCtrl.cmbBluetoothEnabled.Checked = _UIValues.IsBtOn.HasValue ? _UIValues.IsBtOn.Value : false;

                _bindedUserCtrl.chbBluetoothDiscovery.Checked = _UIValues.BtDisc.HasValue ? _UIValues.BtDisc.Value : false;

				// If no item matches, the combo keeps its current selection.
				foreach (AutoPowerItem item in _bindedUserCtrl.cmbAutoPowerOff.Items)
					if (_UIValues.Autopower == item.AutoPowerTime)
					{
						_bindedUserCtrl.cmbAutoPowerOff.SelectedItem = item;
						break;
					}

				UpdateComboNotificationPower();
			}

			/// <summary>
			/// Updates the memory size/number of strokes
			/// </summary>
			public override void UpdateMemoryInfo()
			{
				UpdateMemoryStatusInfo();
			}

			/// <summary>
			/// Updates the albums or number of strokes
			/// </summary>
			public override void UpdateSpecificInfo()
			{
			}

			/// <summary>
			/// Determines whether the pens info is changed by the user
			/// </summary>
			/// <returns>Returns true if the pen info is changed by the user</returns>
			public override bool IsModified()
			{
				return _isModified;
			}

			/// <summary>
			/// Save the changed pen settings
			/// </summary>
			public override void SaveInfo()
			{
				// All control values are read here on the calling thread, before the background
				// delegate runs.
				AutoPowerItem autopowerItem = _bindedUserCtrl.cmbAutoPowerOff.SelectedItem as AutoPowerItem;
				NotificationItem notificationItem = _bindedUserCtrl.cmbBatteryNotifyLevel.SelectedItem as NotificationItem;
				bool btOn = _bindedUserCtrl.cmbBluetoothEnabled.Checked;
                bool btDisc = _bindedUserCtrl.chbBluetoothDiscovery.Checked;


				// cache UI data that might be accessed in a thread other than the UI thread
				var fullName = _bindedUserCtrl.edtFirstName.Text.Trim();
				var lastName = _bindedUserCtrl.edtlLastName.Text;
				var email = _bindedUserCtrl.edtEmailAddress.Text;
				var phone = _bindedUserCtrl.edtMobilePhoneNo.Text;
				// Fields that were disabled or hidden are not written to the pen.
				var firstNameVisible = _bindedUserCtrl.edtFirstName.Enabled
				                       && _bindedUserCtrl.edtFirstName.Visible;
				var emailVisible = _bindedUserCtrl.edtEmailAddress.Enabled
				                   && _bindedUserCtrl.edtEmailAddress.Visible;
				var phoneVisible = _bindedUserCtrl.edtMobilePhoneNo.Enabled
				                   && _bindedUserCtrl.edtMobilePhoneNo.Visible;

				// The battery alert level goes to the application settings, not the pen, so it is
				// saved right away.
				SaveNotificationPower(notificationItem);

				_settingsTab.UpdateUIAsync(() =>
				{
					SavePenOwnerInfo(fullName, lastName, email, phone, // pass cached UI data
					                 firstNameVisible, emailVisible, phoneVisible);
					SaveAutoPowerOff(autopowerItem);
					SaveBluetoothSettings(btOn);
                    SaveBluetoothDiscoverySettings(btDisc);


					// The flag is cleared before the pen values are reread for display.
					_isModified = false;
					UpdatePenOwnerInfo();
					UpdateComboAutopower();
					UpdateBluetoothState();
                    UpdateBluetoothDiscoveryState();

					return;
				}, (res) =>
				{
					_settingsTab.UpdateComboItems();
					UpdateUIValues();
				});
			}
			#endregion

			/// <summary>
			/// Returns the pen serial if possible (when connection to the pen is opened)
			/// </summary>
			/// <returns>Pen serial</returns>
			public override string GetPenSerial()
			{
				try
				{
					// "" marks a serial not yet fetched, so a pen that returns "" is asked again
					// on every call. Failures are logged and give "".
					if (_cachedSerial == "")
					{
						if (_pen == null)
							return "";
						return _cachedSerial = _pen.GetId();
					}
					return _cachedSerial;
				}
				catch(Exception ex)
				{
					FileLoggerImpl.Instance.error("Failed to get pen serial", ex);
				}
				return "";
			}
			
			/// <summary>
			/// Returns the pen name(aka serial + owner name) 
			/// </summary>
			/// <returns>Pen title</returns>
			public override string GetPenTitle()
			{
				return penDirectorLogic.Utils.FormatPenIdPlusPenOwner(_penSerial, _penOwner);
			}
			
			#region User controls binding
			///<summary>
			/// Binds all needed user controls that are changed from the user (enabling to get info about changes)
			///</summary>
			/// <param name="sheet">IPagesSheet into which the user controls are added and use to update</param>
			public override void BindUserControls(IPagesSheet sheet)
			{
				//save the parentPages and bind controls
				_pagesOwner = sheet;
				// Binding may fire change events, so the flag is cleared afterwards.
				BindControls();
				_isModified = false;

				_bindedUserCtrl.PenInfo = this;
			}

			/// <summary>
			/// Unbinds binded user cotrols
			/// </summary>
			public override void UnbindUserControls()
			{
				//unbind controls while the parent is set (UnbindThoseThatModify needs it), then clear it
				UnbindControls();
				_pagesOwner = null;
				_bindedUserCtrl.PenInfo = null;
			}
			
			#region Additional fumctions for enabling/disabling methods

			/// <summary>
			/// (Un)Binds this class' user-change event-s
			/// to this class' method to indicate that contents has changed
			/// </summary>
			private void BindThoseThatModify()
			{
				// Modify-events are wired only while a page owner is set. UnbindThoseThatModify
				// uses the same guard.
				if (_pagesOwner == null)
                    return;


				if(_bindedUserCtrl.cmbBatteryNotifyLevel != null)
				{
					// Both events may fire for one change. SetPageModified acts only on the first,
					// so double firing is harmless.
					_bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndexChanged += new EventHandler(SetPageModified);
					_bindedUserCtrl.cmbBatteryNotifyLevel.TextChanged += new EventHandler(SetPageModified);
				}

				if(_bindedUserCtrl.cmbAutoPowerOff != null)
				{
					_bindedUserCtrl.cmbAutoPowerOff.SelectedIndexChanged += new EventHandler(SetPageModified);
					_bindedUserCtrl.cmbAutoPowerOff.TextChanged += new EventHandler(SetPageModified);
				}

				if(_bindedUserCtrl.cmbBluetoothEnabled != null)
					_bindedUserCtrl.cmbBluetoothEnabled.CheckedChanged += new EventHandler(SetPageModified);

                if (_bindedUserCtrl.chbBluetoothDiscovery != null)
                    _bindedUserCtrl.chbBluetoothDiscovery.CheckedChanged += new EventHandler(SetPageModified);


				if(_bindedUserCtrl.edtMobilePhoneNo != null)
					_bindedUserCtrl.edtMobilePhoneNo.TextChanged += new EventHandler(SetPageModified);

				if(_bindedUserCtrl.edtEmailAddress != null)
					_bindedUserCtrl.edtEmailAddress.TextChanged += new EventHandler(SetPageModified);
				
				if(_bindedUserCtrl.edtlLastName != null)
					_bindedUserCtrl.edtlLastName.TextChanged += new EventHandler(SetPageModified);
				
				if(_bindedUserCtrl.edtFirstName != null)
					_bindedUserCtrl.edtFirstName.TextChanged += new EventHandler(SetPageModified);				
			}

			/// <summary>
			/// Binds controls
			/// </summary>
			public override void BindControls()
			{
				// events for UI
				_bindedUserCtrl.btnClearPenMemory.Click += new EventHandler(btnClearPenMemory_Click);
				_bindedUserCtrl.btnSetPenClock.Click += new EventHandler(btnSetPenClock_Click);
				_bindedUserCtrl.btnChangePIN.Click += new EventHandler(btnChangePIN_Click);
				_bindedUserCtrl.btnChangePassword.Click += new EventHandler(btnChangePassword_Click);
				_bindedUserCtrl.btnUnlockPen.Click += new EventHandler(btnUnlockPen_Click);
				BindThoseThatModify();
			}

			/// <summary>
			/// Unbinds controls
			/// </summary>
			private void UnbindThoseThatModify()
			{
				if (_pagesOwner == null)
					return;

				if(_bindedUserCtrl.cmbBatteryNotifyLevel != null)
				{
					// Removing a new delegate works because delegate equality compares the target
					// and the method.
					_bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndexChanged -= new EventHandler(SetPageModified);
					_bindedUserCtrl.cmbBatteryNotifyLevel.TextChanged -= new EventHandler(SetPageModified);
				}

				if(_bindedUserCtrl.cmbAutoPowerOff != null)
				{
					_bindedUserCtrl.cmbAutoPowerOff.SelectedIndexChanged -= new EventHandler(SetPageModified);
					_bindedUserCtrl.cmbAutoPowerOff.TextChanged -= new EventHandler(SetPageModified);
				}

				if(_bindedUserCtrl.cmbBluetoothEnabled != null)
					_bindedUserCtrl.cmbBluetoothEnabled.CheckedChanged -= new EventHandler(SetPageModified);

                if (_bindedUserCtrl.chbBluetoothDiscovery != null)
                    _bindedUserCtrl.chbBluetoothDiscovery.CheckedChanged -= new EventHandler(SetPageModified);

				if(_bindedUserCtrl.edtMobilePhoneNo != null)
					_bindedUserCtrl.edtMobilePhoneNo.TextChanged -= new EventHandler(SetPageModified);

				if(_bindedUserCtrl.edtEmailAddress != null)
					_bindedUserCtrl.edtEmailAddress.TextChanged -= new EventHandler(SetPageModified);
				
				if(_bindedUserCtrl.edtlLastName != null)
					_bindedUserCtrl.edtlLastName.TextChanged -= new EventHandler(SetPageModified);
				
				if(_bindedUserCtrl.edtFirstName != null)
					_bindedUserCtrl.edtFirstName.TextChanged -= new EventHandler(SetPageModified);

			}

			/// <summary>
			/// Unbinds controls
			/// </summary>
			public override void UnbindControls()
			{
				// events for UI
				_bindedUserCtrl.btnClearPenMemory.Click -= new EventHandler(btnClearPenMemory_Click);
				_bindedUserCtrl.btnSetPenClock.Click -= new EventHandler(btnSetPenClock_Click);
				_bindedUserCtrl.btnChangePIN.Click -= new EventHandler(btnChangePIN_Click);
				_bindedUserCtrl.btnChangePassword.Click -= new EventHandler(btnChangePassword_Click);
				_bindedUserCtrl.btnUnlockPen.Click -= new EventHandler(btnUnlockPen_Click);
				UnbindThoseThatModify();
			}
			#endregion
			#endregion

			/// <summary>
			/// Returns the binded user control
			/// </summary>
			/// <returns>User control</returns>
			public override IPenSettingsLayout GetBindedCtrl()
			{
				return _bindedUserCtrl;
			}

			#region  Error Pen functions
			/// <summary>
			/// Determines if a pen is in error mode
			/// </summary>
			/// <returns>Returns true if pen is in error mode</returns>
			public override bool IsInErrorMode()
			{
				return ErrorPenPropertiesHelper.IsInErrorMode(_pen);
			}
			
			/// <summary>
			/// Returns the error message of the pen
			/// </summary>
			public override string ErrorMessage
			{
				get { return ErrorPenPropertiesHelper.ErrorMessage(_pen); }
			}
			#endregion

			/// <summary>
			/// Sets the page as modified
			/// </summary>
			/// <param name="sender">Not used</param>
			/// <param name="e">Not used</param>
			private void SetPageModified(object sender, EventArgs e)
			{
				// The owner is told only on the change from unmodified to modified.
				if(_isModified == false)
				{
					_isModified = true;
					if(_pagesOwner != null)
						_pagesOwner.SetModified();
				}
			}

			/// <summary>
			/// Updates the combobox with autopower for the pen
			/// </summary>
			private void UpdateComboAutopower()
			{
				int defTimeInSeconds = 0;
				// With auto-power disabled in the settings, the app default is shown instead of
				// the pen value. A pen without IPenAutoPower leaves 0, which matches the "never"
				// entry.
				if ((bool) penDirectorSettings.Instance.GetProperty("AutoPowerEnabled"))
				{
					if (_pen != null)
					{
						IPenAutoPower autoPower = _pen as IPenAutoPower;
						if (autoPower != null)
							defTimeInSeconds = autoPower.GetOffInterval();
					}
				}
				else
					defTimeInSeconds = penDirectorLogic.Utils.GetDefaultAutoPowerOffInSeconds();

				_UIValues.Autopower = defTimeInSeconds;
			}

			/// <summary>
			/// Updates the combobox with low battery notification power level
			/// </summary>
			private void UpdateComboNotificationPower()
			{
				// The alert level is read from the application settings, not from the pen.
				int notification = (int)penDirectorSettings.Instance.GetProperty("BatteryAlert");
				bool found = false;
				foreach (NotificationItem item in _bindedUserCtrl.cmbBatteryNotifyLevel.Items)
					if (item.Value == notification)
					{
						found = true;
						_bindedUserCtrl.cmbBatteryNotifyLevel.SelectedItem = item;
						break;
					}

				if (!found)
					_bindedUserCtrl.cmbBatteryNotifyLevel.SelectedIndex = 3; // Set the default index
			}

			/// <summary>
			/// Updates the pen info from the pen (battery, memory, pen clock) 
			/// </summary>
			private void UpdatePenInfo()
			{
				if (_pen != null)
				{
					try
					{
						// Only the battery read has a fallback. A failure shows the localized "not
						// available" text instead of aborting the refresh.
						_UIValues.BatteryStatus = String.Format("{0} %", _pen.GetBatteryStatus());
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
			/// Fills in the information about the pen memory (in percentage)
			/// </summary>
			private void UpdateMemoryStatusInfo()
			{
				if (_pen != null)
				{
					IPenMemory memory = _pen as IPenMemory;
					if (memory == null)
						return;

					long usedMem = memory.GetUsedMemory();
					long totalMem = memory.GetTotalMemory();
					// When used is not below total, the result is 100 %. This also covers a total
					// of 0, so there is no division by zero. Otherwise the value is rounded up:
					// 250 of 1000 gives 25 %, and 1 of 1000 gives 1 %.
					double perc = 100.0;
					if(usedMem < totalMem)
					{	
						perc = (double)usedMem/(double)totalMem * 100.0;						
					}
					_UIValues.UsedMemory = String.Format("{0} %", (long)Math.Ceiling(perc));					
				}
			}

			/// <summary>
			/// Fills in the information about the pen time
			/// </summary>
			private void UpdateTimeInfo()
			{
				// The cast throws if the pen lacks IPenProperties; the exception reaches the
				// caller. The clock is written as UTC (see btnSetPenClock_Click), and ToLocalTime
				// treats an Unspecified value as UTC.
				DateTime ptTime = (DateTime)((IPenProperties)_pen).GetProperty(PropertyID.PenTime);
				_UIValues.PenTime = ptTime.ToLocalTime().ToLongTimeString();
			}
			
			/// <summary>
			/// Pen owner information (name, email and phone)
			/// </summary>
			private void UpdatePenOwnerInfo()
			{
				IPenProperties penprop = _pen as IPenProperties;
				if (penprop != null && (bool)penDirectorSettings.Instance.GetProperty("PenOwnerDataEnabled"))
				{
					try
					{
						_UIValues.Email = penprop.GetProperty(PropertyID.Email) as string;
					}
					catch(PenException penEx)
					{
						if(penEx.ErrorCode == PEN_ERROR.IN_PROGRESS)
						{
							throw;
						}
						
						_UIValues.Email = null;
					}
					catch
					{
						_UIValues.Email = null; // just continue with the other properties
						// if an email has to be set, the user will notice that it is missing
					}
					
					try
					{
						_UIValues.Phone = penprop.GetProperty(PropertyID.Phone) as string;
					}
					catch(PenException penEx)
					{
						if(penEx.ErrorCode == PEN_ERROR.IN_PROGRESS)
						{
							throw;
						}
						
						_UIValues.Phone = null;
					}
					catch
					{
						_UIValues.Phone = null; // just continue with the other properties
						// if a phone number has to be set, the user will notice that it is missing
					}
					
					try
					{
						_UIValues.Name = penprop.GetProperty(PropertyID.PenOwner) as string;
					}
					catch(PenException penEx)
					{
						if(penEx.ErrorCode == PEN_ERROR.IN_PROGRESS)
						{
							throw;
						}

						_UIValues.Name = null;
					}
					catch
					{
						_UIValues.Name = null; 
					}
				}
			}

			/// <summary>
			/// Pen UUID and PIN
			/// </summary>
			private void UpdatePinInfo()
			{
				IPenBluetooth penBluetooth = _pen as IPenBluetooth;
				if (penBluetooth != null)
				{
					try
					{
						_UIValues.Pin = penBluetooth.GetPin();
					}
					catch(PenException penEx)
					{
						if(penEx.ErrorCode == PEN_ERROR.IN_PROGRESS)
						{
							throw;
						}

						_UIValues.Pin = null;
					}
					catch
					{
						_UIValues.Pin = null;
					}
				}
			}

			/// <summary>
			/// If the pen has a password set or not.
			/// </summary>
			private void UpdatePasswordInfo()
			{
				IPenSecurity penSecurity = _pen as IPenSecurity;
				if(penSecurity != null && (bool)penDirectorSettings.Instance.GetProperty("PenAccessEnabled"))
				{
					// _isPasswordSet also decides which dialog btnChangePassword_Click opens.
					_UIValues.IsPasswordSet = _isPasswordSet = penSecurity.IsPasswordSet();
				}
				else
				{
					_bindedUserCtrl.btnChangePassword.Enabled = _bindedUserCtrl.btnUnlockPen.Enabled = false;
				}
			}			

			/// <summary>
			/// The current state of the pen regarding BT - on/off
			/// </summary>
			private void UpdateBluetoothState()
			{
				IPenProperties penprop = _pen as IPenProperties;
				if (penprop != null)
				{
					try
					{
						_UIValues.IsBtOn = (bool)penprop.GetProperty(PropertyID.BluetoothOn);
					}
					catch(PenException penEx)
					{
						if(penEx.ErrorCode == PEN_ERROR.IN_PROGRESS)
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
            /// The current state of the pen regarding BT discovery - on/off
            /// </summary>
            private void UpdateBluetoothDiscoveryState()
            {
                IPenProperties penprop = _pen as IPenProperties;
                if (penprop != null)
                {
                    try
                    {
                        _UIValues.BtDisc = (bool)penprop.GetProperty(PropertyID.BluetoothDisc);
                    }
                    catch (PenException penEx)
                    {
                        if (penEx.ErrorCode == PEN_ERROR.IN_PROGRESS)
                        {
                            throw;
                        }

                        _UIValues.BtDisc = null;
                    }
                    catch
                    {
                        _UIValues.BtDisc = null;
                    }
                }
            }

			/// <summary>
			/// Saves the selected autopower offset for the pen
			/// </summary>
			/// <param name="item">List itew with the autopower off time</param>
			private void SaveAutoPowerOff(AutoPowerItem item)
			{
				if (_pen != null)
				{
					IPenAutoPower autoPower = _pen as IPenAutoPower;
					// With nothing selected, the pen's interval is left unchanged.
					if (autoPower != null && item != null)
						autoPower.SetOffInterval((int)item.AutoPowerTime);
				}
			}

			/// <summary>
			/// Saves the selected low battery notification power level
			/// </summary>
			/// <param name="item">List item with selected battery notification power level</param>
			private void SaveNotificationPower(NotificationItem item)
			{
				if(item != null)
				{
					penDirectorSettings.Instance.SetProperty("BatteryAlert", item.Value);
				}
			}

			/// <summary>
			/// Save if the BT is enabled or disabled
			/// </summary>
			/// <param name="NewSetting">The new setting to use</param>
			private void SaveBluetoothSettings(bool NewSetting)
			{
				if ((bool) penDirectorSettings.Instance.GetProperty("BTOnOffEnabled"))
				{
					IPenProperties penprop = _pen as IPenProperties;
					if (penprop != null)
						penprop.SetProperty(PropertyID.BluetoothOn, NewSetting);
				}
			}

            /// <summary>
            /// Save if the BT discovery is enabled or disabled
            /// </summary>
            /// <param name="NewSetting">The new setting to use</param>
            private void SaveBluetoothDiscoverySettings(bool NewSetting)
            {
                // Discovery is gated by the same BTOnOffEnabled setting as Bluetooth on/off, just
                // as both checkboxes share it in UpdateControlsState.
                if ((bool)penDirectorSettings.Instance.GetProperty("BTOnOffEnabled"))
                {
                    IPenProperties penprop = _pen as IPenProperties;
                    if (penprop != null)
                        penprop.SetProperty(PropertyID.BluetoothDisc, NewSetting);
                }
            }

			/// <summary>
			/// Save pen owner info 
			/// in the pen properties - First name, Last name, Email, Phone number
			/// </summary>
			/// <param name="firstNameVisible">Set to true if firstname is visible or not - to save it</param>
			/// <param name="emailVisible">Set to true if email is visible or not - to save it</param>
			/// <param name="phoveVisible">Set to true if phone num is visible or not - to save it</param>
            /// <param name="lastName">Last Name to save</param>
            /// <param name="fullName">First Name to save</param>
            /// <param name="email">Email to save</param>
            /// <param name="phone">Phone number to save</param>
			private void SavePenOwnerInfo(string fullName,
										  string lastName,
										  string email,
										  string phone,
										  bool firstNameVisible,
										  bool emailVisible,
										  bool phoveVisible)
			{
				if(_pen != null)
				{
					IPenProperties penprop = _pen as IPenProperties;
					if (penprop != null)
					{
						// Rebuilds the "first,last" form read back in UpdateUIValues. For example,
						// first "A" and last " B " become "A,B". An empty last name stores the
						// first name alone.
						if (lastName.Length > 0)
						{
							fullName = String.Format("{0},{1}", fullName, lastName.Trim());
						}

						// A field is written only if the user could edit it and the pen has the
						// property. _penOwner is updated so the title shows the new owner.
						if(firstNameVisible && penprop.HasProperty(PropertyID.PenOwner)) 
						{
							penprop.SetProperty(PropertyID.PenOwner, fullName);
							_penOwner = fullName;
						}

						if(emailVisible && penprop.HasProperty(PropertyID.Email)) 
							penprop.SetProperty(PropertyID.Email, email);
				
						if(phoveVisible && penprop.HasProperty(PropertyID.Phone))
							penprop.SetProperty(PropertyID.Phone, phone);
					}
				}
			}

			/// <summary>
			/// Click event for deleting all strokes for the pen
			/// </summary>
			/// <param name="sender">Not used</param>
			/// <param name="e">Not used</param>
			private void btnClearPenMemory_Click(object sender, EventArgs e)
			{
				if (_pen != null)
				{
					_bindedUserCtrl.UpdateUIAsync(() =>
					{
						try
						{
							IPenStrokes strokes = _pen as IPenStrokes;
							if (strokes != null)
								strokes.RemoveStrokes();
							// Memory is reread in the background so the completion can show the
							// new figure.
							UpdateMemoryStatusInfo();
						}
						catch (Exception ex)
						{
							FileLoggerImpl.Instance.error("Failed to delete strokes", ex);
						}
					}, (res) =>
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
			/// Click event for setting the pen clock to the same clock as the computer
			/// </summary>
			/// <param name="sender">Not used</param>
			/// <param name="e">Not used</param>
			private void btnSetPenClock_Click(object sender, EventArgs e)
			{
				_bindedUserCtrl.UpdateUIAsync(() =>
				{
					if (_pen != null)
					{
						try
						{
							((IPenProperties)_pen).SetProperty(PropertyID.PenTime, DateTime.UtcNow);
						}
						catch (Exception ex)
						{
							FileLoggerImpl.Instance.error("Failed to set pen clock", ex);
						}
					}
				}, (res) =>
				{
					try
					{
						UpdateTimeInfo();
						UpdateUIValues();
					}
					catch (Exception ex)
					{
						FileLoggerImpl.Instance.error("Failed to update time info after setting pen clock", ex);
					}
				});
			}

			/// <summary>
			/// Pops up the change pen dialog
			/// </summary>
			/// <param name="sender">Not used</param>
			/// <param name="e">Not used</param>
			private void btnChangePIN_Click(object sender, EventArgs e)
			{
				try
				{
					ChangePinDlg dlg = new ChangePinDlg();
					dlg.SetPen(_pen as IPenBluetooth);
					if (dlg.ShowDialog() == DialogResult.OK)
					{
						_bindedUserCtrl.UpdateUIAsync(() =>
						{
							UpdatePinInfo();
						}, (res) =>
						{
							UpdateUIValues();
						});
					}
				}
				catch (Exception ex)
				{
					FileLoggerImpl.Instance.error("Failed to update pin information", ex);
				}
			}

			/// <summary>
			/// Pops up the change/set password dialog
			/// </summary>
			/// <param name="sender">Not used</param>
			/// <param name="e">Not used</param>
			private void btnChangePassword_Click(object sender, EventArgs e)
			{
				try
				{
					PasswordBaseDlg dlg = null;
					// The choice relies on the flag from the last UpdatePasswordInfo.
					if(_isPasswordSet) 
					{ 
						dlg = new ChangePasswordDlg();
					}
					else 
					{ 
						dlg = new SetPasswordDlg();
					}

					dlg.SetPen(_pen as IPenSecurity, _pen.GetPenType());
					if (dlg.ShowDialog() == DialogResult.OK)
					{
						_bindedUserCtrl.UpdateUIAsync(() =>
						{
							try
							{
								UpdatePasswordInfo();
							}
							catch (Exception ex)
							{
								FileLoggerImpl.Instance.error("Failed to update password information", ex);
							}
						}, (res) =>
						{
							UpdateUIValues();
						});
					}
				}
				catch (Exception ex)
				{
					FileLoggerImpl.Instance.error("Failed to update password information (GetId)", ex);
				}
			}

			/// <summary>
			/// Click event for unlocking the pen
			/// </summary>
			/// <param name="sender">Not used</param>
			/// <param name="e">Not used</param>
			private void btnUnlockPen_Click(object sender, EventArgs e)
			{
				var dlg = new UnlockPenDlg(_pen, false)
				{
					UnlockReasonIdStr = "IDS_REASONT_SETTINGS"
				};
				if (dlg.ShowDialog() == DialogResult.OK)
				{
					// After a successful unlock, everything is reloaded. The combo items are
					// refreshed whether or not the unlock succeeded.
					UpdateInfo();
				}
				_settingsTab.UpdateComboItems();
			}

			/// <summary>
			/// disables data chages in the UI
			/// </summary>
			public override void DisableDataChange()
			{
				_bindedUserCtrl.UpdateControlsState(false);
				_bindedUserCtrl.btnUnlockPen.Enabled = false;
			}

		}
		#endregion
	}
}
