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
            fx.Main.BeginInvoke(a);
        }

        public static T Wait<T>(AppFixture fx, Func<T, bool> fits = null) where T : Form
        {
            T form = null;
            AppFixture.WaitFor(() => (form = fx.OnUi(() => Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible && (fits == null || fits(f))))) != null, 20);
            return form;
        }

        /// <summary>Answers the message box shown (Mono's message box form) with the button of that text.</summary>
        public static void Answer(AppFixture fx, string button)
        {
            Form box = Wait<Form>(fx, f => f.GetType().Name == "MessageBoxForm");
            fx.OnUi(() => box.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == button).PerformClick());
        }

        public static T C<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        public static PagesSheet Open(AppFixture fx, string menuItem)
        {
            return fx.OnUi(() =>
            {
                AppFixture.Field<ToolStripMenuItem>(fx.Main, menuItem).PerformClick();
                return fx.Main.PageSheet;
            });
        }

        public static void Close(AppFixture fx, PagesSheet sheet)
        {
            fx.OnUi(() => AppFixture.Field<Button>(sheet, "cancelBtn").PerformClick());
            AppFixture.WaitFor(() => fx.OnUi(() => sheet.IsDisposed), 10);
        }
    }

    [Collection("penDirector")]
    public class SettingsTests
    {
        private readonly AppFixture _fx;

        public SettingsTests(AppFixture fx)
        {
            _fx = fx;
        }

        private void FillConfiguration(string name, string url, string addresses)
        {
            ConfigurationDialog dlg = Ui.Wait<ConfigurationDialog>(_fx);
            _fx.OnUi(() =>
            {
                Ui.C<TextBox>(dlg, "nameTextBox").Text = name;
                Ui.C<TextBox>(dlg, "urlTextBox").Text = url;
                Ui.C<TextBox>(dlg, "addressesTextBox").Text = addresses;
            });
            Ui.Post(_fx, () => Ui.C<Button>(dlg, "okButton").PerformClick());
        }

        [Fact]
        public void PenDataTransferConfigurationIsAddedEditedAndDeletedThroughTheDialog()
        {
            string confFile = Path.Combine(_fx.Root, "data", "Inkvendor", "penDirector", "penDirectorConf.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(confFile));
            PagesSheet sheet = Ui.Open(_fx, "penDispatcherMenuItem");
            try
            {
                penDispatcherTab tab = _fx.OnUi(() => (penDispatcherTab)sheet.SelectedPage);
                ListView list = AppFixture.Field<ListView>(tab, "lbConfigurations");

                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "btnAdd").PerformClick());
                FillConfiguration("E2 test", "http://127.0.0.1:8099/e2", "1.2.3.*");
                AppFixture.WaitFor(() => _fx.OnUi(() => list.Items.Cast<ListViewItem>().Any(i => i.Text == "E2 test")), 10);
                penDirectorConfiguration conf = ConfigurationManager.Instance.Configurations.Single(c => c.Name == "E2 test");
                Assert.Equal(new[] { "1.2.3.*" }, conf.SubscribedAdressesData.StringAdresses);
                Assert.Contains("http://127.0.0.1:8099/e2", File.ReadAllText(confFile));

                _fx.OnUi(() => list.Items.Cast<ListViewItem>().First(i => i.Text == "E2 test").Selected = true);
                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "btnEdit").PerformClick());
                FillConfiguration("E2 edited", "http://127.0.0.1:8099/e2b", "1.2.3.*");
                AppFixture.WaitFor(() => _fx.OnUi(() => list.Items.Cast<ListViewItem>().Any(i => i.Text == "E2 edited")), 10);
                Assert.Contains("http://127.0.0.1:8099/e2b", File.ReadAllText(confFile));

                _fx.OnUi(() =>
                {
                    list.Items.Cast<ListViewItem>().First(i => i.Text == "E2 edited").Selected = true;
                    AppFixture.Field<Button>(tab, "btnDelete").PerformClick();
                });
                Assert.DoesNotContain("E2 edited", File.ReadAllText(confFile));
                Assert.DoesNotContain(ConfigurationManager.Instance.Configurations, c => c.Name == "E2 edited");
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
                FillConfiguration("E2 wrong", "", "1.2.x.4");
                Ui.Answer(_fx, "OK");
                ConfigurationDialog dlg = Ui.Wait<ConfigurationDialog>(_fx);
                _fx.OnUi(() => Ui.C<Button>(dlg, "cancelButton").PerformClick());
                AppFixture.WaitFor(() => _fx.OnUi(() => !dlg.Visible), 10);
                Assert.DoesNotContain(ConfigurationManager.Instance.ModifiedConfigurations, c => c.Name == "E2 wrong");
            }
            finally
            {
                Ui.Close(_fx, sheet);
            }
        }
    }
}
