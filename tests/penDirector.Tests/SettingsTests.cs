/*
 * Drives the program's settings dialogs from tests and provides the Ui helpers that the pen panel
 * tests also use. A test opens a sheet through a main-menu item, and a click that opens a modal
 * dialog is queued with Post. The test then finds that dialog with Wait, fills it and closes it,
 * or answers a message box with Answer. Results are checked through the program's singletons and
 * through files under the fixture's Root and Store. Every test closes its sheet and restores the
 * files it touched in finally, because all tests share one running program.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using penDirectorLogic;
using Xunit;

namespace penDirector.Tests
{
    /// <summary>Drives the settings window and the dialogs it opens, on the program's UI thread.</summary>
    internal static class Ui
    {
        /// <summary>Starts a click that may open a modal dialog, without waiting for it.</summary>
        public static void Post(AppFixture fx, Action a)
        {
            // BeginInvoke queues the action on the UI thread and returns at once, so the test
            // thread stays free to wait for and answer a dialog that the action shows modally.
            fx.Main.BeginInvoke(a);
        }

        public static T Wait<T>(AppFixture fx, Func<T, bool> fits = null) where T : Form
        {
            T form = null;
            // Each poll scans Application.OpenForms on the UI thread for the first visible form of
            // type T that passes fits, or for any visible one when fits is null; the match is kept
            // in form as a side effect of the condition.
            AppFixture.WaitFor(() => (form = fx.OnUi(() => Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible && (fits == null || fits(f))))) != null, 20);
            return form;
        }

        /// <summary>Answers the message box shown (Mono's message box form) with the button of that text.</summary>
        public static void Answer(AppFixture fx, string button)
        {
            Form box = Wait<Form>(fx, f => f.GetType().Name == "MessageBoxForm");
            // Ampersands are removed before comparing, so a mnemonic caption such as "&Yes"
            // matches "Yes".
            fx.OnUi(() => box.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == button).PerformClick());
        }

        public static T C<T>(Control parent, string name) where T : Control
        {
            // Find with true searches nested containers too; the first match is taken, and a
            // missing name throws when indexing the empty array.
            return (T)parent.Controls.Find(name, true)[0];
        }

        public static PagesSheet Open(AppFixture fx, string menuItem)
        {
            return fx.OnUi(() =>
            {
                // The click and the read of PageSheet run in one UI call, so the returned sheet is
                // the one this click opened.
                AppFixture.Field<ToolStripMenuItem>(fx.Main, menuItem).PerformClick();
                return fx.Main.PageSheet;
            });
        }

        public static void Close(AppFixture fx, PagesSheet sheet)
        {
            fx.OnUi(() => AppFixture.Field<Button>(sheet, "cancelBtn").PerformClick());
            // Waiting for disposal makes sure the next test opens a new sheet rather than one
            // still closing.
            AppFixture.WaitFor(() => fx.OnUi(() => sheet.IsDisposed), 10);
        }
    }

    [Collection("penDirector")]
    public class SettingsTests
    {
        /// <summary>
        /// Same shared fixture as in the panel tests.
        /// </summary>
        private readonly AppFixture _fx;

        public SettingsTests(AppFixture fx)
        {
            _fx = fx;
        }

        private void FillConfiguration(string name, string url, string addresses)
        {
            // Used after Add or Edit has been posted; it waits for the configuration dialog to
            // become visible.
            ConfigurationDialog dlg = Ui.Wait<ConfigurationDialog>(_fx);
            _fx.OnUi(() =>
            {
                Ui.C<TextBox>(dlg, "nameTextBox").Text = name;
                Ui.C<TextBox>(dlg, "urlTextBox").Text = url;
                Ui.C<TextBox>(dlg, "addressesTextBox").Text = addresses;
            });
            // OK is posted because it can raise a modal error box, as in the wrong-address test,
            // which the caller then answers.
            Ui.Post(_fx, () => Ui.C<Button>(dlg, "okButton").PerformClick());
        }

        [Fact]
        public void PenDataTransferConfigurationIsAddedEditedAndDeletedThroughTheDialog()
        {
            // The folder is created up front; the test reads the saved configurations from this
            // file.
            string confFile = Path.Combine(_fx.Root, "data", "Inkvendor", "penDirector", "penDirectorConf.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(confFile));
            PagesSheet sheet = Ui.Open(_fx, "penDispatcherMenuItem");
            try
            {
                // The menu item opens the sheet on the dispatcher tab, so SelectedPage is that
                // tab.
                penDispatcherTab tab = _fx.OnUi(() => (penDispatcherTab)sheet.SelectedPage);
                ListView list = AppFixture.Field<ListView>(tab, "lbConfigurations");

                // Posted because Add opens the dialog modally.
                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "btnAdd").PerformClick());
                FillConfiguration("Test test", "http://127.0.0.1:8099/test", "1.2.3.*");
                AppFixture.WaitFor(() => _fx.OnUi(() => list.Items.Cast<ListViewItem>().Any(i => i.Text == "Test test")), 10);
                penDirectorConfiguration conf = ConfigurationManager.Instance.Configurations.Single(c => c.Name == "Test test");
                // The addresses text "1.2.3.*" is stored as one entry.
                Assert.Equal(new[] { "1.2.3.*" }, conf.SubscribedAdressesData.StringAdresses);
                Assert.Contains("http://127.0.0.1:8099/test", File.ReadAllText(confFile));

                // Edit acts on the selected list item, so the added one is selected first.
                _fx.OnUi(() => list.Items.Cast<ListViewItem>().First(i => i.Text == "Test test").Selected = true);
                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "btnEdit").PerformClick());
                FillConfiguration("Test edited", "http://127.0.0.1:8099/testb", "1.2.3.*");
                AppFixture.WaitFor(() => _fx.OnUi(() => list.Items.Cast<ListViewItem>().Any(i => i.Text == "Test edited")), 10);
                Assert.Contains("http://127.0.0.1:8099/testb", File.ReadAllText(confFile));

                _fx.OnUi(() =>
                {
                    list.Items.Cast<ListViewItem>().First(i => i.Text == "Test edited").Selected = true;
                    AppFixture.Field<Button>(tab, "btnDelete").PerformClick();
                });
                // Checked without waiting: Delete has already removed the entry from the file and
                // from the manager when the click returns.
                Assert.DoesNotContain("Test edited", File.ReadAllText(confFile));
                Assert.DoesNotContain(ConfigurationManager.Instance.Configurations, c => c.Name == "Test edited");
            }
            finally
            {
                Ui.Close(_fx, sheet);
            }
        }

        [Fact]
        public void ConfigurationWithAWrongPageAddressIsRefusedAndNotSaved()
        {
            PagesSheet sheet = Ui.Open(_fx, "penDispatcherMenuItem");
            try
            {
                penDispatcherTab tab = _fx.OnUi(() => (penDispatcherTab)sheet.SelectedPage);
                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "btnAdd").PerformClick());
                // An empty URL and the address "1.2.x.4" are entered, so OK shows an error box
                // instead of closing the dialog.
                FillConfiguration("Test wrong", "", "1.2.x.4");
                Ui.Answer(_fx, "OK");
                // After the box is answered, the same dialog is still open and is dismissed with
                // Cancel.
                ConfigurationDialog dlg = Ui.Wait<ConfigurationDialog>(_fx);
                _fx.OnUi(() => Ui.C<Button>(dlg, "cancelButton").PerformClick());
                AppFixture.WaitFor(() => _fx.OnUi(() => !dlg.Visible), 10);
                // ModifiedConfigurations is checked, so not even an unsaved change may hold the
                // refused entry.
                Assert.DoesNotContain(ConfigurationManager.Instance.ModifiedConfigurations, c => c.Name == "Test wrong");
            }
            finally
            {
                Ui.Close(_fx, sheet);
            }
        }

        [Fact]
        public void PinAndPasswordSetOnTheUsbPenPanelAreWrittenToThePen()
        {
            // Built like NewSerial in the panel tests, with its own prefix.
            string serial = "PENPIN" + Guid.NewGuid().ToString("N").Substring(0, 6);
            string pen = Path.Combine(_fx.Store, serial);
            PagesSheet sheet = Ui.Open(_fx, "penSettingsStripMenuItem");
            try
            {
                _fx.DockPen(serial, "type=USB\npin=1234\n", null);
                ComboBox pens = _fx.OnUi(() => Ui.C<ComboBox>(sheet, "cmbCurrentPen"));
                AppFixture.WaitFor(() => _fx.OnUi(() => pens.Items.Cast<object>().Any(i => i.ToString().Contains(serial))), 20);
                _fx.OnUi(() => pens.SelectedItem = pens.Items.Cast<object>().First(i => i.ToString().Contains(serial)));
                Button change = _fx.OnUi(() => Ui.C<Button>(sheet, "btnChangePIN"));
                AppFixture.WaitFor(() => _fx.OnUi(() => change.Enabled), 20);

                Ui.Post(_fx, () => change.PerformClick());
                ChangePinDlg dlg = Ui.Wait<ChangePinDlg>(_fx);
                // The chained assignment puts "4321" in both the new and the confirm box.
                _fx.OnUi(() => Ui.C<TextBox>(dlg, "edtNewPin").Text = Ui.C<TextBox>(dlg, "edtConfirmPin").Text = "4321");
                Ui.Post(_fx, () => Ui.C<Button>(dlg, "btnOK").PerformClick());
                // The new PIN replaces the docked value pin=1234 in the properties.
                AppFixture.WaitFor(() => File.ReadAllText(Path.Combine(pen, "properties")).Contains("pin=4321"), 10);

                // The pen has no password, so the password button opens SetPasswordDlg.
                Button password = _fx.OnUi(() => Ui.C<Button>(sheet, "btnChangePassword"));
                AppFixture.WaitFor(() => _fx.OnUi(() => password.Enabled), 20);
                Ui.Post(_fx, () => password.PerformClick());
                SetPasswordDlg set = Ui.Wait<SetPasswordDlg>(_fx);
                _fx.OnUi(() =>
                {
                    Ui.C<TextBox>(set, "edtNewPassword").Text = Ui.C<TextBox>(set, "edtConformPassword").Text = "secret";
                    Ui.C<TextBox>(set, "edtPasswordHint").Text = "test hint";
                });
                Ui.Post(_fx, () => Ui.C<Button>(set, "btnOK").PerformClick());
                AppFixture.WaitFor(() => File.ReadAllText(Path.Combine(pen, "properties")).Contains("password=secret"), 10);
                // The hint is checked once the password has appeared in the file.
                Assert.Contains("passwordhint=test hint", File.ReadAllText(Path.Combine(pen, "properties")));
            }
            finally
            {
                Ui.Close(_fx, sheet);
                // The docked marker is deleted before the folder, but unlike Remove this does not
                // wait for the program to drop the pen.
                File.Delete(Path.Combine(pen, "docked"));
                Directory.Delete(pen, true);
            }
        }

        [Fact]
        public void PairedPenIsRenamedAndRemovedOnTheBluetoothTab()
        {
            string serial = "PENBT" + Guid.NewGuid().ToString("N").Substring(0, 6);
            string pen = Path.Combine(_fx.Store, serial), paired = Path.Combine(_fx.Store, ".bluetooth-paired");
            Directory.CreateDirectory(pen);
            // The pen is written straight into the store, not docked; the paired file line has the
            // form "address serial name".
            File.WriteAllText(Path.Combine(pen, "properties"), "serial=" + serial + "\nname=Test pen\nbtaddress=00:11:22:E2:44:55\n");
            File.AppendAllText(paired, "00:11:22:E2:44:55 " + serial + " Test pen\n");
            PagesSheet sheet = Ui.Open(_fx, "bluetoothToolStripMenuItem");
            try
            {
                BluetoothTab tab = _fx.OnUi(() => (BluetoothTab)sheet.SelectedPage);
                ListBox list = AppFixture.Field<ListBox>(tab, "m_pairedPensListBox");
                // RefreshList makes the list read the new paired line, and the pen is then
                // selected by its name.
                _fx.OnUi(() => { tab.RefreshList(); list.SelectedItem = "Test pen"; });

                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "renameBtn").PerformClick());
                RenameDevice dlg = Ui.Wait<RenameDevice>(_fx);
                _fx.OnUi(() => Ui.C<TextBox>(dlg, "nameTextBox").Text = "Test renamed");
                Ui.Post(_fx, () => Ui.C<Button>(dlg, "okButton").PerformClick());
                AppFixture.WaitFor(() => _fx.OnUi(() => list.Items.Contains("Test renamed")), 10);
                // The new name is saved in obexNames.xml under the fixture's Root.
                Assert.Contains("Test renamed", File.ReadAllText(Path.Combine(_fx.Root, "data", "Evmetix", "penDirector", "obexNames.xml")));

                _fx.OnUi(() => list.SelectedItem = "Test renamed");
                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "removeBtn").PerformClick());
                Ui.Answer(_fx, "Yes");
                AppFixture.WaitFor(() => _fx.OnUi(() => !list.Items.Contains("Test renamed")), 10);
                // Removing the pen deletes its line from the paired file.
                Assert.DoesNotContain(serial, File.ReadAllText(paired));
            }
            finally
            {
                Ui.Close(_fx, sheet);
                // Lines with this serial are dropped from the shared paired file so other pens'
                // entries stay.
                File.WriteAllLines(paired, File.ReadAllLines(paired).Where(l => !l.Contains(serial)));
                Directory.Delete(pen, true);
            }
        }

        [Fact]
        public void PairingWizardFindsADiscoverablePenAndPairsItWithItsPinInTheSecondTry()
        {
            string serial = "PENPAIR" + Guid.NewGuid().ToString("N").Substring(0, 6);
            string pen = Path.Combine(_fx.Store, serial), paired = Path.Combine(_fx.Store, ".bluetooth-paired");
            Directory.CreateDirectory(pen);
            // discoverable=1 lets the search find the pen, and pin=1234 is the PIN that pairing
            // must be given.
            File.WriteAllText(Path.Combine(pen, "properties"), "serial=" + serial + "\nname=" + serial + "\nbtaddress=00:11:22:E2:55:66\ndiscoverable=1\npin=1234\n");
            PagesSheet sheet = Ui.Open(_fx, "bluetoothToolStripMenuItem");
            try
            {
                BluetoothTab tab = _fx.OnUi(() => (BluetoothTab)sheet.SelectedPage);
                // Not posted: the click has to return while the start window stays open, which
                // Wait then finds.
                _fx.OnUi(() => AppFixture.Field<Button>(tab, "addPenBtn").PerformClick());
                PairDeviceStart start = Ui.Wait<PairDeviceStart>(_fx);
                Ui.Post(_fx, () => Ui.C<Button>(start, "buttonSearch").PerformClick());
                PairDeviceProcess process = Ui.Wait<PairDeviceProcess>(_fx);
                ListBox found = Ui.C<ListBox>(process, "m_listBoxDevices");
                // The found list shows the pen by its serial, the name set in its properties.
                AppFixture.WaitFor(() => _fx.OnUi(() => found.Items.Contains(serial)), 20);
                _fx.OnUi(() => found.SelectedItem = serial);
                Ui.Post(_fx, () => Ui.C<Button>(process, "buttonPair").PerformClick());

                PairDeviceFinish finish = Ui.Wait<PairDeviceFinish>(_fx);
                TextBoxBase pin = Ui.C<TextBoxBase>(finish, "textBoxPin");
                Label status = Ui.C<Label>(finish, "labelStatus");
                _fx.OnUi(() => { pin.Text = "9999"; Ui.C<Button>(finish, "buttonNext").PerformClick(); });
                // A wrong PIN (9999) leaves the wizard on this page with "Wrong PIN" as the
                // status, read right after the click.
                Assert.Equal("Wrong PIN", _fx.OnUi(() => status.Text));
                _fx.OnUi(() => { pin.Text = "1234"; Ui.C<Button>(finish, "buttonNext").PerformClick(); });
                // With the right PIN, pairing writes the serial into the paired file before the
                // click returns.
                Assert.Contains(serial, File.ReadAllText(paired));
                // After pairing, the same text box takes the name under which the pen then appears
                // in the paired list.
                _fx.OnUi(() => pin.Text = "Test paired pen");
                Ui.Post(_fx, () => Ui.C<Button>(finish, "buttonCancel").PerformClick());
                ListBox list = AppFixture.Field<ListBox>(tab, "m_pairedPensListBox");
                AppFixture.WaitFor(() => _fx.OnUi(() => list.Items.Contains("Test paired pen")), 10);
            }
            finally
            {
                // Finish windows still open after a failed step are closed so that closing the
                // sheet is not blocked.
                _fx.OnUi(() => { foreach (Form f in Application.OpenForms.OfType<PairDeviceFinish>().ToList()) f.Close(); });
                Ui.Close(_fx, sheet);
                // The paired file is checked first because this test may fail before pairing
                // writes it.
                if (File.Exists(paired)) File.WriteAllLines(paired, File.ReadAllLines(paired).Where(l => !l.Contains(serial)));
                Directory.Delete(pen, true);
            }
        }

        [Fact]
        public void LivePen2PanelSavesNameAndLeftHandToThePenOnApply()
        {
            string serial = "PENLP2" + Guid.NewGuid().ToString("N").Substring(0, 6), pen = Path.Combine(_fx.Store, serial);
            PagesSheet sheet = Ui.Open(_fx, "penSettingsStripMenuItem");
            try
            {
                _fx.DockPen(serial, "type=LivePen2\nowner=old\n", null);
                ComboBox pens = _fx.OnUi(() => Ui.C<ComboBox>(sheet, "cmbCurrentPen"));
                AppFixture.WaitFor(() => _fx.OnUi(() => pens.Items.Cast<object>().Any(i => i.ToString().Contains(serial))), 20);
                _fx.OnUi(() => pens.SelectedItem = pens.Items.Cast<object>().First(i => i.ToString().Contains(serial)));
                TextBox name = _fx.OnUi(() => Ui.C<TextBox>(sheet, "edtFirstName"));
                // Waiting for the docked owner "old" makes sure the panel shows this pen before it
                // is edited.
                AppFixture.WaitFor(() => _fx.OnUi(() => name.Enabled && name.Text == "old"), 20);
                _fx.OnUi(() =>
                {
                    name.Text = "Test owner";
                    Ui.C<CheckBox>(sheet, "LeftHandCheckBox").Checked = true;
                    AppFixture.Field<Button>(sheet, "applyBtn").PerformClick();
                });
                // The left-hand box is saved as lefthand=1; the owner is then checked in the same
                // file.
                AppFixture.WaitFor(() => File.ReadAllText(Path.Combine(pen, "properties")).Contains("lefthand=1"), 10);
                Assert.Contains("owner=Test owner", File.ReadAllText(Path.Combine(pen, "properties")));
            }
            finally
            {
                Ui.Close(_fx, sheet);
                Directory.Delete(pen, true);
            }
        }
    }
}
