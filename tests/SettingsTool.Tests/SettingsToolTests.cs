/*
 * Drives the settings tool's PropertyUtilUI form in-process, reaching its private controls through
 * reflection. Dialogs answers the modal boxes the tool opens from an Application.Idle handler,
 * which fires while a modal loop waits, so clicks that show a message return instead of blocking
 * the test. Each test starts from the same admin file and restores the three edited files when it
 * is done.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MelnoRel;
using penDirectorLogic;
using PropertyUtil;
using Xunit;

// The tool edits fixed files under the common application data folder (/usr/share under Mono):
// each test keeps their contents and puts them back; the user's own settings go to a temp folder.
public class SettingsToolTests : IDisposable
{
    static readonly string Common = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
    static readonly string AdminXml = Path.Combine(Common, "Evmetix", "penDirector", "penDirectorSettings.xml");
    static readonly string LoggerJson = Path.Combine(Common, "Evmetix", "Common", "Logger.json");
    static readonly string Log4Net = Path.Combine(Common, "Evmetix", "PenAccess", "Log4Net.xml");
    /// <summary>
    /// The earlier contents of each of the three files, or null where the file did not exist, so
    /// Dispose can write them back or delete them.
    /// </summary>
    readonly Dictionary<string, string> kept = new[] { AdminXml, LoggerJson, Log4Net }.ToDictionary(f => f, f => File.Exists(f) ? File.ReadAllText(f) : null);
    /// <summary>
    /// XDG_DATA_HOME as it was before the test, restored in Dispose.
    /// </summary>
    readonly string xdg = Environment.GetEnvironmentVariable("XDG_DATA_HOME");
    readonly PropertyUtilUI ui;

    public SettingsToolTests()
    {
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")));
        // Deleting the three files means each test starts with only the admin file written next.
        foreach (string f in kept.Keys) { Directory.CreateDirectory(Path.GetDirectoryName(f)); File.Delete(f); }
        File.WriteAllText(AdminXml, "<Properties><SyncMode>3</SyncMode><PenPostUrl>http://127.0.0.1/pen</PenPostUrl><PenKeyLoaderProEnabled>1</PenKeyLoaderProEnabled></Properties>");
        // Clearing the AdministratorSettings singleton's cached _instance makes the new form read
        // the admin file just written, not one cached by an earlier test.
        typeof(AdministratorSettings).GetField("_instance", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, null);
        ui = new PropertyUtilUI();
        // Loading is expected to raise no dialog at all.
        Assert.Empty(Dialogs(ui.Show));
    }

    public void Dispose()
    {
        ui.Dispose();
        foreach (var f in kept) if (f.Value == null) File.Delete(f.Key); else File.WriteAllText(f.Key, f.Value);
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", xdg);
    }

    /// <summary>
    /// F reads a private instance field by name; t names the declaring type when the field lives on
    /// a base class, as with FileDialog's inner controls.
    /// </summary>
    static T F<T>(object o, string name, Type t = null) => (T)(t ?? o.GetType()).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);
    /// <summary>
    /// L returns the form's labeledControl field with the given number; the numbers match the
    /// form's own field names.
    /// </summary>
    LabeledControl L(int n) => F<LabeledControl>(ui, "labeledControl" + n);
    void Click(string button) => F<Button>(ui, button).PerformClick();

    // Runs the action and answers each dialog it opens (Yes/OK, or by the given answer); returns their texts.
    static List<string> Dialogs(Action act, Action<Form> answer = null)
    {
        var seen = new List<string>();
        EventHandler idle = (s, e) =>
        {
            // ToList copies the forms first, because setting DialogResult closes a form and
            // changes Application.OpenForms during the loop.
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
            {
                // A dialog with a private msgbox_text field reports that text; any other dialog
                // reports its caption.
                FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
                seen.Add(text != null ? (string)text.GetValue(f) : f.Text);
                // Setting DialogResult ends that dialog's modal loop, so the action that opened it
                // can return.
                if (answer != null) answer(f); else f.DialogResult = DialogResult.Yes;
            }
        };
        Application.Idle += idle;
        // The handler is removed even if the action throws, so it cannot answer dialogs in later
        // tests.
        try { act(); } finally { Application.Idle -= idle; }
        return seen;
    }

    [Fact]
    public void LoadsTheAdministratorValues()
    {
        Assert.Equal("3", L(10).ComboBox.SelectedItem);
        Assert.Equal("http://127.0.0.1/pen", L(27).TextBox.Text);
        Assert.True(L(36).CheckBox.Checked);
        Assert.Equal("30", L(17).ComboBox.SelectedItem);   // not in the file: penDirector's default
        // Save stays disabled until some value changes.
        Assert.False(F<Button>(ui, "saveBtn").Enabled);
    }

    [Fact]
    public void OkSavesAndPenDirectorReadsThemAtItsNextStart()
    {
        L(10).ComboBox.SelectedItem = "2";
        // The OK button saves without any dialog and hides the form.
        Assert.Empty(Dialogs(() => Click("obButton")));
        Assert.False(ui.Visible);
        // A fresh provider built on penDirector's own settings class re-reads the saved file, as
        // penDirector would at its next start.
        var penDirector = new PropertyProvider();
        penDirector.Initialize(new penDirectorSettings(penDirector), null);
        Assert.Equal(2, (int)penDirector.GetProperty("SyncMode"));
        Assert.True((bool)penDirector.GetProperty("PenKeyLoaderProEnabled"));
    }

    [Fact]
    public void ChecksRefuseBadValuesWithTheirMessages()
    {
        string saved = File.ReadAllText(AdminXml);
        // Each bad value is typed in, Save must show exactly one dialog starting with its message,
        // and the old text is restored before the next case, so only one check fails at a time.
        foreach (var (n, value, message) in new[] { (27, "ftp://x", "Bad URL format"), (14, "/no/such.wav", "SyncOkSound: bad path"), (39, "1049", "Wrong language index") })
        {
            string old = L(n).TextBox.Text;
            L(n).TextBox.Text = value;
            Assert.StartsWith(message, Dialogs(() => Click("saveBtn")).Single());
            L(n).TextBox.Text = old;
        }
        // None of the rejected saves may have changed the admin file.
        Assert.Equal(saved, File.ReadAllText(AdminXml));
        F<NumericUpDown>(ui, "wakeUpTimeUpDwn").Value = 30;
        // A wake-up time of 30 is refused with a range message, after which labeledControl13 is
        // expected to show 0.
        Assert.Contains("Value should be between 60", Dialogs(() => Click("saveBtn")).Single());
        Assert.Equal("0", L(13).TextBox.Text);
    }

    [Fact]
    public void BrowseFillsTheSoundPath()
    {
        string wav = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".wav");
        File.WriteAllText(wav, "");
        var dlg = F<OpenFileDialog>(ui, "browseForWavDlg");
        // The answer fills the file dialog's private file-name box and clicks its open button,
        // which ends that dialog with the chosen path.
        Dialogs(() => Click("syncOkSoundBrowseBtn"), f => { F<ComboBox>(dlg, "fileNameComboBox", typeof(FileDialog)).Text = wav; F<Button>(dlg, "openSaveButton", typeof(FileDialog)).PerformClick(); });
        Assert.Equal(wav, L(14).TextBox.Text);
        // Picking a file counts as a change, so Save becomes enabled.
        Assert.True(F<Button>(ui, "saveBtn").Enabled);
    }

    [Fact]
    public void AboutOpensTheAboutBox()
    {
        // The About box opens as a modal dialog captioned About, and the Idle handler closes it.
        Assert.Equal(new[] { "About" }, Dialogs(() => Click("aboutBtn")));
    }

    [Fact]
    public void LogsOnAndOffEditTheLogConfigurationAndTheRestartFails()
    {
        // Logging starts at OFF in Log4Net.xml.
        File.WriteAllText(Log4Net, "<log4net><root><level value=\"OFF\" /></root></log4net>");
        // The test expects enabling logs to try restarting two services and to report each failed
        // restart in its own dialog.
        var seen = Dialogs(() => Click("btnEnableLogs"));
        Assert.Contains("Failed to restart Evmetix.Live.PenAccess.WindowsService service.", seen);
        Assert.Contains(seen, m => m.StartsWith("Failed to restart Evmetix.PafWindowsService service"));
        Assert.Contains("value=\"ALL\"", File.ReadAllText(Log4Net));
        // Splitting on "level":5 after removing spaces counts its occurrences, since n matches
        // give n + 1 parts: 3 parts means two levels in Logger.json were set to 5.
        Assert.Equal(2, File.ReadAllText(LoggerJson).Replace(" ", "").Split(new[] { "\"level\":5" }, StringSplitOptions.None).Length - 1);
        // Disabling logs sets Log4Net back to OFF and the Logger.json levels to 0.
        Dialogs(() => Click("btnDisableLogs"));
        Assert.Contains("value=\"OFF\"", File.ReadAllText(Log4Net));
        Assert.Contains("\"level\":0", File.ReadAllText(LoggerJson).Replace(" ", ""));
    }
}
