/*
 * Tests the Pen settings tab end to end. Each test docks a pen through the fixture with a
 * properties text, opens the settings sheet from the main menu, picks the pen in the current-pen
 * combo and checks what its panel shows. It then clicks buttons and reads their effect back from
 * the pen's properties file in the store. The tests share the running program in the "penDirector"
 * collection, so each uses a fresh random serial and removes its pen in finally. Control access
 * goes through _fx.OnUi, while file checks run on the test thread. Docking, panel filling and
 * writes are awaited with WaitFor rather than assumed.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using penDirectorLogic;
using Xunit;

namespace penDirector.Tests
{
    /// <summary>The Tiger, Livescribe, interactive and error-pen panels of the Pen settings tab, and the unsupported-pen message.</summary>
    [Collection("penDirector")]
    public class PanelsTests
    {
        /// <summary>
        /// Fixture shared by the collection; the tests use its store folder, its main window and
        /// its UI-thread calls.
        /// </summary>
        private readonly AppFixture _fx;

        public PanelsTests(AppFixture fx)
        {
            _fx = fx;
        }

        /// <summary>
        /// Returns the prefix plus the first six hex digits of a dashless GUID, for example "PENTG"
        /// + "3f9a1c" gives "PENTG3f9a1c", so pens of different runs and tests get distinct folders
        /// in the shared store.
        /// </summary>
        private static string NewSerial(string prefix)
        {
            return prefix + Guid.NewGuid().ToString("N").Substring(0, 6);
        }

        private string Props(string serial)
        {
            // Reads the whole file on each call, so a polling condition sees the latest write.
            return File.ReadAllText(Path.Combine(_fx.Store, serial, "properties"));
        }

        /// <summary>Undocks the pen, waits until the program has let it go, and removes it from the store.</summary>
        private void Remove(string serial)
        {
            // The docked marker goes first, and the folder is deleted only once the pen has left
            // the docked list.
            File.Delete(Path.Combine(_fx.Store, serial, "docked"));
            AppFixture.WaitFor(() => !PenManager.Instance.GetDockedPens().Any(p => p.GetId() == serial), 20);
            Directory.Delete(Path.Combine(_fx.Store, serial), true);
        }

        /// <summary>Selects the pen (serial) in the open tab's combo and waits for its panel to fill.</summary>
        private void Select(PagesSheet sheet, string serial, Func<bool> filled)
        {
            // Select matches combo items by Contains on their text, so the serial must not be a
            // substring of another listed pen's text.
            ComboBox pens = _fx.OnUi(() => Ui.C<ComboBox>(sheet, "cmbCurrentPen"));
            AppFixture.WaitFor(() => _fx.OnUi(() => pens.Items.Cast<object>().Any(i => i.ToString().Contains(serial))), 20);
            _fx.OnUi(() => pens.SelectedItem = pens.Items.Cast<object>().First(i => i.ToString().Contains(serial)));
            // The filled condition is evaluated on the UI thread, so it may read controls
            // directly.
            AppFixture.WaitFor(() => _fx.OnUi(filled), 20);
        }

        [Fact]
        public void TigerPanelShowsThePenAndWritesDiscoveryAndFactoryResetToIt()
        {
            string serial = NewSerial("PENTG");
            PagesSheet sheet = Ui.Open(_fx, "penSettingsStripMenuItem");
            try
            {
                _fx.DockPen(serial, "type=Teachy\nbattery=77\nbtaddress=00:11:22:E3:00:01\ndiscoverable=0\nowner=Tiger owner\n", null);
                Button disc = null;
                // The condition also stores the button in disc, so the later click uses the same
                // control whose Enabled state showed the panel was filled.
                Select(sheet, serial, () => (disc = Ui.C<Button>(sheet, "buttonBTDisc")).Enabled);
                _fx.OnUi(() =>
                {
                    // The battery value from the properties (77) is shown with " %" appended.
                    Assert.Equal("77 %", Ui.C<Label>(sheet, "lblBatteryStatusValue").Text);
                    Assert.Equal("00:11:22:E3:00:01", Ui.C<TextBox>(sheet, "textBoxBtAddress").Text);
                    disc.PerformClick();
                });
                // Discovery turns the docked value discoverable=0 into discoverable=1 in the file.
                AppFixture.WaitFor(() => Props(serial).Contains("discoverable=1"), 10);

                // Posted, because the reset asks for confirmation in a modal box; a blocking OnUi
                // call would not return until the box closed, so the test could not press Yes.
                Ui.Post(_fx, () => Ui.C<Button>(sheet, "buttonFactoryReset").PerformClick());
                Ui.Answer(_fx, "Yes");
                // A completed reset shows up as the owner text being gone from the properties.
                AppFixture.WaitFor(() => !Props(serial).Contains("Tiger owner"), 10);
            }
            finally
            {
                Ui.Close(_fx, sheet);
                Remove(serial);
            }
        }

        [Fact]
        public void LivescribePanelShowsOwnerAndSavesItAndThePenClock()
        {
            string serial = NewSerial("PENLS");
            PagesSheet sheet = Ui.Open(_fx, "penSettingsStripMenuItem");
            try
            {
                _fx.DockPen(serial, "type=Livescribe\nowner=Ann,Lee\nemail=ann@example.org\nlastsession=0\n", null);
                TextBox first = null;
                // The owner value "Ann,Lee" is split at the comma into first and last name, and
                // the wait requires "Ann" so the panel has really loaded this pen.
                Select(sheet, serial, () => (first = Ui.C<TextBox>(sheet, "edtFirstName")).Enabled && first.Text == "Ann");
                _fx.OnUi(() =>
                {
                    Assert.Equal("Lee", Ui.C<TextBox>(sheet, "edtlLastName").Text);
                    Assert.Equal("ann@example.org", Ui.C<TextBox>(sheet, "edtEmailAddress").Text);
                    // Only the first name changes, so the saved owner should be "Bea,Lee".
                    first.Text = "Bea";
                    AppFixture.Field<Button>(sheet, "applyBtn").PerformClick();
                });
                // autopower is the last key the save writes; the clock is set after it.
                AppFixture.WaitFor(() => Props(serial).Contains("owner=Bea,Lee") && Props(serial).Contains("autopower="), 10);
                // Saved with no auto-power item selected, the save still ends by reading the pen's value back.
                ComboBox power = _fx.OnUi(() => Ui.C<ComboBox>(sheet, "cmbAutoPowerOff"));
                _fx.OnUi(() =>
                {
                    power.SelectedIndex = -1;
                    first.Text = "Cy";
                    AppFixture.Field<Button>(sheet, "applyBtn").PerformClick();
                });
                AppFixture.WaitFor(() => Props(serial).Contains("owner=Cy,Lee") && _fx.OnUi(() => power.SelectedIndex) >= 0, 10);

                _fx.OnUi(() => Ui.C<Button>(sheet, "btnSetPenClock").PerformClick());
                // The trailing newline makes the check fail only while the value is exactly 0, not
                // while it merely starts with 0.
                AppFixture.WaitFor(() => !Props(serial).Contains("lastsession=0\n"), 10);
            }
            finally
            {
                Ui.Close(_fx, sheet);
                Remove(serial);
            }
        }

        /// <summary>Hands the streaming pen's stand-in an event file (written aside first, so it is never read half-written).</summary>
        private static void Pev(string folder, string name, string text)
        {
            File.WriteAllText(Path.Combine(folder, name + ".tmp"), text);
            File.Move(Path.Combine(folder, name + ".tmp"), Path.Combine(folder, name + ".pev"));
        }

        [Fact]
        public void InteractivePanelListsAStreamingPenAndClearsItsStrokes()
        {
            string serial = NewSerial("PENIP");
            // Event files for the streaming pen are placed in the folder named by this environment
            // variable.
            string folder = Environment.GetEnvironmentVariable("EVMETIX_STREAMER_DIR"); // the streaming pen stand-in's events
            PagesSheet sheet = Ui.Open(_fx, "penSettingsStripMenuItem");
            try
            {
                // One session: a header, a CONNECT naming the serial, type and product name (the
                // words after the number), then one stroke of DOWN, two COORD lines and UP.
                Pev(folder, serial, "PEV 1\nCONNECT 1765800000000 " + serial + " PenType_DU100 7 Test streaming pen\n" +
                    "DOWN 1765800000010 " + serial + "\nCOORD 1765800000020 " + serial + " 5.6.7.8 100 100 120\n" +
                    "COORD 1765800000030 " + serial + " 5.6.7.8 110 105 130\nUP 1765800000040 " + serial + "\n");
                Button clear = null;
                Select(sheet, serial, () => (clear = Ui.C<Button>(sheet, "buttonClear")).Enabled);
                Assert.Equal("Test streaming pen", _fx.OnUi(() => Ui.C<Label>(sheet, "productNameValue").Text));

                _fx.OnUi(() => clear.PerformClick());
                // Checked right after the click, with no wait, because the click ran to its end on
                // the UI thread.
                Assert.Equal(0, penDirectorApp.ISManager.GetStrokesSize(serial));
                // After clearing, the Clear button becomes disabled.
                AppFixture.WaitFor(() => _fx.OnUi(() => !clear.Enabled), 10);
            }
            finally
            {
                Ui.Close(_fx, sheet);
                // The disconnect goes in a second file, suffixed "b", so it cannot collide with
                // the first; its ".done" marker is awaited before the markers of both files are
                // deleted.
                Pev(folder, serial + "b", "PEV 1\nDISCONNECT 1765800000050 " + serial + "\n");
                AppFixture.WaitFor(() => File.Exists(Path.Combine(folder, serial + "b.pev.done")), 10);
                foreach (string file in Directory.GetFiles(folder, serial + "*.done")) File.Delete(file);
            }
        }

        [Fact]
        public void PenInErrorShowsTheWarningAndRecoverClearsTheError()
        {
            string serial = NewSerial("PENER"), pen = Path.Combine(_fx.Store, serial);
            _fx.DockPen(serial, "type=Teachy\n", null);
            // The pen must be listed before the error is appended, so the error is added to an
            // already docked pen.
            AppFixture.WaitFor(() => PenManager.Instance.GetDockedPens().Any(p => p.GetId() == serial), 20);
            File.AppendAllText(Path.Combine(pen, "properties"), "error=3\n");
            PagesSheet sheet = Ui.Open(_fx, "penSettingsStripMenuItem");
            try
            {
                Label warning = _fx.OnUi(() => Ui.C<Label>(sheet, "lblWarning"));
                // The panel counts as filled once the warning label is visible.
                Select(sheet, serial, () => warning.Visible);
                Assert.Equal("Pen with an error", _fx.OnUi(() => warning.Text));

                _fx.OnUi(() => Ui.C<Button>(sheet, "btnRecover").PerformClick());
                // Recover is checked with no wait: the label and the file are already updated when
                // the click returns.
                Assert.False(_fx.OnUi(() => warning.Visible));
                Assert.DoesNotContain("error=3", Props(serial));
            }
            finally
            {
                Ui.Close(_fx, sheet);
                Remove(serial);
            }
        }

        [Fact]
        public void PenOfAnUnknownTypeShowsTheUnsupportedPenMessage()
        {
            string serial = NewSerial("PENUN"), pen = Path.Combine(_fx.Store, serial);
            try
            {
                // No sheet is opened: docking a pen of an unknown type alone brings up the message
                // box.
                _fx.DockPen(serial, "type=Gadget\n", null);
                Form box = Ui.Wait<Form>(_fx, f => f.GetType().Name == "MessageBoxForm");
                Assert.Equal("The pen is not supported: Gadget", _fx.OnUi(() => AppFixture.Field<string>(box, "msgbox_text")));
                Ui.Answer(_fx, "OK");
            }
            finally
            {
                // Only the folder is deleted; this pen is never awaited in the docked list.
                Directory.Delete(pen, true);
            }
        }
    }
}
