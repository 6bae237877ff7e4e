/*
 * Runs whole synchronization jobs through MainForm's handlers and dialogs against emulated pens.
 * Each pen is a folder under the fixture's store, docked by writing a "docked" file and undocked
 * by deleting it. Each test uses its own serial. It waits for PenManager to list the pen, triggers
 * a sync by menu, tray, dialog or notification file, and then polls the shared transaction log for
 * that serial. Results are read back from the pen's stroke file, the output folders and a separate
 * HTTP receiver process. Settings changed for a test are set back in finally, because all tests
 * share one application and one settings instance.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using penDirectorLogic;
using Xunit;

namespace penDirector.Tests
{
    /// <summary>The synchronization jobs, through MainForm and its dialogs, with emulated pens in the store.</summary>
    [Collection("penDirector")]
    public class SyncTests
    {
        private readonly AppFixture _fx;

        public SyncTests(AppFixture fx)
        {
            _fx = fx;
        }

        /// <summary>
        /// Builds stroke-file text for one page: a header, the serial, the page address and one
        /// stroke followed by two point lines. Tests append further PAGE blocks to put several
        /// pages on the same pen.
        /// </summary>
        private static string Stf(string serial, string page)
        {
            return "STF 1\nSERIAL " + serial + "\nPAGE " + page + "\nSTROKE 1765800000000 2\n0 100 100 120\n10 110 105 130\n";
        }

        private void Dock(string serial, string props)
        {
            _fx.DockPen(serial, "type=UltimateLargeMem\n" + props, Stf(serial, "1.128.0.3"));
            AppFixture.WaitFor(() => PenManager.Instance.GetDockedPens().Any(p => p.GetId() == serial), 20);
        }

        private void Undock(string serial)
        {
            // Deleting the docked marker undocks the pen. Waiting until PenManager drops it lets a
            // test dock the same serial again, as the locked-pen test does.
            File.Delete(Path.Combine(_fx.Store, serial, "docked"));
            AppFixture.WaitFor(() => !PenManager.Instance.GetDockedPens().Any(p => p.GetId() == serial), 20);
        }

        /// <summary>
        /// Polls the merged log for up to 30 seconds and keeps the last transaction whose pen id
        /// contains the serial. A null item array counts as empty and a null pen id as "". It fails
        /// through WaitFor if nothing appears.
        /// </summary>
        private static ITransaction WaitTransaction(string serial)
        {
            ITransaction found = null;
            AppFixture.WaitFor(() =>
            {
                object[] items = JobRouter.Instance.TransactionLog.GetMaxTransactionsMerged().Items ?? new object[0];
                found = items.OfType<ITransaction>().LastOrDefault(t => t.Common != null && (t.Common.PenId ?? "").Contains(serial));
                return found != null;
            }, 30);
            return found;
        }

        /// <summary>
        /// False when the strokes file is gone or no longer has that page header, which is how the
        /// tests see a page cleared from the pen.
        /// </summary>
        private bool PenHas(string serial, string page)
        {
            string strokes = Path.Combine(_fx.Store, serial, "objects", "strokes.stf2");
            return File.Exists(strokes) && File.ReadAllText(strokes).Contains("PAGE " + page);
        }

        private void CallMainForm(string handler, object args)
        {
            // Calls the private event handler on the UI thread with a null sender, as the tray
            // tests do instead of real mouse input.
            _fx.OnUi(() => typeof(MainForm).GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(_fx.Main, new[] { null, args }));
        }

        private static void SetSetting(string name, int value)
        {
            penDirectorSettings.Instance.SetProperty(name, value);
        }

        /// <summary>Starts the HTTP receiver stand-in on the "Post" configuration's port, storing into Root/dir.</summary>
        private Process StartReceiver(string dir)
        {
            string exe = Path.Combine(Path.GetDirectoryName(typeof(SyncTests).Assembly.Location), "HttpReceiver.exe");
            // Redirecting standard output lets the next line block until the receiver prints its
            // listening line, so its port is open before any job posts.
            Process receiver = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + _fx.Port + " \"" + Path.Combine(_fx.Root, dir) + "\"")
                { UseShellExecute = false, RedirectStandardOutput = true });
            receiver.StandardOutput.ReadLine(); // "HttpReceiver listening on ..."
            return receiver;
        }

        [Fact]
        public void DoubleClickSynchronizesDockedPenSplitsStoresPostsNotifiesAndGivesFeedback()
        {
            const string serial = "7000000000001";
            // NotifyAction and ShowProgressBar are set to 2 and 1 for this test only; finally sets
            // them back to 1 and 0.
            SetSetting("NotifyAction", 2);
            SetSetting("ShowProgressBar", 1);
            Process receiver = StartReceiver("http-sync");
            try
            {
                _fx.DockPen(serial, "type=UltimateLargeMem\n", Stf(serial, "1.128.0.3") + "PAGE 9.9.9.9\nSTROKE 1765800000100 1\n0 5 5 90\n"
                    + "PAGE 5.5.5.5\nSTROKE 1765800000200 1\n0 6 6 90\n");
                AppFixture.WaitFor(() => PenManager.Instance.GetDockedPens().Any(p => p.GetId() == serial), 20);
                CallMainForm("penDirectorSysTray_DoubleClick", EventArgs.Empty);
                // With ShowProgressBar on, the double-click sync opens a SynchroProgressDialog.
                // Waiting for it confirms the progress window appears before the report is
                // checked.
                AppFixture.WaitFor(() => _fx.OnUi(() => Application.OpenForms.OfType<SynchroProgressDialog>().Any()), 20);

                TransactionsPenDirectorTrans report = (TransactionsPenDirectorTrans)WaitTransaction(serial);
                Assert.Equal(StatusType.SUCCESS, report.Common.Status);
                string pgc = Directory.GetFiles(Path.Combine(_fx.Root, "out"), "*.pgc").Select(File.ReadAllText).Single(t => t.Contains(serial));
                Assert.Contains("PAGE 1.128.0.3", pgc);
                Assert.DoesNotContain("9.9.9.9", pgc);
                string posted = Directory.GetFiles(Path.Combine(_fx.Root, "http-sync"), "*.body").Select(File.ReadAllText).Single(t => t.Contains(serial));
                Assert.Contains("PAGE 9.9.9.9", posted);
                Assert.DoesNotContain("1.128.0.3", posted);
                Assert.Equal(StatusType.SUCCESS, report.Notification.Status);
                Assert.Contains("PAGE 9.9.9.9", File.ReadAllText(Directory.GetFiles(Path.Combine(_fx.Root, "pcsdk", "viewer"), serial + "-*.pgc").Single()));
                Assert.False(PenHas(serial, "1.128.0.3") || PenHas(serial, "9.9.9.9")); // cleared from the pen
                Assert.True(PenHas(serial, "5.5.5.5")); // no configuration takes it
                // The tray's last notification must be the transaction kind, and it must carry
                // this pen's transaction.
                AppFixture.WaitFor(() => _fx.OnUi(() => _fx.Main.LastSysTrayNotifyType == MainForm.SysTrayNotifyTypes.TRANSACTION
                    && _fx.Main.Transaction.Common.PenId.Contains(serial)), 10);
            }
            finally
            {
                // Killed before undocking so the receiver never outlives the test, even after a
                // failed assertion.
                receiver.Kill();
                SetSetting("NotifyAction", 1);
                SetSetting("ShowProgressBar", 0);
                Undock(serial);
            }
        }

        [Fact]
        public void FailedPostOfTheFirstConfigurationKeepsThePagesOnThePen()
        {
            const string serial = "7000000000010";
            SetSetting("StoreToPcIfPostFailed", 0);
            try
            {
                // No receiver listens on the "Post" configuration's port, so its post fails.
                _fx.DockPen(serial, "type=UltimateLargeMem\n", Stf(serial, "9.9.9.9") + "PAGE 1.128.0.3\nSTROKE 1765800000100 1\n0 5 5 90\n");
                AppFixture.WaitFor(() => PenManager.Instance.GetDockedPens().Any(p => p.GetId() == serial), 20);
                _fx.OnUi(() => AppFixture.Field<ToolStripMenuItem>(_fx.Main, "synchronizeToolStripMenuItem").PerformClick());
                WaitTransaction(serial);
                Assert.True(PenHas(serial, "9.9.9.9") && PenHas(serial, "1.128.0.3"));
            }
            finally
            {
                SetSetting("StoreToPcIfPostFailed", 1);
                Undock(serial);
            }
        }

        [Fact]
        public void DockingAsksBySyncModeThenSynchronizesAtOnceSettingClockAndWakeUpTime()
        {
            const string first = "7000000000007", second = "7000000000008";
            // SyncMode 2 makes docking ask first. The wake-up settings make the sync write
            // wakeup=120 to the pen. finally sets SyncMode 3 and zeros the wake-up settings.
            SetSetting("SyncMode", 2);
            SetSetting("SetWakeUpTimeWhenDocked", 1);
            SetSetting("WakeUpTime", 120);
            try
            {
                Dock(first, "");
                AppFixture.WaitFor(() => _fx.OnUi(() => Application.OpenForms.OfType<SynchronizationMode>().Any()), 20);
                _fx.OnUi(() =>
                {
                    SynchronizationMode ask = Application.OpenForms.OfType<SynchronizationMode>().Single();
                    // Choosing automatic and Yes both syncs this pen and switches SyncMode to 1.
                    // Because of that, the second pen below syncs with no dialog.
                    AppFixture.Field<RadioButton>(ask, "radioButtonAuto").Checked = true;
                    AppFixture.Field<Button>(ask, "buttonYes").PerformClick();
                });
                Assert.Equal(StatusType.SUCCESS, WaitTransaction(first).Common.Status);
                Assert.Equal(1, (int)penDirectorSettings.Instance.GetProperty("SyncMode"));

                // The second pen starts with its clock 3600000 ms (one hour) off. After the sync
                // the offset must be under 60000 ms (one minute) either way.
                Dock(second, "clockoffset=3600000\n");
                Assert.Equal(StatusType.SUCCESS, WaitTransaction(second).Common.Status);
                string props = File.ReadAllText(Path.Combine(_fx.Store, second, "properties"));
                Assert.Contains("wakeup=120", props);
                // Substring(12) skips the 12 characters of "clockoffset=" and parses the rest of
                // that single line as milliseconds.
                long offset = long.Parse(props.Split('\n').Single(l => l.StartsWith("clockoffset=")).Substring(12));
                Assert.True(Math.Abs(offset) < 60000, "pen clock set: " + offset);
            }
            finally
            {
                SetSetting("SyncMode", 3);
                SetSetting("SetWakeUpTimeWhenDocked", 0);
                SetSetting("WakeUpTime", 0);
                Undock(first);
                Undock(second);
            }
        }

        [Fact]
        public void LockedPenIsUnlockedInTheDialogAndNextTimeWithTheSavedPassword()
        {
            const string serial = "7000000000002";
            // The pen starts locked with a password. The sync stops at UnlockPenDlg until the
            // password is typed and, with the save box checked, remembered.
            Dock(serial, "password=secret\nlocked=1\n");
            _fx.OnUi(() => AppFixture.Field<ToolStripMenuItem>(_fx.Main, "synchronizeToolStripMenuItem").PerformClick());
            AppFixture.WaitFor(() => _fx.OnUi(() => Application.OpenForms.OfType<UnlockPenDlg>().Any()), 20);
            _fx.OnUi(() =>
            {
                UnlockPenDlg dlg = Application.OpenForms.OfType<UnlockPenDlg>().Single();
                AppFixture.Field<TextBox>(dlg, "edtPassword").Text = "secret";
                AppFixture.Field<CheckBox>(dlg, "chbSavePassword").Checked = true;
                AppFixture.Field<Button>(dlg, "btnOK").PerformClick();
            });
            Assert.Equal(StatusType.SUCCESS, WaitTransaction(serial).Common.Status);

            Undock(serial);
            string props = Path.Combine(_fx.Store, serial, "properties");
            // The dialog's unlock left locked=0 in the properties. Setting it back to 1 and
            // docking again locks the pen once more. Waiting for locked=0 then shows the saved
            // password unlocked it with no dialog answered.
            File.WriteAllText(props, File.ReadAllText(props).Replace("locked=0", "locked=1"));
            Dock(serial, "password=secret\nlocked=1\n");
            AppFixture.WaitFor(() => File.ReadAllText(props).Contains("locked=0"), 20);
            Undock(serial);
        }

        [Fact]
        public void LicensedPagesAskForAKeyAndRemovedPagesLetTheSyncSucceed()
        {
            const string serial = "7000000000009";
            _fx.DockPen(serial, "type=Livescribe\nlicensedpages=1.128.0.4\n", Stf(serial, "1.128.0.3") + "PAGE 1.128.0.4\nSTROKE 1765800000100 1\n0 5 5 90\n");
            AppFixture.WaitFor(() => PenManager.Instance.GetDockedPens().Any(p => p.GetId() == serial), 20);
            try
            {
                _fx.OnUi(() => AppFixture.Field<ToolStripMenuItem>(_fx.Main, "synchronizeToolStripMenuItem").PerformClick());
                AppFixture.WaitFor(() => _fx.OnUi(() => Application.OpenForms.OfType<AddProlinkKeyDlg>().Any()), 20);
                // Remove drops the licensed page from the job, so the transaction succeeds and the
                // page no longer appears in the pen's strokes.
                _fx.OnUi(() => AppFixture.Field<Button>(Application.OpenForms.OfType<AddProlinkKeyDlg>().Single(), "removeButton").PerformClick());
                Assert.Equal(StatusType.SUCCESS, WaitTransaction(serial).Common.Status);
                Assert.False(PenHas(serial, "1.128.0.4"));
            }
            finally
            {
                Undock(serial);
            }
        }

        [Fact]
        public void PenNotificationWithPsendSynchronizesWithoutAsking()
        {
            const string serial = "7000000000003";
            Dock(serial, "");
            try
            {
                string dir = Path.Combine(_fx.Store, serial, "notifications");
                Directory.CreateDirectory(dir);
                // A notification file with pSend true in the pen's notifications folder is enough
                // to start a sync, with no menu click and no dialog.
                File.WriteAllText(Path.Combine(dir, "1765800000000-1-1"), "{\"pSend\": true}");
                Assert.Equal(StatusType.SUCCESS, WaitTransaction(serial).Common.Status);
            }
            finally
            {
                Undock(serial);
            }
        }

        [Fact]
        public void DockedPenShowsInTooltipAndLowBatteryIconWhileBelowTheAlertLevel()
        {
            const string serial = "7000000000004";
            // A docked pen reporting 10% battery must show the low-battery tray icon and put its
            // battery level at the start of the tray tooltip. Undocking it must hide the icon
            // again.
            Dock(serial, "battery=10\n");
            NotifyIcon icon = AppFixture.Field<NotifyIcon>(_fx.Main, "LowBatteryIcon");
            AppFixture.WaitFor(() => _fx.OnUi(() => icon.Visible), 20);
            NotifyIcon tray = AppFixture.Field<NotifyIcon>(_fx.Main, "penDirectorSysTray");
            AppFixture.WaitFor(() => _fx.OnUi(() => tray.Text.StartsWith("Battery: 10%")), 20); // the tooltip shows the pen
            Undock(serial);
            AppFixture.WaitFor(() => _fx.OnUi(() => !icon.Visible), 20);
        }

        [Fact]
        public void TransactionHistoryListsFiltersAndClearsTheLog()
        {
            // A transaction added straight to the shared log, so the history form has an entry
            // without running a sync.
            var t = new RepostTransactionType { Common = new PenMeta() };
            t.Common.PenId = "7000000000005";
            t.Common.Status = StatusType.SUCCESS;
            JobRouter.Instance.TransactionLog.AddTransaction(t);
            _fx.OnUi(() => AppFixture.Field<ToolStripMenuItem>(_fx.Main, "transactionHistoryToolStripMenuItem").PerformClick());
            TransactionForm form = _fx.OnUi(() => Application.OpenForms.OfType<TransactionForm>().Single());
            ListView list = AppFixture.Field<ListView>(form, "transactionsList");
            // Column 4 of the history list holds the pen id; the check reads the items on the UI
            // thread each time it runs.
            Func<bool> listed = () => _fx.OnUi(() => list.Items.Cast<ListViewItem>().Any(i => i.SubItems[4].Text == "7000000000005"));
            Assert.True(listed());

            ComboBox filter = AppFixture.Field<ComboBox>(form, "filterComboBox");
            _fx.OnUi(() => filter.SelectedIndex = 2); // penKeyLoader transactions only
            Assert.False(listed());
            _fx.OnUi(() => filter.SelectedIndex = 0);
            Assert.True(listed());

            // Scheduled before the click because the click blocks on the UI thread inside the
            // modal confirmation box until something answers it.
            AnswerNextMessageBox(DialogResult.Yes);
            _fx.OnUi(() => AppFixture.Field<Button>(form, "clearLogBtn").PerformClick());
            // Clearing empties both the list and the underlying log for this pen id.
            Assert.Equal(0, _fx.OnUi(() => list.Items.Count));
            Assert.DoesNotContain((JobRouter.Instance.TransactionLog.GetMaxTransactionsMerged().Items ?? new object[0]).OfType<ITransaction>(),
                x => x.Common != null && x.Common.PenId == "7000000000005");
            _fx.OnUi(() => form.Close());
        }

        [Fact]
        public void RepostTimerPostsStoredDocumentsFromAFolderWithCapitalLettersAndDeletesThem()
        {
            // The folder name starts with a capital letter. A document there must be found by the
            // repost tick, posted to the receiver and then deleted.
            string pgc = Path.Combine(_fx.Root, "Repost", "failed.pgc");
            File.WriteAllText(pgc, "PGC 1\nSERIAL 7000000000006\nBRAND\nOWNER ||\nTIME 0 0\n");
            using (Process receiver = StartReceiver("http"))
            {
                try
                {
                    // Calling the timer handler directly runs one repost pass without waiting for
                    // the timer's interval.
                    CallMainForm("_automaticRepostTimer_Tick", EventArgs.Empty);
                    AppFixture.WaitFor(() => !File.Exists(pgc), 30);
                    Assert.Contains(Directory.GetFiles(Path.Combine(_fx.Root, "http"), "*.body").Select(File.ReadAllText), t => t.Contains("SERIAL 7000000000006"));
                }
                finally
                {
                    receiver.Kill();
                }
            }
        }

        /// <summary>Answers the next modal message box from another thread.</summary>
        private static void AnswerNextMessageBox(DialogResult answer)
        {
            // Polls the open forms for up to 20 seconds for one whose type name contains
            // "MessageBox". It then sets DialogResult through Invoke on that form's thread, and
            // setting it closes the modal box with that answer. The thread is a background thread
            // so it cannot keep the test process alive.
            new Thread(() =>
            {
                Form box = null;
                AppFixture.WaitFor(() => (box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name.Contains("MessageBox"))) != null, 20);
                box.Invoke((Action)(() => box.DialogResult = answer));
            }) { IsBackground = true }.Start();
        }
    }
}
