/*
 * Settings dialog that loads values from the administrator settings provider into labeled rows,
 * validates a few path, URL and language fields, and writes back only the rows the user changed.
 * The constructor collects the LabeledControl rows from the five group boxes and builds the
 * language list. Load fills each row and subscribes to its Modified event, which is the only thing
 * that enables Apply. Apply and OK both run ValidateProperties first, which sets the shared
 * _bOkInputSettings flag that decides whether saving and closing go ahead. Separate buttons switch
 * log4net levels in several config files and optionally restart a Windows service.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using penDirectorLogic;
using Evmetix.LocalizationLibrary;
using System.ServiceProcess;
using System.Xml;
using System.IO;
using System.ComponentModel;
using System.Text;
using System.Runtime.InteropServices;
using MelnoRel;

namespace PropertyUtil
{
	public partial class PropertyUtilUI : Form
	{
        /// <summary>
        /// Every LabeledControl row from the group boxes, in group box order; both loading and
        /// saving walk this list.
        /// </summary>
        private List<LabeledControl> _targetControls;
        /// <summary>
        /// Languages found under the install directory; stays null when the language manager fails
        /// to initialize, which makes GUILanguage validation only warn.
        /// </summary>
        private Language[] _langs;
        /// <summary>
        /// Result of the last ValidateProperties run. Apply and OK read it to decide whether to
        /// save and close.
        /// </summary>
        private bool _bOkInputSettings;
        /// <summary>
        /// Preformatted list of the available culture codes and native names, appended to the
        /// GUILanguage error message.
        /// </summary>
        private string _strLanguages;
        
        /// <summary>
        /// Writes the path of the special folder identified by nFolder into lpszPath; the caller
        /// must supply a buffer large enough for a path.
        /// </summary>
        [DllImport("shell32.dll", EntryPoint = "SHGetSpecialFolderPath")]
        public static extern bool SHGetSpecialFolderPath(IntPtr hwndOwner, [Out] StringBuilder lpszPath, int nFolder, bool fCreate);
        
        public PropertyUtilUI()
		{
			InitializeComponent();
            // 38 is only the initial capacity; the list grows if there are more rows.
            _targetControls = new List<LabeledControl>(38);
            // Without a settings instance the list stays empty, so Load fills nothing and there
            // are no rows to store.
            if (AdministratorSettings.Instance == null)
            {
                MessageBox.Show("Cannot obtain penDirector settings. Settings won't be saved.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // The same filter runs over each group box; buttons and up-down controls in the boxes
            // are skipped.
            foreach (Control c in globalSettingsGroupBox.Controls)
            {
                if (c is LabeledControl)
                {
                    _targetControls.Add((LabeledControl)c);
                }
            }
            foreach (Control c in synchronizationSettingsGroupBox.Controls)
            {
                if (c is LabeledControl)
                {
                    _targetControls.Add((LabeledControl)c);
                }
            }
            foreach (Control c in penSettingsGroupBox.Controls)
            {
                if (c is LabeledControl)
                {
                    _targetControls.Add((LabeledControl)c);
                }
            }
            foreach (Control c in bluetoothSettingsGroupBox.Controls)
            {
                if (c is LabeledControl)
                {
                    _targetControls.Add((LabeledControl)c);
                }
            }
            foreach (Control c in generalAndSysTraySettigsGroupBox.Controls)
            {
                if (c is LabeledControl)
                {
                    _targetControls.Add((LabeledControl)c);
                }
            }
            LanguageManager languageMan = new LanguageManager();
            // Language files are expected in a Languages subfolder of the install directory read
            // from the settings.
            string installDir = (string)penDirectorSettings.Instance.GetProperty("InstallDir") + "\\Languages\\";
            try
            {
                // On failure _langs and _strLanguages stay null, and GUILanguage validation later
                // warns instead of checking.
                languageMan.Initialize(installDir, null, "2.0");
            }
            catch (Exception)
            {
                return;
            }
            _langs = languageMan.GetLanguagesAvailable();
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            // Each entry adds a newline, the code, " is " and the native name, so two languages
            // give two lines, each starting with a line break.
            for (int i = 0; i < _langs.Length; i++)
            {
                builder.Append(System.Environment.NewLine);
                builder.Append(_langs[i].CultureCode);
                builder.Append(" is ");
                builder.Append(_langs[i].NativeLanguge);
            }
            _strLanguages = builder.ToString();
        }

        void exitBtn_Click(object sender, EventArgs e)
        {
            Close();
        }
        void PropertyUtilUI_Load(object sender, EventArgs e)
        {
            // Puts the stored value into each row and hooks its Modified event; rows that fail
            // show an error and are skipped.
            foreach (LabeledControl c in _targetControls)
            {
                setValueFromProperties(c);
            }
            decimal val;
            // The LogFileSize row holds the stored text; unparsable text falls back to the control
            // maximum of 2000.
            if (!decimal.TryParse(labeledControl4.TextBox.Text, out val))
            {
                val = LogFileSizeUpDown.Maximum;
            }
            try
            {
                // The up-down accepts only 50 to 2000. A stored "20" throws here, the control
                // keeps the value it already holds, 2000, and the handler below copies it back
                // into the row.
                LogFileSizeUpDown.Value = val;
            }
            catch (System.ArgumentOutOfRangeException)
            {
                MessageBox.Show("There were errors while reading LogFileSize property. Value should be between " +
                    LogFileSizeUpDown.Minimum.ToString() + " and " + LogFileSizeUpDown.Maximum.ToString() + ". But was " + val.ToString()
                    + ". Maximum value is assigned.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                LogFileSizeUpDown_ValueChanged(labeledControl4, new EventArgs());
            }
            // Unparsable wake-up time falls back to the minimum, 0, which the messages treat as
            // off; the control range is 0 to 86400.
            if (!decimal.TryParse(labeledControl13.TextBox.Text, out val))
            {
                val = wakeUpTimeUpDwn.Minimum;
            }
            try
            {
                // For example a stored "90000" throws; the control keeps 0 and the row text is
                // rewritten to "0".
                wakeUpTimeUpDwn.Value = val;
            }
            catch (System.ArgumentOutOfRangeException)
            {
                MessageBox.Show("There were errors while reading WakeUpTime property. Value should be between 60 and " +
                    wakeUpTimeUpDwn.Maximum.ToString() + ". But was " + val.ToString() + ". 0(off)is assigned."
                    , "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                wakeUpTimeUpDwn_ValueChanged(labeledControl13.TextBox, new EventArgs());
            }
            // Start the file dialogs at the currently configured files so browsing opens where the
            // user left off.
            if (labeledControl5.TextBox.Text != string.Empty)
            {
                browseForLogoDlg.FileName = labeledControl5.TextBox.Text;
            }
            if (labeledControl14.TextBox.Text != string.Empty)
            {
                browseForWavDlg.FileName = labeledControl14.TextBox.Text;
            }
        }
        void saveBtn_Click(object sender, EventArgs e)
        {
            // Validation must pass before anything is written; it sets _bOkInputSettings, which is
            // checked next.
            ValidateProperties();
            if (!_bOkInputSettings)
            {
                return;
            }
            saveProperties();
        }
        void aboutBtn_Click(object sender, EventArgs e)
        {
            AboutForm f = new AboutForm();
            f.ShowDialog();
        }
        void ValidateProperties()
        {
            // Values 1 to 59 are rejected and reset to 0; 0 and 60 to 86400 pass. Setting Value
            // raises ValueChanged, which updates the row text.
            if ((wakeUpTimeUpDwn.Value != 0) && (wakeUpTimeUpDwn.Value < 60))
            {
                MessageBox.Show("There were errors while validating WakeUpTime property. Value should be between 60 and " + 
                    wakeUpTimeUpDwn.Maximum.ToString() + ". 0(off) is assigned." 
                    , "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                wakeUpTimeUpDwn.Value = 0;
            }
            try
            {
                // Cleared before the checks; each check throws on failure, so the flag is only set
                // to true when all of them pass. Only the first failing field is reported.
                _bOkInputSettings = false;
                // The handlers are called directly with the row's TextBox as sender; the
                // CancelEventArgs is not read by any of them.
                labeledControl3_TextBox_Validation(labeledControl3.TextBox, new CancelEventArgs());
                labeledControl5_TextBox_Validation(labeledControl5.TextBox, new CancelEventArgs());
                labeledControl14_TextBox_Validation(labeledControl14.TextBox, new CancelEventArgs());
                labeledControl15_TextBox_Validation(labeledControl15.TextBox, new CancelEventArgs());
                labeledControl27_TextBox_Validation(labeledControl27.TextBox, new CancelEventArgs());
                labeledControl39_TextBox_Validation(labeledControl39.TextBox, new CancelEventArgs());
                _bOkInputSettings = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        void saveProperties()
        {
            bool lRes = true;
            string moreinfo = string.Empty;
            // Apply is only enabled after a row raised Modified, so with no edits nothing is
            // written and the provider is not saved.
            if (saveBtn.Enabled)
            {
                foreach (LabeledControl cntrl in _targetControls)
                {
                    if (cntrl.IsModified)
                    {
                        // storeProperty shows its own message for a failing row; the flag is reset
                        // regardless so the row is not retried on the next save.
                        lRes = storeProperty(cntrl);
                        cntrl.IsModified = false;
                    }
                }
                try
                {
                    // Persists everything set through SetProperty above; an exception here is
                    // reported with its message appended.
                    AdministratorSettings.Instance.SaveProperties();
                }
                catch (Exception ex)
                {
                    lRes = false;
                    moreinfo = ex.Message;
                }
            }
            // On failure Apply stays enabled so the user can try again.
            if (!lRes)
            {
                MessageBox.Show("There were errors while saving." + moreinfo, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            saveBtn.Enabled = false;
        }

        /// <summary>
        /// Returns "1" only when the whole file, after removing spaces, tabs and line breaks, is
        /// exactly "EvmetixStreamingUUID=1". For example, "EvmetixStreamingUUID = 1\r\n" gives "1". Any
        /// other content, a missing file or a read error gives "0".
        /// </summary>
        string GetStreamingUUIDValue()
        {
            string sUUID_setValue = "0";
            System.IO.StreamReader sr = null;
            char[] c = null;
            try
            {
                string sUUID_Result;

                // The 32-bit Common Files variable exists only on 64-bit Windows; elsewhere the
                // regular Common Files folder is used.
                string comProgFilePath = Environment.GetEnvironmentVariable("COMMONPROGRAMFILES(X86)");
                if (comProgFilePath == null)
                    comProgFilePath = Environment.GetFolderPath( Environment.SpecialFolder.CommonProgramFiles );
                string sFileName = comProgFilePath + "\\Evmetix\\Streamer\\btservice.txt";

                FileInfo file = new FileInfo(sFileName);
                sr = new StreamReader(sFileName);

                // get file length and read the contents into a block
                // of memory equal to the length of the file.
                c = new Char[file.Length];

                sr.Read(c, 0, (int)file.Length);

                sUUID_Result = new String(c);
                sUUID_Result = sUUID_Result.Replace(" ", "");
                sUUID_Result = sUUID_Result.Replace("\t", "");
                sUUID_Result = sUUID_Result.Replace(System.Environment.NewLine, "");

                if(String.Equals(sUUID_Result, "EvmetixStreamingUUID=1", StringComparison.Ordinal))
                    sUUID_setValue="1";
            }
            catch (Exception)
            {
            }
            finally
            {
                // The reader is closed whether or not reading or the comparison threw.
                if (sr != null)
                    sr.Close();

                if (sr != null)
                    sr = null;

                c = null;

            }


            return sUUID_setValue;
        }

        void setValueFromProperties(LabeledControl cntrl)
        {
            string key = null;
            PropertyProvider provider = AdministratorSettings.Instance;
            try
            {
                if (cntrl.EnableCheckBox)
                {
                    // Checkbox rows store under the title plus the checkbox caption, for example
                    // "SyncMode" + "Enabled" gives "SyncModeEnabled" and "SyncTab" + "Visible"
                    // gives "SyncTabVisible".
                    key = cntrl.ControlTitle + cntrl.CheckBox.Text;
                    Property p = provider.GetProperty(key);
                    // Relies on the explicit conversion from Property to bool; a failing
                    // conversion lands in the catch below.
                    cntrl.CheckBox.Checked = (bool)p;
                }
                if (cntrl.EnableTextbox)
                {
                    string val;
                    key = cntrl.ControlTitle;
                    // This row is read from the text file, not from the settings provider.
                    if (String.Equals(key, "EvmetixStreamingUUID", StringComparison.Ordinal))
                    {
                        val = GetStreamingUUIDValue();
                    }
                    else
                    {
                        Property p = provider.GetProperty(key);
                        val = p.Value;
                    }
                    cntrl.TextBox.Text = val;                    
                }
                if (cntrl.EnableComboBox)
                {
                    key = cntrl.ControlTitle;
                    Property comboProperty = provider.GetProperty(key);
                    ComboBox.ObjectCollection items = cntrl.ComboBox.Items;
                    int i = 0;
                    // Matching is exact string equality against the designer items. A stored "0"
                    // selects "None" when the list has it (BatteryAlert), otherwise the item "0"
                    // (AutoPower); "30" in BatteryAlert selects index 3.
                    for (; i < items.Count; i++)
                    {
                        if ((comboProperty.Value == "0") && (items[i].ToString() == "None"))
                        {
                            cntrl.ComboBox.SelectedIndex = i;
                            break;
                        }
                        else if (((string)items[i]).Equals(comboProperty.Value))
                        {
                            cntrl.ComboBox.SelectedIndex = i;
                            break;
                        }
                    }
                    // No item matched; the exception skips the reset and event hookup below, so
                    // edits to that row never enable Apply.
                    if (i == items.Count)
                    {
                        throw new Exception("Setting value does not match any of the predefined ones. Value found: " + comboProperty.Value);
                    }
                }
                // Rows start with IsModified true from the designer, and the assignments above are
                // not user edits, so the flag is cleared only after loading.
                cntrl.IsModified = false;
                // Any later edit to this row enables Apply; Load runs once, so each row gets one
                // handler.
                cntrl.Modified += (object sender, EventArgs args) => { saveBtn.Enabled = true; };
            }
            catch (Exception ex)
            {
                MessageBox.Show("Cannot process pendirector '" + key + "' property. Property not set:" +ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        bool storeProperty(LabeledControl cntrl)
        {
            string key = null;
            bool retVal = false;
            PropertyProvider provider = AdministratorSettings.Instance;
            try
            {
                if (cntrl.EnableCheckBox)
                {
                    // Uses the same keys as setValueFromProperties so a loaded value is written
                    // back to the same property.
                    key = cntrl.ControlTitle + cntrl.CheckBox.Text;
                    provider.SetProperty(key, cntrl.CheckBox.Checked);
                }
                if (cntrl.EnableTextbox)
                {
                    key = cntrl.ControlTitle;
                    provider.SetProperty(key, cntrl.TextBox.Text);
                }
                if (cntrl.EnableComboBox)
                {
                    key = cntrl.ControlTitle;
                    // Writes the visible item text, so a selected "None" is stored as "None", not
                    // "0".
                    provider.SetProperty(key, cntrl.ComboBox.Text);
                }
                // Reached only when every enabled part of the row was stored without an exception.
                retVal = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show("Cannot process pendirector '" + key + "' property. Property not stored:" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return retVal;
        }
        void LogFileSizeUpDown_ValueChanged(object sender, EventArgs e)
        {
            // Mirrors the up-down into the LogFileSize row, whose text is what storeProperty
            // writes.
            labeledControl4.TextBox.Text = LogFileSizeUpDown.Value.ToString();
        }
        void BrowsePathToLogoButton_Click(object sender, EventArgs e)
        {
            if (browseForLogoDlg.ShowDialog() == DialogResult.OK)
            {
                labeledControl5.TextBox.Text = browseForLogoDlg.FileName;
            }
        }
        void browseDFUButton_Click(object sender, EventArgs e)
        {
            if (browseForDFUDlg.ShowDialog() == DialogResult.OK)
            {
                labeledControl15.TextBox.Text = browseForDFUDlg.FileName;
            }
        }
        void wakeUpTimeUpDwn_ValueChanged(object sender, EventArgs e)
        {
            // Same mirroring for the WakeUpTime row.
            labeledControl13.TextBox.Text = wakeUpTimeUpDwn.Value.ToString();
        }

        void ValidateFilePath(string path, string fieldName)
        {
            // Throws instead of returning a result so ValidateProperties can stop at the first bad
            // field and show the message.
            if(!File.Exists(path))
                throw new Exception(fieldName + ": bad path or file not found!");
        }

        void ValidateTextBox(string text, string fieldName)
        {
            if (String.IsNullOrEmpty(text))
                throw new Exception("Field " + fieldName + " is empty!");
        }

        void labeledControl3_TextBox_Validation(object sender, CancelEventArgs e)
        {
            string path = ((System.Windows.Forms.TextBox)sender).Text;
            ValidateTextBox(path, "LogFileLocation");
            // A missing directory is accepted if it can be created; the test directory is then
            // removed again.
            if (!Directory.Exists(path))
            {
                try
                {
                    System.IO.Directory.CreateDirectory(path);
                }
                catch (Exception ex)
                {
                    // Rethrown with the field name so the user knows which setting failed.
                    throw new Exception("LogFileLocation: " + ex.Message);
                }
                finally
                {
                    try
                    {
                        // Runs even when creation failed; Directory.Delete removes only the last,
                        // empty directory, and its own errors are ignored.
                        System.IO.Directory.Delete(path);
                    }
                    catch (System.Exception) { }
                }

            }
        }
        void labeledControl5_TextBox_Validation(object sender, CancelEventArgs e)
        {
            string path = ((System.Windows.Forms.TextBox)sender).Text;
            // An empty logo path is allowed; a non-empty one must name an existing file.
            if (String.IsNullOrEmpty(path))
                return;
            ValidateFilePath(path, "PathToLogo");
        }
        void labeledControl14_TextBox_Validation(object sender, CancelEventArgs e)
        {
            string path = ((System.Windows.Forms.TextBox)sender).Text;
            // The sound path is required and must name an existing file.
            ValidateTextBox(path, "SyncOkSound");
            ValidateFilePath(path, "SyncOkSound");
        }
        void labeledControl15_TextBox_Validation(object sender, CancelEventArgs e)
        {
            string path = ((System.Windows.Forms.TextBox)sender).Text;
            // An empty DFU path is allowed; otherwise the file must exist.
            if (String.IsNullOrEmpty(path))
                return;
            ValidateFilePath(path, "PathToDfu");
        }
        void labeledControl27_TextBox_Validation(object sender, CancelEventArgs e)
        {
            string url = ((System.Windows.Forms.TextBox)sender).Text;
            if (String.IsNullOrEmpty(url))
                return;
            Uri uri;
            if (!url.StartsWith("http://") || !Uri.TryCreate(url, UriKind.Absolute, out uri))
                throw new Exception("Bad URL format, please fix!");
        }
        void labeledControl39_TextBox_Validation(object sender, CancelEventArgs e)
        {
            if (_langs == null)
            {
                MessageBox.Show("No language files detected, GUILanguage wouldn't be checked."
                    , "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            string val = ((System.Windows.Forms.TextBox)sender).Text;
            ValidateTextBox(val, "GuiLanguage");
            for (int i = 0; i < _langs.Length; i++)
            {
                // Compared as strings; the text must equal one of the culture codes exactly.
                if (string.Equals(_langs[i].CultureCode.ToString(), val))
                {
                    return;
                }
            }
            throw new Exception("Wrong language index. Choose one of the available indexes:" + _strLanguages);
        }
        void syncOkSoundBrowseBtn_Click(object sender, EventArgs e)
        {
            if (browseForWavDlg.ShowDialog() == DialogResult.OK)
            {
                labeledControl14.TextBox.Text = browseForWavDlg.FileName;
            }
        }

        void okBtn_Click(object sender, EventArgs e)
        {
            // Runs the Apply path; closing happens only when validation passed, even if storing
            // then reported an error.
            saveBtn_Click(saveBtn, new EventArgs());
            if (!_bOkInputSettings)
            {
                return;
            }
            exitBtn_Click(exitBtn, new EventArgs());
        }


        void wakeUpTimeUpDwn_KeyPress(object sender, KeyPressEventArgs e)
        {
            // On a digit key the row text is cleared and rewritten from Value, which at this point
            // does not yet include the typed digit.
            if (char.IsDigit(e.KeyChar))
            {
                // Clearing first makes the next assignment a real text change, because setting a
                // TextBox to its current text raises no TextChanged.
                labeledControl13.TextBox.Text = string.Empty;
                labeledControl13.TextBox.Text = wakeUpTimeUpDwn.Value.ToString();
            }
        }

        void LogFileSizeUpDown_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (char.IsDigit(e.KeyChar))
            {
                labeledControl4.TextBox.Text = string.Empty;
                labeledControl4.TextBox.Text = LogFileSizeUpDown.Value.ToString();
            }
        }

        void UpdateLog4netFile(string logfile, bool enable)
        {
            // Missing config files are skipped; the program may not be installed for every
            // profile.
            if (!File.Exists(logfile))
                return;

            try
            {
                XmlDocument xml = new XmlDocument();
                // Disables resolution of external DTDs and entities while loading the config.
                xml.XmlResolver = null;
                xml.Load(logfile);
                // If the file has no log4net/root/level node this is null and the next line
                // throws, which the empty catch swallows and leaves the file unchanged.
                XmlNode level = xml.SelectSingleNode("log4net/root/level");
                if (level.Attributes != null)
                    for (int i = 0; i < level.Attributes.Count; ++i)
                    {
                        XmlNode attr = level.Attributes.Item(i);
                        // Only the value attribute is changed: "ALL" turns logging fully on and
                        // "OFF" turns it off.
                        if (attr.LocalName == "value")
                        {
                            if (enable)
                                attr.Value = "ALL";
                            else
                                attr.Value = "OFF";
                        }
                    }
                xml.Save(logfile);
            }
            catch { }
        }

        private string GetSystemDirectory()
        {
            // 260 characters is the classic Windows maximum path length.
            StringBuilder systemX86Path = new StringBuilder(260);
            // On 64-bit Windows the x86 system folder is the 32-bit one, whose
            // config\systemprofile holds the SYSTEM account's roaming data.
            PropertyUtilUI.SHGetSpecialFolderPath(IntPtr.Zero, systemX86Path, (int)Environment.SpecialFolder.SystemX86, false);
            return systemX86Path.ToString();
        }

        void UpdateLog4netFiles(bool enable)
        {
            // Three config files are updated: one under common application data, one in the
            // current user's roaming data and one in the SYSTEM profile.
            string penAccessLog4NetPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            penAccessLog4NetPath += "\\Evmetix\\PenAccess\\Log4Net.xml";
            string liveSdkUserLog4NetPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            liveSdkUserLog4NetPath += "\\Evmetix\\LiveSdk\\Log4Net.xml";
            string liveSdkSystemProfileLog4NetPath = GetSystemDirectory() +
                "\\config\\systemprofile\\AppData\\Roaming\\Evmetix\\LiveSdk\\Log4Net.xml";

            UpdateLog4netFile(penAccessLog4NetPath, enable);
            UpdateLog4netFile(liveSdkUserLog4NetPath, enable);
            UpdateLog4netFile(liveSdkSystemProfileLog4NetPath, enable);
            SetWindowsXpLogsEx(enable);
        }

        private void SetWindowsXpLogsEx(bool enable)
        {
            string winXpLogPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            string[] pathItems = winXpLogPath.Split(new char[] { '\\', '/' });
            if (pathItems == null || pathItems.Length < 2)
                return;

            // Replacing that part gives the same roaming folder for the LocalService account.
            pathItems[pathItems.Length - 2] = "LocalService";
            string sLogPath = string.Join("\\", pathItems);
            string liveSdkLocalServiceLog4NetPath = sLogPath + "\\Evmetix\\LiveSdk\\Log4Net.xml";
            UpdateLog4netFile(liveSdkLocalServiceLog4NetPath, enable);
        }
        
        void UpdateLogsConfiguration(bool enable)
        {
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                UpdateLog4netFiles(enable);
            }
            catch (System.Exception)
            {
                MessageBox.Show("Failed to change logs configuration.");
            }
            // The question is asked even when the files could not be updated.
            DialogResult dr = MessageBox.Show(this, "The Evmetix.Live.PenAccess.WindowsService should be restarted for changes to take effect. Restart it now?",
                "Restart Evmetix.Live.PenAccess.WindowsService", MessageBoxButtons.YesNo,  MessageBoxIcon.Warning);
            if(dr == DialogResult.No)
                return; 

            try
            {
                ServiceController service = null;
                // Each wait below gives up after 15 seconds and throws, which the catch reports.
                TimeSpan timeout = TimeSpan.FromMilliseconds(15000.00);
                service = new ServiceController("Evmetix.Live.PenAccess.WindowsService");
                // Stop is only sent when the service is running or starting; a stopping service is
                // simply waited on.
                if ((service.Status != ServiceControllerStatus.Stopped) && (service.Status != ServiceControllerStatus.StopPending))
                    service.Stop();
                service.WaitForStatus(ServiceControllerStatus.Stopped, timeout);
                // WaitForStatus refreshes Status, so after a successful wait it reads Stopped and
                // Start is sent.
                if ((service.Status != ServiceControllerStatus.Running) && (service.Status != ServiceControllerStatus.StartPending))
                    service.Start();
                service.WaitForStatus(ServiceControllerStatus.Running, timeout);
            }
            catch (System.Exception)
            {
                MessageBox.Show("Failed to restart Evmetix.Live.PenAccess.WindowsService service.");
            }
            Cursor.Current = Cursors.Default;
        }

        private void btnEnableLogs_Click(object sender, EventArgs e)
        {
            UpdateLogsConfiguration(true);
            // After the local update, the helper is called with this form and the same flag.
            PropertyUtilHelpers.UpdateLogsConfiguration(this, true);
        }

        private void btnDisableLogs_Click(object sender, EventArgs e)
        {
            UpdateLogsConfiguration(false);
            // Same two steps as enabling, with logging turned off.
            PropertyUtilHelpers.UpdateLogsConfiguration(this, false);
        }
    }
}
