/*
 * Runs Bluetooth pairing in two modes and then lets the user name the paired device. With no PIN,
 * pairing starts at once on a background task and the UI switches when it completes. With a PIN,
 * the text box accepts only digits, and Next tries to pair, allowing three failed attempts. After
 * success, ChangeToSetNameDlg repurposes the same text box for the device name and the Cancel
 * button becomes Finish. m_state decides what the Cancel, Next and Enter actions do.
 */
using System;
using System.Threading.Tasks;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using penDirector.Properties;
using penDirectorLogic;

namespace penDirector
{
    /// <summary>
    /// Form that will be displayed when pairing is completed
    /// </summary>
    public partial class PairDeviceFinish : PersistentForm
    {
        private LanguageManager _localizationManager;
        /// <summary>
        /// Number of failed PIN attempts processed so far; see ProcessNextButton.
        /// </summary>
        private Int32 _tryCount;

        private enum PairingState
        {
            Initial,
            Paired,
            WrongPin,
        }
        private PairingState m_state;
        /// <summary>
        /// Set by textBoxPin_KeyDown and read by the following KeyPress validation to reject the
        /// character.
        /// </summary>
        private bool nonNumberEntered;

        /// <param name="pinRequired"> If true PIN code must be entered, if false
        /// pairing is started without a PIN code being entered </param>
        public PairDeviceFinish(Boolean pinRequired)
        {
            InitializeComponent();
            _tryCount = 0;
            _localizationManager = penDirectorApp.LocalizationManager;
            _localizationManager.ChangeLanguage += localizationManager_ChangeLanguage;
            localizationManager_ChangeLanguage();

            this.Name = "PairDeviceStart";

            InitializePosition();

            EvmetixBanner banner = new EvmetixBanner(this, (string)penDirectorSettings.Instance.GetProperty("PathToLogo"), Resources.Evmetix_penDirector_banner_408x36);
            banner.Apply();

            if (!pinRequired)
            {
                // Hides the inputs and repaints before pairing starts, so the waiting text is
                // visible.
                ChangeToPairingDlg();

                // PairDevice returning 0 counts as success. The continuation runs on the
                // synchronization context captured in the constructor, so it can update controls.
                Task
                    .Factory
                    .StartNew<Boolean>(() => BluetoothManager.Instance.PairDevice() == 0)
                    .ContinueWith(t =>
                                      {
                                          if (t.Result)
                                          {
                                              ChangeToSetNameDlg();
                                              m_state = PairingState.Paired;
                                          }
                                          else
                                          {
                                              // On failure only Cancel is shown again, and the
                                              // WrongPin state makes Cancel close the dialog with
                                              // DialogResult.Cancel.
                                              labelName.Text = _localizationManager.GetString("IDS_PAIRING_FAIL");
                                              buttonCancel.Visible = true;
                                              m_state = PairingState.WrongPin;
                                          }
                                      }, TaskScheduler.FromCurrentSynchronizationContext());
            }
            else
            {
                // Added only in PIN mode and removed again in ChangeToSetNameDlg.
                textBoxPin.KeyPress += new KeyPressEventHandler(textBoxPin_KeyPressedNumericValdation);
                if ((Boolean)penDirectorSettings.Instance.GetProperty("BTPinCodeMask"))
                {
                    textBoxPin.PasswordChar = '*';
                }
            }
        }

        /// <summary>
        /// Is called when language is changed
        /// </summary>
        private void localizationManager_ChangeLanguage()
        {
            Text = _localizationManager.GetString("IDS_ENTER_PIN_CAPTION");
            labelName.Text = _localizationManager.GetString("ID_FINISHPAIR_PIN");
            buttonCancel.Text = _localizationManager.GetString("ID_FINISHPAIR_BUTTON_CANCEL");
            buttonNext.Text = _localizationManager.GetString("ID_FINISHPAIR_BUTTON_NEXT");
            // The status line is cleared whenever the texts are reloaded.
            labelStatus.Text = "";
        }

        /// <summary>
        /// Is called when the cancel button is pressed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonCancel_Click(object sender, EventArgs e)
        {
            // After pairing this button reads Finish, so it saves the device name and returns OK
            // instead of cancelling.
            if (m_state == PairingState.Paired)
            {
                ProcessFinishButton();
            }
            else
            {
                DialogResult = DialogResult.Cancel;
            }
            Close();
        }

        private void ProcessFinishButton()
        {
            // The text box holds the device name at this point, not a PIN.
            BluetoothManager.Instance.SaveDeviceName(textBoxPin.Text);
            DialogResult = DialogResult.OK;
        }

        private void ProcessNextButton()
        {
            string pin = textBoxPin.Text;
            if (m_state == PairingState.Initial || m_state == PairingState.WrongPin)
            {
                // A return value of 0 means the PIN was accepted.
                if (BluetoothManager.Instance.PairDevice(pin) == 0)
                {
                    ChangeToSetNameDlg();

                    m_state = PairingState.Paired;
                } 
                else
                {
                    // Clearing the box fires TextChanged, which disables Next until at least four
                    // characters are entered again.
                    textBoxPin.Text = string.Empty;
                    labelStatus.Text = _localizationManager.GetString("IDS_WRONGPIN");
                    m_state = PairingState.WrongPin;
                }
            }
            else
            {
                Close();
            }

            if (m_state != PairingState.Paired)
            {
                // Post-increment check: failures 1 and 2 only increment _tryCount, the third
                // (count 2) shows the message and closes the dialog.
                if (_tryCount++ >= 2)
                {
                    MessageBox.Show(_localizationManager.GetString("IDS_WRONG_PIN_3TIMES"), _localizationManager.GetString("IDS_ERROR_MB_CAPTION"),
                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    Close();
                }
            }
        }

        private void buttonNext_Click(object sender, EventArgs e)
        {
            ProcessNextButton();
        }

        private void PairDeviceFinish_FormClosed(object sender, FormClosedEventArgs e)
        {
            buttonCancel_Click(sender, e);
        }

        private void textBoxPin_KeyPressed(object sender, KeyPressEventArgs e)
        {
            // Enter behaves like Next or Finish, but only while Next is enabled.
            if (e.KeyChar == '\r')
            {
                if (buttonNext.Enabled)
                {
                    if (m_state == PairingState.Paired)
                    {
                        ProcessFinishButton();
                    }
                    else
                    {
                        ProcessNextButton();
                    }
                }
            }
        }

        private void textBoxPin_KeyPressedNumericValdation(object sender, KeyPressEventArgs e)
        {
            //ignore non-numeric characters
            if (nonNumberEntered || (textBoxPin.Text.Length >= 16 && e.KeyChar != (char)Keys.Back))
            {
                e.Handled = true;
            }
        }

        private void PairDeviceFinish_FormClosing(object sender, FormClosingEventArgs e)
        {
            //unsubscribe language events
            _localizationManager.ChangeLanguage -= localizationManager_ChangeLanguage;
        }

        private void textBoxPin_KeyDown(object sender, KeyEventArgs e)
        {
            nonNumberEntered = false;
            // Accepts the top-row digits, keypad digits and Backspace; any other key marks the
            // press as non-numeric.
            if (e.KeyCode < Keys.D0 || Keys.D9 < e.KeyCode)
            {
                if (e.KeyCode < Keys.NumPad0 || Keys.NumPad9 < e.KeyCode)
                {
                    if (e.KeyCode != Keys.Back)
                    {
                        nonNumberEntered = true;
                    }
                }
            }
            // Shift is rejected so that shifted digit keys, which produce symbols, are filtered
            // too.
            if (Control.ModifierKeys == Keys.Shift)
            {
                nonNumberEntered = true;
            }
        }

        private void textBoxPin_TextChanged(object sender, EventArgs e)
        {
            if (m_state == PairingState.Paired)
            {
                // In the naming state the Finish button is enabled only for a non-empty name.
                buttonCancel.Enabled = textBoxPin.Text.Length != 0;
            }

            // Requires at least four non-space characters, e.g. "123" keeps Next disabled and
            // "1234" enables it.
            buttonNext.Enabled = textBoxPin.Text.Trim().Length >= 4;
        }

        private void ChangeToPairingDlg()
        {
            Text = _localizationManager.GetString("IDS_PAIRING_TITLE");
            labelName.Text = _localizationManager.GetString("IDS_PAIRING_PEN");
            buttonNext.Visible = false;
            buttonCancel.Visible = false;
            textBoxPin.Visible = false;

            Refresh();
        }

        private void ChangeToSetNameDlg()
        {
            Text = _localizationManager.GetString("IDS_ENTER_NAME_CAPTION");
            labelStatus.Text = _localizationManager.GetString("IDS_PAIRING_SUCC");

            // Change the gui
            buttonCancel.Text = _localizationManager.GetString("ID_FINISHPAIR_BUTTON_FINISH");
            labelName.Text = _localizationManager.GetString("IDS_NAME");
            textBoxPin.Visible = true;
            buttonCancel.Visible = true;
            // Removing both filters lets the device name contain any characters.
            textBoxPin.KeyDown -= textBoxPin_KeyDown;
            textBoxPin.KeyPress -= textBoxPin_KeyPressedNumericValdation;
            textBoxPin.ShortcutsEnabled = true;
            // char.MinValue turns off the PIN masking so the name is shown in plain text.
            textBoxPin.PasswordChar = char.MinValue;
            // Pre-fills the name box with the current device's name.
            textBoxPin.Text = BluetoothManager.Instance._currentDevice.Name;

            buttonNext.Visible = false;
            // The hidden Next button's width is given to the text box.
            textBoxPin.Width += buttonNext.Width;
            Refresh();
        }
    }
}
