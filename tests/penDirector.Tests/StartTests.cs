/*
 * Drives the running application through the shared AppFixture, always touching forms on its UI
 * thread. The first test checks that startup left no error and logged the terminal session. It
 * also checks that a tray click fills the tray menu in a fixed order and that the settings sheet
 * lists its five tabs in order. The second test picks a synchronization mode on the settings sheet
 * and applies it. It then checks the in-memory setting and the saved XML, and finally switches
 * back to on-demand with OK.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using penDirectorLogic;
using Xunit;

namespace penDirector.Tests
{
    /// <summary>
    /// Tests in the "penDirector" collection share one AppFixture instance, and xUnit runs them one
    /// after another, so each test must close or undo what it opens.
    /// </summary>
    [Collection("penDirector")]
    public class StartTests
    {
        private readonly AppFixture _fx;

        public StartTests(AppFixture fx)
        {
            _fx = fx;
        }

        /// <summary>
        /// Clicks the named menu item on the UI thread and returns the sheet the main form holds
        /// afterwards. The second test relies on the synchronization item leaving its tab selected.
        /// </summary>
        private PagesSheet OpenSettings(string menuItem)
        {
            return _fx.OnUi(() =>
            {
                AppFixture.Field<ToolStripMenuItem>(_fx.Main, menuItem).PerformClick();
                return _fx.Main.PageSheet;
            });
        }

        [Fact]
        public void StartBuildsTrayAndSettingsWindowWithAllTabs()
        {
            Assert.Null(_fx.MainError);
            Assert.Contains("Terminal session is active", File.ReadAllText(penDirectorApp.LogFilePath));
            string[] menu = _fx.OnUi(() =>
            {
                // A click on the tray icon (Mono: EventArgs.Empty) sets the menu texts.
                typeof(MainForm).GetMethod("penDirectorSysTray_Click", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Invoke(_fx.Main, new object[] { null, EventArgs.Empty });
                return AppFixture.Field<ContextMenuStrip>(_fx.Main, "sysTrayMenu").Items.OfType<ToolStripMenuItem>().Select(i => i.Text).ToArray();
            });
            // The expected order is exact, so adding, removing or reordering a tray menu item
            // breaks this assertion.
            Assert.Equal(new[] { "Synchronize", "Transaction history", "Pair pen", "Bluetooth", "Synchronization", "Pen settings",
                "Pen data transfer", "General", "Help", "Shutdown" }, menu);

            PagesSheet sheet = OpenSettings("generalToolStripMenuItem");
            string[] tabs = _fx.OnUi(() => AppFixture.Field<TabControl>(sheet, "tabControl").TabPages.Cast<TabPage>().Select(t => t.Text).ToArray());
            Assert.Equal(new[] { "General", "Pen data transfer", "Bluetooth", "Synchronization", "Pen settings" }, tabs);
            // Cancel closes the sheet without applying. Waiting up to 10 seconds for disposal
            // keeps it from still being open when the next test opens settings.
            _fx.OnUi(() => AppFixture.Field<Button>(sheet, "cancelBtn").PerformClick());
            AppFixture.WaitFor(() => _fx.OnUi(() => sheet.IsDisposed), 10);
        }

        [Fact]
        public void SynchronizationSettingAppliedIsSaved()
        {
            PagesSheet sheet = OpenSettings("synchronizationMenuItem");
            try
            {
                _fx.OnUi(() =>
                {
                    SyncronizationTab tab = (SyncronizationTab)sheet.SelectedPage;
                    AppFixture.Field<RadioButton>(tab, "askMeWhenDockedRadio").Checked = true;
                    AppFixture.Field<Button>(sheet, "applyBtn").PerformClick();
                });
                // The ask-when-docked radio maps to SyncMode 2. Apply alone both sets it in the
                // settings object and writes it to the settings XML under the fixture's data
                // folder.
                Assert.Equal(2, (int)penDirectorSettings.Instance.GetProperty("SyncMode"));
                string saved = File.ReadAllText(Path.Combine(_fx.Root, "data", "Evmetix", "penDirector", "penDirectorSettings.xml"));
                Assert.Contains("<SyncMode>2</SyncMode>", saved);
            }
            finally
            {
                // Runs even after a failed assertion: OK applies the on-demand radio and closes
                // the sheet, so later tests do not start with SyncMode 2.
                _fx.OnUi(() =>
                {
                    AppFixture.Field<RadioButton>((SyncronizationTab)sheet.SelectedPage, "onDemandRadio").Checked = true;
                    AppFixture.Field<Button>(sheet, "okBtn").PerformClick();
                });
            }
        }
    }
}
