/*
 * Scans for Bluetooth devices, lists them and lets the user choose one to pair, then opens
 * PairDeviceFinish for that choice and passes its result on as this dialog's result. The
 * constructor starts a scan through BluetoothScanHelper, and its completion callback fills the
 * list and enables Pair. Refresh repeats the scan with a new helper. The _searchButtonEnabled flag
 * holds the radio state from BluetoothManager events, so scan completion and cancel re-enable
 * Refresh only while the radio is up. Language and radio subscriptions are removed in FormClosing.
 */
using System;
using System.Windows.Forms;
using penDirectorLogic;
using System.Collections.Generic;
using Evmetix.LocalizationLibrary;


namespace penDirector
{
    public partial class PairDeviceProcess : PersistentForm
    {
        /// <summary>
        /// Taken from penDirectorApp, so the ChangeLanguage subscription made here must be removed
        /// when the form closes.
        /// </summary>
        private LanguageManager _localizationManager;

        /// <summary>
        /// Replaced on every scan and set to null when a running scan is cancelled; the Pair
        /// handler indexes its ScannedDevices with the list box position.
        /// </summary>
        private BluetoothScanHelper _btScanHelper;

        /// <summary>
        /// Starts true, so before any radio event a finished scan re-enables Refresh.
        /// </summary>
        private bool _searchButtonEnabled = true;

        public PairDeviceProcess()
        {
            InitializeComponent();

            // Localization part

            _localizationManager = penDirectorApp.LocalizationManager;
            _localizationManager.ChangeLanguage +=
                new ChangeLanguageEvent(localizationManager_ChangeLanguage);
            // Called directly so the captions are set before any language change is raised.
            localizationManager_ChangeLanguage();
            // Set before InitializePosition, so the position calls see "PairDeviceStart" rather
            // than the designer name.
            this.Name = "PairDeviceStart";
            InitializePosition();

            // Pair stays disabled until a scan returns at least one device.
            buttonPair.Enabled = false;
            scanForDevices();

            EvmetixBanner banner = new EvmetixBanner(this,
                                                 (string)penDirectorSettings.Instance.GetProperty("PathToLogo"),
                                                 Properties.Resources.Evmetix_penDirector_banner_408x36);
            banner.Apply();
        }

        private void localizationManager_ChangeLanguage()
        {
            this.Text = _localizationManager.GetString("IDS_FOUND_CAPTION");
            this.buttonRefresh.Text = _localizationManager.GetString("ID_PAIRPROCESS_BUTTONSEARCHAGAIN");
            this.buttonPair.Text = _localizationManager.GetString("ID_PAIRPROCESS_BUTTON_ADD");
            this.buttonCancel.Text = _localizationManager.GetString("ID_PAIRPROCESS_BUTTON_CANCEL");
        }


        /// <summary>
        /// Disables Refresh and shows a placeholder row; Refresh() repaints before the scan starts,
        /// and a new helper means ScannedDevices always belongs to the latest scan.
        /// </summary>
        private void scanForDevices()
        {
            this.buttonRefresh.Enabled = false;
            m_listBoxDevices.Items.Clear();
            m_listBoxDevices.Items.Add(_localizationManager.GetString("IDS_ACTION_SEARCH_PEN"));
            this.Refresh();

            _btScanHelper = new BluetoothScanHelper();
            _btScanHelper.ScanDevices(scanDevicesFinished);
        }

        /// <summary>
        /// Items are added in deviceList order, so a list index maps straight to ScannedDevices;
        /// for 3 devices the rows are 0 to 2 and row 0 is selected. An empty result shows one "no
        /// pens" row and leaves Pair as it was.
        /// </summary>
        private void scanDevicesFinished()
        {
            List<PenDirectorBTDevice> deviceList = _btScanHelper.ScannedDevices;
            m_listBoxDevices.Items.Clear();
            
            if (deviceList.Count == 0)
            {
                m_listBoxDevices.Items.Add(_localizationManager.GetString("IDS_NO_PENS_FOUND"));
            }
            else
            {
                for (int i = 0; i < deviceList.Count; i++)
                {
                    m_listBoxDevices.Items.Add(deviceList[i].Name);
                }
                m_listBoxDevices.SelectedIndex = 0;
                buttonPair.Enabled = true;
            }
            // Stays disabled if the radio went down during the scan.
            this.buttonRefresh.Enabled = _searchButtonEnabled;
            this.Refresh();
        }

        private void buttonRefresh_Click(object sender, EventArgs e)
        {
            scanForDevices();
        }

        private void buttonPair_Click(object sender, EventArgs e)
        {
            int index = m_listBoxDevices.SelectedIndex;
            if (index >= 0)
            {
                // The Count check stops a selected placeholder row from being used as a device
                // index.
                if (_btScanHelper != null && _btScanHelper.ScannedDevices.Count > 0)
                {
                    // The chosen device is kept on the BluetoothManager singleton;
                    // PairDeviceFinish receives only its PinRequired flag.
                    BluetoothManager.Instance._currentDevice = _btScanHelper.ScannedDevices[index];

                    this.Hide();
                    SavePosition();
                    PairDeviceFinish pairDialog = new PairDeviceFinish(BluetoothManager.Instance._currentDevice.BTDevice.PinRequired);
                    DialogResult dialogResult = pairDialog.ShowDialog();
                    // Takes the child's location, so the next dialog appears where the last one
                    // was.
                    Location = pairDialog.Location;
                    if (dialogResult == DialogResult.OK)
                    {
                        this.DialogResult = DialogResult.OK;
                        Close();
                    }
                    else
                    {
                        this.DialogResult = DialogResult.Cancel;
                        Close();
                    }
                }
            }
        }

        /// <summary>
        /// While a scan task runs, Cancel stops it and keeps the dialog open with a "no pens" row.
        /// Otherwise it saves the position and closes with Cancel.
        /// </summary>
        private void buttonCancel_Click(object sender, EventArgs e)
        {
            if (_btScanHelper != null && _btScanHelper.RunningScanTask)
            {
                _btScanHelper.StopScanning();
                _btScanHelper = null;

                this.buttonRefresh.Enabled = _searchButtonEnabled;
                m_listBoxDevices.Items.Clear();
                m_listBoxDevices.Items.Add(_localizationManager.GetString("IDS_NO_PENS_FOUND"));
                this.Refresh();
            }
            else
            {
                SavePosition();

                this.DialogResult = DialogResult.Cancel;
                Close();
            }
        }

        private void PairDeviceProcess_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A new delegate still removes the handler because delegates compare equal by target
            // and method.
            _localizationManager.ChangeLanguage -=
                new ChangeLanguageEvent(localizationManager_ChangeLanguage);

            BluetoothManager.Instance.RadioDown -= RadioStatusDown;
            BluetoothManager.Instance.RadioUp -= RadioStatusUp;
        }

        private void PairDeviceProcess_Load(object sender, EventArgs e)
        {
            // Subscribed on Load and removed in FormClosing, so the pair covers the form's visible
            // life.
            BluetoothManager.Instance.RadioDown += RadioStatusDown;
            BluetoothManager.Instance.RadioUp += RadioStatusUp;
        }

        private void RadioStatusDown()
        {
            // The event may be raised off the UI thread, so the update is marshalled. Setting the
            // flag to false keeps a later scan completion from re-enabling Refresh.
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                this.buttonRefresh.Enabled = _searchButtonEnabled = false;
                m_listBoxDevices.Items.Clear();
                this.buttonPair.Enabled = false;
            }));
        }

        private void RadioStatusUp()
        {
            this.InvokeOnOtherThreadIfRequired(new MethodInvoker(() =>
            {
                // Only Refresh comes back; the list and Pair stay empty until a new scan.
                this.buttonRefresh.Enabled = _searchButtonEnabled = true;
            }));
        }

    }
}
