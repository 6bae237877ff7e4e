/*
 * Starts pen pairing by showing a hint with buttons to search for devices or set docked pens
 * discoverable. Search hides this form and runs PairDeviceProcess modally. On OK it asks the
 * parent BluetoothTab to refresh, then closes with the same result. Button states follow Bluetooth
 * radio events and PenManager connect and disconnect events; these are subscribed in Load and
 * removed in FormClosing. FormClosing runs on every close, so BluetoothManager's running-scan flag
 * is always cleared.
 */
using System;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using penDirectorLogic;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Bluetooth.Pairing;
using CommonLogging;
using PenManager = penDirectorLogic.PenManager;

namespace penDirector
{
    public partial class PairDeviceStart : PersistentForm
    {
        private LanguageManager _localizationManager;

        /// <summary>
        /// May be null; it is checked before RefreshList is called after a successful pairing.
        /// </summary>
        private BluetoothTab _parent;

        public PairDeviceStart(BluetoothTab parent)
        {
            _parent = parent;

            InitializeComponent();
            // Load overwrites this with RadioIsUp, so the check only matters until the form loads.
            if (!new BluetoothService().IsBTEnaled())
            {
                buttonSearch.Enabled = false;
            }

            // Localization part
            _localizationManager = penDirectorApp.LocalizationManager;
            _localizationManager.ChangeLanguage +=
                new ChangeLanguageEvent(localizationManager_ChangeLanguage);
            localizationManager_ChangeLanguage();
            
            InitializePosition();
            EvmetixBanner banner = new EvmetixBanner(this,
                                                 (string)penDirectorSettings.Instance.GetProperty("PathToLogo"),
                                                 Properties.Resources.Evmetix_penDirector_banner_408x36);
            banner.Apply();
        }

        /// <summary>
        /// A pen leaving can change whether any docked pen can be made discoverable, so the button
        /// state is recomputed on the UI thread.
        /// </summary>
        private void PenManager_PenDisconnected(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                buttonSetDiscoverable.Enabled = IsThereAnyPenToDiscover();
            }));
        }
      
        /// <summary>
        /// Same recomputation as on disconnect, since a new pen may be one that can be made
        /// discoverable.
        /// </summary>
        private void PenManager_PenConnected(IPen pen)
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                buttonSetDiscoverable.Enabled = IsThereAnyPenToDiscover();
            }));
        }
        
        private void localizationManager_ChangeLanguage()
        {
            this.Text = _localizationManager.GetString("IDS_SEARCH_CAPTION");
            buttonSearch.Text = _localizationManager.GetString("ID_PAIRSTART_BUTTON_SEARCH");
            buttonCancel.Text = _localizationManager.GetString("ID_PAIRSTART_BUTTON_CANCEL");
						this.buttonSetDiscoverable.Text = _localizationManager.GetString("ID_SETDISCOVERABLEALL_BUTTON");

						this.labelTip.Text = _localizationManager.GetString("ID_PAIRSTART_INFO_TEXT");
        }

        /// <summary>
        /// The child's location is copied back and its OK or Cancel becomes this form's result;
        /// only OK refreshes the parent tab.
        /// </summary>
        private void buttonSearch_Click(object sender, EventArgs e)
        {
            this.Hide();
            SavePosition();
            PairDeviceProcess pairDialog = new PairDeviceProcess();
            DialogResult dialogResult = pairDialog.ShowDialog();
            Location = pairDialog.Location;
            if (dialogResult == DialogResult.OK)
            {
                if (_parent != null)
                {
                    _parent.RefreshList(null);
                }
                CloseForm(DialogResult.OK);
            }
            else
            {
                CloseForm(DialogResult.Cancel);
            }
        }

        /// <summary>
        /// Clears the running-scan flag before closing; FormClosing clears it again, so calling
        /// this twice is harmless.
        /// </summary>
        private void CloseForm(DialogResult pResult)
        {
            BluetoothManager.Instance.SetRunningScan(false);
            this.DialogResult = pResult;
            Close();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            CloseForm(DialogResult.Cancel);
        }

        private void PairDeviceStart_FormClosing(object sender, FormClosingEventArgs e)
        {
            _localizationManager.ChangeLanguage -=
                new ChangeLanguageEvent(localizationManager_ChangeLanguage);

            BluetoothManager.Instance.RadioDown -= RadioStatusDown;
            BluetoothManager.Instance.RadioUp -= RadioStatusUp;

            PenManager.PenConnected -= PenManager_PenConnected;
            PenManager.PenDisconnected -= PenManager_PenDisconnected;
            BluetoothManager.Instance.SetRunningScan(false);
        }

        private void PairDeviceStart_Load(object sender, EventArgs e)
        {
            BluetoothManager.Instance.RadioDown += RadioStatusDown;
            BluetoothManager.Instance.RadioUp += RadioStatusUp;
            // Search starts enabled only if BluetoothManager reports the radio up; later RadioUp
            // and RadioDown events toggle it.
            buttonSearch.Enabled = BluetoothManager.Instance.RadioIsUp;

            PenManager.PenConnected += PenManager_PenConnected;
            PenManager.PenDisconnected += PenManager_PenDisconnected;
            buttonSetDiscoverable.Enabled = IsThereAnyPenToDiscover();
        }

        private void RadioStatusDown()
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                buttonSearch.Enabled = false;
            }));
        }

        private void RadioStatusUp()
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                 buttonSearch.Enabled = true;
            }));
        }

				/// <summary>
				/// Returns true at the first docked pen that is not PENDIRECTOR type, is not on a
				/// CRADLECOM connection and has the DISCOVERABLE property. A pen that throws is
				/// logged and skipped, and the loop goes on. For example, one cradle pen plus one
				/// Bluetooth pen with the property gives true. With no docked pens the result is
				/// false.
				/// </summary>
				private bool IsThereAnyPenToDiscover()
        {
            foreach (IPen pen in PenManager.Instance.GetDockedPens())
            {
                try
                {
                    if (pen.GetPenType() == PenType.PENDIRECTOR) { continue; }
                    if (pen is IPenConnection && ((IPenConnection)pen).GetConnection() == ConnectionType.CRADLECOM) { continue; }

                    if (pen is IPenProperties && ((IPenProperties)pen).HasProperty(PropertyID.DISCOVERABLE))
                    {
                        return true;
                    }
                }
                catch (Exception exp)
                {
                    FileLoggerImpl.Instance.error("Failed to set pen to discoverable mode", exp);
                }
            }
            return false;
        }

				private void buttonSetDiscoverable_Click(object sender, EventArgs e)
				{
					// The work runs through UpdateUIAsync. Unlike IsThereAnyPenToDiscover, this
					// loop does not skip PENDIRECTOR pens. It returns Succes even if single pens
					// failed and were logged, and the completion callback does nothing.
					this.UpdateUIAsync(
						() =>
        {
            foreach (IPen pen in PenManager.Instance.GetDockedPens())
            {
                try
                {
                    if (pen is IPenConnection && ((IPenConnection)pen).GetConnection() == ConnectionType.CRADLECOM) { continue; }

                    if (pen is IPenProperties && ((IPenProperties)pen).HasProperty(PropertyID.DISCOVERABLE))
                    {
                        ((IPenProperties)pen).SetProperty(PropertyID.DISCOVERABLE, true);
                    }
                }
                catch (Exception exp)
                {
                    FileLoggerImpl.Instance.error("Failed to set pen to discoverable mode", exp);
                }
            }

            return UpdateInfoResult.Succes;
        },
						(res) =>
        {
            
        });
				}
    }
}
