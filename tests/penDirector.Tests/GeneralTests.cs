/*
 * Tests the General tab of the single running penDirector that AppFixture starts and every class
 * in the penDirector collection shares. Because of that, each test undoes the settings, pens and
 * windows it changed in a finally block. Controls are reached through private fields with
 * AppFixture.Field and touched inside OnUi on the program's UI thread. A click that opens a window
 * goes through Ui.Post, after which the window is fetched with Ui.Wait or its message is answered
 * with Ui.Answer. Pens are docked by writing folders into the fixture's store, each test with its
 * own random serial.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using penDirectorLogic;
using Xunit;
using IPen = Evmetix.Live.PenAccess.Client.IPen;

namespace penDirector.Tests
{
    /// <summary>
    /// Belonging to the penDirector collection gives this class the shared AppFixture, and xUnit
    /// does not run it in parallel with the other classes in that collection.
    /// </summary>
    [Collection("penDirector")]
    public class GeneralTests
    {
        private readonly AppFixture _fx;

        public GeneralTests(AppFixture fx)
        {
            _fx = fx;
        }

        [Fact]
        public void LanguageChosenOnTheGeneralTabIsAppliedAndSaved()
        {
            // The language files sit in the install folder's Languages directory; backslashes
            // become slashes so the path also works on Unix.
            string languages = ((string)penDirectorSettings.Instance.GetProperty("InstallDir")).Replace('\\', '/') + "/Languages";
            string german = Path.Combine(languages, "German.dat");
            // German.dat is a copy of English.dat with only the locale code changed to 1031 and
            // the General title changed, so the tab title shows whether the language was applied.
            File.WriteAllLines(german, File.ReadAllLines(Path.Combine(languages, "English.dat"))
                .Select(l => l.StartsWith("LOCALE_DESCRIPTION") ? "LOCALE_DESCRIPTION \"1031\"" : l.StartsWith("ID_GENERAL_TITLE ") ? "ID_GENERAL_TITLE \"Allgemein\"" : l));
            LanguageManager manager = penDirectorApp.LocalizationManager;
            // The manager rescans the folder so the new language appears in the combo box.
            manager.UpdateLanguageList();
            PagesSheet sheet = Ui.Open(_fx, "generalToolStripMenuItem");
            try
            {
                // Choosing the language, clicking Apply and reading the first tab's text all run
                // in one UI call, so the title is read after Apply has relabelled it.
                string title = _fx.OnUi(() =>
                {
                    GeneralTab tab = (GeneralTab)sheet.SelectedPage;
                    ComboBox choice = AppFixture.Field<ComboBox>(tab, "languageComboBox");
                    choice.SelectedItem = choice.Items.Cast<Language>().Single(l => l.CultureCode == 1031);
                    AppFixture.Field<Button>(sheet, "applyBtn").PerformClick();
                    return AppFixture.Field<TabControl>(sheet, "tabControl").TabPages[0].Text;
                });
                Assert.Equal("Allgemein", title);
                Assert.Equal(1031, (int)penDirectorSettings.Instance.GetProperty("GUILanguage"));
                // The choice is also written to the settings file in the fixture's data folder.
                Assert.Contains("1031", File.ReadAllText(Path.Combine(_fx.Root, "data", "Evmetix", "penDirector", "penDirectorSettings.xml")));
            }
            finally
            {
                Ui.Close(_fx, sheet);
                // Switching back to 1033, saving it and deleting the German file keeps later tests
                // in the original language.
                _fx.OnUi(() => manager.SelectLanguage(1033));
                penDirectorSettings.Instance.SetProperty("GUILanguage", 1033);
                penDirectorSettings.Instance.SaveProperties();
                File.Delete(german);
                manager.UpdateLanguageList();
            }
        }

        [Fact]
        public void SupportInformationExportsTheLogsIntoTheChosenFolder()
        {
            string folder = Path.Combine(_fx.Root, "export-" + Guid.NewGuid().ToString("N"));
            PagesSheet sheet = Ui.Open(_fx, "generalToolStripMenuItem");
            try
            {
                GeneralTab tab = _fx.OnUi(() => (GeneralTab)sheet.SelectedPage);
                // The click is posted rather than invoked, so the test thread is not held while
                // the form it opens runs; Ui.Wait then returns that form.
                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "supportInformationBtn").PerformClick());
                SupportInformationForm form = Ui.Wait<SupportInformationForm>(_fx);
                // ExportLogs is posted as well, and the message it shows is answered with OK
                // before the form is closed and the exported files are checked.
                Ui.Post(_fx, () => form.ExportLogs(folder));
                Ui.Answer(_fx, "OK");
                _fx.OnUi(() => form.Close());
                Assert.True(File.Exists(Path.Combine(folder, "penDirector_log.txt")));
                Assert.True(File.Exists(Path.Combine(folder, "PenAccessFramework.log")));
            }
            finally
            {
                Ui.Close(_fx, sheet);
            }
        }

        [Fact]
        public void PenUpgraderDownloadsTheFirmwareToTheChosenPen()
        {
            // A random suffix keeps the serial unique within the shared store.
            string serial = "PENUPG" + Guid.NewGuid().ToString("N").Substring(0, 6);
            string pen = Path.Combine(_fx.Store, serial), package = Path.Combine(_fx.Root, serial + ".dfu");
            // The package names the same pid and vid as the pen docked next, and version 2.0
            // against the pen's 1.0.
            File.WriteAllText(package, "EVMETIX-FIRMWARE 1\nPID 4660\nVID 1234\nVERSION 2.0\n");
            _fx.DockPen(serial, "type=NJI\npid=4660\nvid=1234\nfirmware=1.0\n", null);
            // PathToDfu points the upgrader at this package; it is cleared again in finally.
            penDirectorSettings.Instance.SetProperty("PathToDfu", package);
            PagesSheet sheet = Ui.Open(_fx, "generalToolStripMenuItem");
            UpgraderForm upgrader = null;
            try
            {
                // The click has to open UpgraderForm without blocking, or this UI call would not
                // return; the form is then found in OpenForms.
                upgrader = _fx.OnUi(() =>
                {
                    AppFixture.Field<Button>((GeneralTab)sheet.SelectedPage, "penUpgraderBtn").PerformClick();
                    return Application.OpenForms.OfType<UpgraderForm>().Single();
                });
                ComboBox pens = AppFixture.Field<ComboBox>(upgrader, "pensComboBox");
                // The pen list fills in later, so the test polls for up to 20 s until the new
                // serial appears.
                AppFixture.WaitFor(() => _fx.OnUi(() => pens.Items.Cast<object>().Any(i => i.ToString().Contains(serial))), 20);
                _fx.OnUi(() =>
                {
                    pens.SelectedItem = pens.Items.Cast<object>().First(i => i.ToString().Contains(serial));
                    AppFixture.Field<Button>(upgrader, "btnDownload").PerformClick();
                });
                // Success is read from the form's message label, after which the pen's properties
                // file must show the new firmware version.
                AppFixture.WaitFor(() => _fx.OnUi(() => AppFixture.Field<Label>(upgrader, "lblMessage").Text == "The pen was upgraded."), 30);
                Assert.Contains("firmware=2.0", File.ReadAllText(Path.Combine(pen, "properties")));
            }
            finally
            {
                if (upgrader != null) _fx.OnUi(() => upgrader.Close());
                Ui.Close(_fx, sheet);
                penDirectorSettings.Instance.SetProperty("PathToDfu", "");
                Directory.Delete(pen, true);
            }
        }

        /// <summary>A self-signed certificate made for the tests (RSA 512).</summary>
        private const string Cer = "MIIBezCCASWgAwIBAgIUCEGg5i9RWTJrqqmfBnIB4TQ5AlYwDQYJKoZIhvcNAQELBQAwETEPMA0GA1UEAwwGRTIgcGVuMCAXDTI2MTIxNTEyMjIyOFoYDzIxMjYxMTIxMTIyMjI4WjARMQ8wDQYDVQQDDAZFMiBwZW4wXDANBgkqhkiG9w0BAQEFAANLADBIAkEA0ScofqSsS5+/v+/X4hloefuWjT3S6JQpc1QQkmFClsTqsX7s2eEDsmGxd/OyNUQt+IQeUCsyxbcnVPG5tfC8HQIDAQABo1MwUTAdBgNVHQ4EFgQUwY53jDyuQ0wy5yP4xUtZm/vg8eowHwYDVR0jBBgwFoAUwY53jDyuQ0wy5yP4xUtZm/vg8eowDwYDVR0TAQH/BAUwAwEB/zANBgkqhkiG9w0BAQsFAANBABtkB36pqt/hrtWFzGnExP8HwIPHrpuDMzK8z0p3wcNaw88v1wiG6HyUDoRzlVC3JBFcpF6zudvSaJeAyDRS+bo=";

        [Fact]
        public void PenKeyLoaderInstallsACertificateWritesTheRegistrationFileAndRemovesIt()
        {
            string serial = "PENKEY" + Guid.NewGuid().ToString("N").Substring(0, 6);
            // reg is the registration file whose path is typed into the certificate mode's text
            // box.
            string pen = Path.Combine(_fx.Store, serial), reg = Path.Combine(_fx.Root, serial + ".xml");
            _fx.DockPen(serial, "type=NovaPenLite\n", null);
            PagesSheet sheet = Ui.Open(_fx, "generalToolStripMenuItem");
            penKeyLoader loader = null;
            try
            {
                loader = _fx.OnUi(() =>
                {
                    AppFixture.Field<Button>((GeneralTab)sheet.SelectedPage, "penKeyLoaderBtn").PerformClick();
                    return Application.OpenForms.OfType<penKeyLoader>().Single();
                });
                ComboBox pens = AppFixture.Field<ComboBox>(loader, "pensComboBox"), modes = AppFixture.Field<ComboBox>(loader, "modeComboBox");
                Label status = AppFixture.Field<Label>(loader, "applyInfoLabel");
                AppFixture.WaitFor(() => _fx.OnUi(() => pens.Items.OfType<IPen>().Any(p => p.GetId() == serial)), 20);
                // apply selects the pen and mode, clears the status label and clicks Apply;
                // clearing the label first makes each wait below see this run's result rather than
                // the previous one.
                Action<penKeyLoader.ModeItem.ModeType> apply = mode => _fx.OnUi(() =>
                {
                    pens.SelectedItem = pens.Items.OfType<IPen>().First(p => p.GetId() == serial);
                    modes.SelectedItem = modes.Items.Cast<penKeyLoader.ModeItem>().First(m => m.Mode == mode);
                    status.Text = "";
                    AppFixture.Field<Button>(loader, "applyButton").PerformClick();
                });

                // The INSTALL_CERT mode's implementation is the CertificateCert whose certificate
                // field is filled in below.
                CertificateCert cert = _fx.OnUi(() => (CertificateCert)modes.Items.Cast<penKeyLoader.ModeItem>().First(m => m.Mode == penKeyLoader.ModeItem.ModeType.INSTALL_CERT).ModeImplementation);
                _fx.OnUi(() =>
                {
                    // What the certificate's browse button reads from the chosen file.
                    typeof(CertificateCert).GetField("_certificate", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                        .SetValue(cert, new Evmetix.Live.PenAccess.Client.EvmetixEncryptionCertificate(Convert.FromBase64String(Cer)));
                    Ui.C<TextBox>(cert, "RegFileTextBox").Text = reg;
                });
                // A registration file that cannot be read is left as it is, and the install fails.
                File.WriteAllText(reg, "<Pens><Pen PenId=\"OTHER\">");
                apply(penKeyLoader.ModeItem.ModeType.INSTALL_CERT);
                // An unreadable registration file makes the status read failed and is left exactly
                // as it was.
                AppFixture.WaitFor(() => _fx.OnUi(() => status.Text == "failed"), 20);
                Assert.Equal("<Pens><Pen PenId=\"OTHER\">", File.ReadAllText(reg));
                // With the file gone, the install succeeds: the certificate lands in the pen's
                // objects folder and a new registration file names the pen.
                File.Delete(reg);
                apply(penKeyLoader.ModeItem.ModeType.INSTALL_CERT);
                AppFixture.WaitFor(() => _fx.OnUi(() => status.Text == "succeeded"), 20);
                Assert.True(File.Exists(Path.Combine(pen, "objects", "certificate.der")));
                Assert.Contains(serial, File.ReadAllText(reg));

                // REMOVE_CERT deletes the certificate file from the pen again.
                apply(penKeyLoader.ModeItem.ModeType.REMOVE_CERT);
                AppFixture.WaitFor(() => _fx.OnUi(() => status.Text == "succeeded"), 20);
                Assert.False(File.Exists(Path.Combine(pen, "objects", "certificate.der")));
            }
            finally
            {
                if (loader != null) _fx.OnUi(() => loader.Close());
                Ui.Close(_fx, sheet);
                Directory.Delete(pen, true);
            }
        }

        [Fact]
        public void ProAuthenticationModeMakesAKeyForANewKeyNameAndLoadsItIntoThePen()
        {
            string serial = "PENAUT" + Guid.NewGuid().ToString("N").Substring(0, 6), pen = Path.Combine(_fx.Store, serial);
            _fx.DockPen(serial, "type=NovaPenLite\n", null);
            // Overwrites the docked marker with bluetooth instead of the usb that DockPen wrote.
            File.WriteAllText(Path.Combine(pen, "docked"), "bluetooth");
            // Turns PenKeyLoaderProEnabled on for this test; finally turns it off again.
            penDirectorSettings.Instance.SetProperty("PenKeyLoaderProEnabled", true);
            penKeyLoader loader = null;
            try
            {
                // The loader is created and shown directly here, not through the General tab
                // button.
                loader = _fx.OnUi(() => { penKeyLoader l = new penKeyLoader(); l.Show(); return l; });
                ComboBox pens = AppFixture.Field<ComboBox>(loader, "pensComboBox"), modes = AppFixture.Field<ComboBox>(loader, "modeComboBox");
                AppFixture.WaitFor(() => _fx.OnUi(() => pens.Items.OfType<IPen>().Any(p => p.GetId() == serial)), 20);
                string puk = _fx.OnUi(() =>
                {
                    pens.SelectedItem = pens.Items.OfType<IPen>().First(p => p.GetId() == serial);
                    penKeyLoader.ModeItem auth = modes.Items.Cast<penKeyLoader.ModeItem>().First(m => m.Mode == penKeyLoader.ModeItem.ModeType.INSTALL_AUTHENT);
                    modes.SelectedItem = auth;
                    penKeyLoaderControl control = (penKeyLoaderControl)auth.ModeImplementation.GetControls();
                    control.loadAuthControl.domainComboBox.Text = "Test domain";
                    // The serial is used as the key name, so it is new to the key store.
                    control.loadAuthControl.keyNameComboBox.Text = serial;
                    AppFixture.Field<Button>(loader, "applyButton").PerformClick();
                    // The PUK is read from the key store in the same UI call, right after Apply.
                    return AuthenticationKeyStore.Load().GetPuk("Test domain", serial);
                });
                // BitConverter.ToString writes bytes as "0A-FF-…" and removing the dashes gives
                // "0AFF…", so a 16-character PUK matches an 8-byte authenticator file.
                Assert.Equal(16, puk.Length);
                string authenticator = Path.Combine(pen, "objects", "authenticator");
                // The authenticator appears in the pen's objects folder some time after Apply, so
                // the test waits for it.
                AppFixture.WaitFor(() => File.Exists(authenticator), 20);
                Assert.Equal(puk, BitConverter.ToString(File.ReadAllBytes(authenticator)).Replace("-", ""));
            }
            finally
            {
                if (loader != null) _fx.OnUi(() => loader.Close());
                penDirectorSettings.Instance.SetProperty("PenKeyLoaderProEnabled", false);
                Directory.Delete(pen, true);
            }
        }

        [Fact]
        public void LicenceKeyForLicensedPagesIsRefusedByTheLicenceServerAndTheSyncCancelled()
        {
            string serial = "PENLIC" + Guid.NewGuid().ToString("N").Substring(0, 6), pen = Path.Combine(_fx.Store, serial);
            _fx.DockPen(serial, "type=Livescribe\nlicensedpages=1.2.3.4\n", "STF 1\nSERIAL " + serial + "\nPAGE 1.2.3.4\nSTROKE 0 2\n0 10 10 100\n5 20 20 100\n");
            string exe = Path.Combine(Path.GetDirectoryName(typeof(GeneralTests).Assembly.Location), "HttpReceiver.exe");
            // HttpReceiver.exe is started under mono on port 8099 with a folder under the fixture
            // root, to answer the licence request.
            Process licenceServer = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" 8099 \"" + Path.Combine(_fx.Root, "licence") + "\"")
                { UseShellExecute = false, RedirectStandardOutput = true });
            try
            {
                licenceServer.StandardOutput.ReadLine(); // "HttpReceiver listening on ..."
                IPen docked = null;
                // The pen is not among the docked pens until PenManager has found it in the store,
                // so the test polls for up to 20 s.
                AppFixture.WaitFor(() => (docked = PenManager.Instance.GetDockedPens().FirstOrDefault(p => p.GetId() == serial)) != null, 20);
                // Syncing this pen opens AddProlinkKeyDlg, which Ui.Wait then fetches.
                _fx.OnUi(() => _fx.Main.RunSynchronizationForPen(docked));
                AddProlinkKeyDlg dlg = Ui.Wait<AddProlinkKeyDlg>(_fx);
                _fx.OnUi(() => Ui.C<TextBox>(dlg, "keyTextBox").Text = "TEST-KEY");
                // Add is posted because the refusal opens a message box, which is answered with
                // OK.
                Ui.Post(_fx, () => Ui.C<Button>(dlg, "addButton").PerformClick());
                Ui.Answer(_fx, "OK");
                // After the refusal the dialog stays open with result Cancel, and only its Cancel
                // button closes it.
                Assert.True(_fx.OnUi(() => dlg.Visible));
                Assert.Equal(InterupResult.Cancel, dlg.Result);
                _fx.OnUi(() => Ui.C<Button>(dlg, "cancelButton").PerformClick());
                AppFixture.WaitFor(() => _fx.OnUi(() => !dlg.Visible), 10);
                // The strokes file is still in the pen, so the cancelled sync removed nothing, and
                // the log records the server's refusal.
                Assert.True(File.Exists(Path.Combine(pen, "objects", "strokes.stf2")));
                Assert.Contains("Licence server reply for pen " + serial + ": code 1, status 0, licence key refused", CommonLogging.FileLoggerImpl.Instance.logText());
            }
            finally
            {
                licenceServer.Kill();
                Directory.Delete(pen, true);
            }
        }

        [Fact]
        public void GeneralTabShowsOrEnablesEachPartByItsSetting()
        {
            // Turning off the upgrader and language settings before the tab opens should hide the
            // upgrader button and disable the language box while the key loader button stays
            // visible; finally turns both settings back on.
            penDirectorSettings.Instance.SetProperty("PenUpgraderEnabled", false);
            penDirectorSettings.Instance.SetProperty("GUILanguageEnabled", false);
            PagesSheet sheet = Ui.Open(_fx, "generalToolStripMenuItem");
            try
            {
                GeneralTab tab = _fx.OnUi(() => (GeneralTab)sheet.SelectedPage);
                Assert.False(_fx.OnUi(() => AppFixture.Field<Button>(tab, "penUpgraderBtn").Visible));
                Assert.True(_fx.OnUi(() => AppFixture.Field<Button>(tab, "penKeyLoaderBtn").Visible));
                Assert.False(_fx.OnUi(() => AppFixture.Field<ComboBox>(tab, "languageComboBox").Enabled));
            }
            finally
            {
                Ui.Close(_fx, sheet);
                penDirectorSettings.Instance.SetProperty("PenUpgraderEnabled", true);
                penDirectorSettings.Instance.SetProperty("GUILanguageEnabled", true);
            }
        }
    }
}
