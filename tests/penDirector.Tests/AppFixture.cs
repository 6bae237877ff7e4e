using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace penDirector.Tests
{
    /// <summary>
    /// penDirector started once for the test run through penDirectorApp.Main (-dl), on its own UI
    /// thread, with the pen store, settings and logs in a temp folder. Shut down through the tray's
    /// Shutdown item. Test classes that need the running program use [Collection("penDirector")].
    /// </summary>
    public class AppFixture : IDisposable
    {
        public readonly string Root;
        public readonly string Store;
        private readonly Thread _ui;
        public Exception MainError;

        public AppFixture()
        {
            Root = Path.Combine(Path.GetTempPath(), "pdtests-" + Guid.NewGuid().ToString("N"));
            Store = Path.Combine(Root, "store");
            Directory.CreateDirectory(Store);
            Environment.SetEnvironmentVariable("EVMETIX_PEN_STORE", Store);
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Root, "data"));
            Environment.SetEnvironmentVariable("EVMETIX_STREAMER_DIR", Path.Combine(Root, "streamer"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"));
            // The PC SDK notification stand-in hands the posted page to the subscriber "viewer".
            Environment.SetEnvironmentVariable("EVMETIX_PCSDK_FOLDER", Path.Combine(Root, "pcsdk"));
            Directory.CreateDirectory(Path.Combine(Root, "pcsdk"));
            File.WriteAllText(Path.Combine(Root, "pcsdk", "subscribers"), "9.9.9.9 viewer\n");
            // Two configurations: "Post" posts page 9.9.9.9 to the HTTP receiver stand-in (Port) and keeps
            // what failed to post in Root/Repost; "Store" keeps page 1.128.0.3 in Root/out.
            // Docked pens wait for a manual sync unless a test sets SyncMode itself.
            Directory.CreateDirectory(Path.Combine(Root, "data", "Evmetix", "penDirector"));
            File.WriteAllText(Path.Combine(Root, "data", "Evmetix", "penDirector", "penDirectorSettings.xml"),
                "<Properties><SyncMode>3</SyncMode></Properties>");
            Port = FreePort();
            string confDir = Path.Combine(Root, "data", "Inkvendor", "penDirector");
            Directory.CreateDirectory(confDir);
            File.WriteAllText(Path.Combine(confDir, "penDirectorConf.xml"),
                "<penDispatcherConfiguration>" +
                Conf("Post", "SimplePost", Path.Combine(Root, "Repost"), "http://127.0.0.1:" + Port + "/", "9.9.9.9") +
                Conf("Store", "ADPPPost", Path.Combine(Root, "out"), "", "1.128.0.3") +
                "</penDispatcherConfiguration>");

            _ui = new Thread(() =>
            {
                try { typeof(penDirectorApp).GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { new[] { "-dl" } }); }
                catch (Exception e) { MainError = e; }
            });
            _ui.SetApartmentState(ApartmentState.STA);
            _ui.IsBackground = true;
            _ui.Start();
            WaitFor(() => Main != null && Main.IsHandleCreated, 30);
        }

        public readonly int Port;

        private static string Conf(string name, string type, string folder, string url, string address)
        {
            Directory.CreateDirectory(folder);
            return "<Application name=\"" + name + "\"><TransferProperties><StoragePath>" + folder + "</StoragePath><URL>" + url +
                "</URL><Type>" + type + "</Type><StoreFile>1</StoreFile></TransferProperties><SubscribedAdresses><Address>" +
                address + "</Address></SubscribedAdresses></Application>";
        }

        private static int FreePort()
        {
            var l = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            l.Start();
            int port = ((System.Net.IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            return port;
        }

        public MainForm Main { get { return penDirectorApp.MainForm; } }

        /// <summary>Runs code on the program's UI thread.</summary>
        public T OnUi<T>(Func<T> f)
        {
            return (T)Main.Invoke(f);
        }

        public void OnUi(Action a)
        {
            Main.Invoke(a);
        }

        public static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);
        }

        public static void WaitFor(Func<bool> cond, int seconds)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!cond())
            {
                if (DateTime.Now > end) throw new TimeoutException("condition not met in " + seconds + " s");
                Thread.Sleep(100);
            }
        }

        /// <summary>Docks an emulated pen: its folder in the pen store (see stubs/README.md).</summary>
        public void DockPen(string serial, string properties, string strokes)
        {
            string dir = Path.Combine(Store, serial);
            Directory.CreateDirectory(Path.Combine(dir, "objects"));
            File.WriteAllText(Path.Combine(dir, "properties"), "serial=" + serial + "\n" + properties);
            if (strokes != null) File.WriteAllText(Path.Combine(dir, "objects", "strokes.stf2"), strokes);
            File.WriteAllText(Path.Combine(dir, "docked"), "usb");
        }

        public void Dispose()
        {
            if (Main != null && _ui.IsAlive)
            {
                try
                {
                    OnUi(() => Field<ToolStripMenuItem>(Main, "exitToolStripMenuItem").PerformClick());
                }
                catch (Exception) { }
                _ui.Join(20000);
            }
            try { Directory.Delete(Root, true); } catch (Exception) { }
        }
    }

    [CollectionDefinition("penDirector")]
    public class AppCollection : ICollectionFixture<AppFixture>
    {
    }
}
