/*
 * Loads the two configurations that Env writes to penDirectorConf.xml and checks their URL,
 * address pattern and page address parsing. It then adds, renames and deletes a third
 * configuration through ConfigurationManager. After each change it calls Save and reads the XML
 * back from disk to see what was actually written.
 */
using System.IO;
using System.Xml;
using CommonLogging;
using Xunit;

namespace penDirectorLogic.Tests
{
    public class ConfigurationTests
    {
        /// <summary>
        /// Reloads the file on every call, so asserts see what the last Save wrote and not cached
        /// state. Application elements come back in document order.
        /// </summary>
        static XmlNodeList Saved()
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(Path.Combine(Env.Data, "Inkvendor", "penDirector", "penDirectorConf.xml"));
            return doc.GetElementsByTagName("Application");
        }

        /// <summary>penDirectorConf.xml loaded, a configuration added and changed as the dialog does, saved, deleted.</summary>
        [Fact]
        public void ConfigurationIsLoadedChangedSavedAndDeleted()
        {
            Env.Init();
            ConfigurationManager cm = ConfigurationManager.Instance;
            Assert.Equal(Env.Url, Env.Configuration("Post").TransferData.Url.StringValue);
            Assert.Equal(new[] { "1.128.0.*" }, Env.Configuration("Store").SubscribedAdressesData.StringAdresses);
            PageAddress page = new PageAddress("1.128.0.3");
            Assert.Equal(new[] { 128, 0, 3 }, new[] { page.Shelf, page.Book, page.Page });

            penDirectorConfiguration conf = new penDirectorConfiguration(FileLoggerImpl.Instance) { Name = "Extra" };
            conf.TransferData.StorageFolder.StringValue = Env.Root;
            conf.TransferData.Url.StringValue = "http://127.0.0.1:1/x";
            conf.TransferData.Type = TransferProperties.TransferType.adppPost;
            conf.SubscribedAdressesData.Addresses = new[] { new ReadOnlyElement { StringValue = "9.9.9.*" } };
            // An empty old name adds the configuration. Save then writes it after Env's two, as
            // the third Application element at index 2.
            cm.ChangeConfiguration("", conf);
            cm.Save();
            XmlNodeList saved = Saved();
            Assert.Equal(3, saved.Count);
            Assert.Equal("ADPPPost", ((XmlElement)saved[2]).GetElementsByTagName("Type")[0].InnerText);
            Assert.Equal("9.9.9.*", ((XmlElement)saved[2]).GetElementsByTagName("Address")[0].InnerText);

            conf.Name = "Extra2";
            // Passing the old name "Extra" renames that entry in place rather than adding a fourth
            // one.
            cm.ChangeConfiguration("Extra", conf);
            cm.Save();
            Assert.Equal("Extra2", Saved()[2].Attributes["name"].Value);

            cm.DeleteConfiguration(conf);
            cm.Save();
            // After delete and save, file and manager both hold Env's two configurations again,
            // and Modified is false once saved.
            Assert.Equal(2, Saved().Count);
            Assert.Equal(2, cm.Configurations.Count);
            Assert.False(cm.Modified);
        }
    }
}
