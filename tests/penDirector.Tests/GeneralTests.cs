using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Evmetix.LocalizationLibrary;
using penDirectorLogic;
using Xunit;

namespace penDirector.Tests
{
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
            string languages = ((string)penDirectorSettings.Instance.GetProperty("InstallDir")).Replace('\\', '/') + "/Languages";
            string german = Path.Combine(languages, "E2Test.dat");
            File.WriteAllLines(german, File.ReadAllLines(Path.Combine(languages, "English.dat"))
                .Select(l => l.StartsWith("LOCALE_DESCRIPTION") ? "LOCALE_DESCRIPTION \"1031\"" : l.StartsWith("ID_GENERAL_TITLE ") ? "ID_GENERAL_TITLE \"Allgemein\"" : l));
            LanguageManager manager = penDirectorApp.LocalizationManager;
            manager.UpdateLanguageList();
            PagesSheet sheet = Ui.Open(_fx, "generalToolStripMenuItem");
            try
            {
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
                Assert.Contains("1031", File.ReadAllText(Path.Combine(_fx.Root, "data", "Evmetix", "penDirector", "penDirectorSettings.xml")));
            }
            finally
            {
                Ui.Close(_fx, sheet);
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
                Ui.Post(_fx, () => AppFixture.Field<Button>(tab, "supportInformationBtn").PerformClick());
                SupportInformationForm form = Ui.Wait<SupportInformationForm>(_fx);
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
    }
}
