/*
 * Builds one temporary environment per test process, because penDirectorLogic's singletons exist
 * once per process. The static constructor runs in a fixed order: it sets environment variables,
 * creates folders, writes a two-configuration penDirectorConf.xml and then starts the logger,
 * settings, configurations, job processors and pen manager. Tests call Init first only to make
 * sure that constructor has run. Pens are emulated as folders under PenStore, with properties, a
 * strokes file and a "docked" marker. WaitFor polls any condition until a deadline, and Visual
 * records a job's completion for tests to wait on.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using CommonLogging;
using Evmetix.Live.PenAccess.Client;
using penDirectorLogic;
using Xunit;

namespace penDirectorLogic.Tests
{
    /// <summary>
    /// One temp world for the process (penDirectorLogic's singletons live once per process): data folders, pen store,
    /// streamer folder and penDirectorConf.xml with "Store" (stores 1.128.0.*) and "Post" (posts 1.128.1.*),
    /// started as penDirectorApp starts penDirectorLogic.
    /// </summary>
    public static class Env
    {
        /// <summary>
        /// A fresh GUID per process keeps parallel or leftover runs from sharing folders.
        /// </summary>
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "pdl-" + Guid.NewGuid().ToString("N"));
        public static readonly string StoreDir = Path.Combine(Root, "stored"), PostStoreDir = Path.Combine(Root, "poststored");
        public static readonly string PenStore = Path.Combine(Root, "pens"), Streamer = Path.Combine(Root, "streamer");
        public static readonly string Data = Path.Combine(Root, "data");
        public const string Url = "http://127.0.0.1:1/post/";

        static Env()
        {
            // Set before any singleton below starts, so data, pen store and streamer all point
            // into Root.
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Data);
            Environment.SetEnvironmentVariable("EVMETIX_PEN_STORE", PenStore);
            Environment.SetEnvironmentVariable("EVMETIX_STREAMER_DIR", Streamer);
            foreach (string d in new[] { StoreDir, PostStoreDir, PenStore, Streamer, Path.Combine(Data, "Inkvendor", "penDirector") })
                Directory.CreateDirectory(d);
            // "Store" subscribes 1.128.0.* and "Post" subscribes 1.128.1.*, with Url on a port
            // where nothing is meant to answer.
            File.WriteAllText(Path.Combine(Data, "Inkvendor", "penDirector", "penDirectorConf.xml"),
                "<penDispatcherConfiguration>" + Conf("Store", StoreDir, "", "ADPPPost", "1.128.0.*") +
                Conf("Post", PostStoreDir, Url, "SimplePost", "1.128.1.*") + "</penDispatcherConfiguration>");
            FileLoggerImpl.Instance.init(new FileInfo(Path.Combine(Root, "log.txt")), true);
            penDirectorSettings.SetLogger(FileLoggerImpl.Instance);
            // The order matters: settings get their logger first, then configurations load before
            // job processors and the pen manager start.
            ConfigurationManager.Instance.Initialize(FileLoggerImpl.Instance);
            JobRouter.Instance.StartJobProcessors(FileLoggerImpl.Instance);
            PenManager.Instance.Initialize(FileLoggerImpl.Instance);
            // Removes Root on unload or exit. Errors are swallowed so cleanup can never fail the
            // run.
            EventHandler clean = delegate { try { Directory.Delete(Root, true); } catch { } };
            AppDomain.CurrentDomain.DomainUnload += clean;
            AppDomain.CurrentDomain.ProcessExit += clean;
        }

        /// <summary>
        /// Empty on purpose: any call makes the runtime run the static constructor first, and only
        /// once.
        /// </summary>
        public static void Init() { }

        static string Conf(string name, string dir, string url, string type, string address)
        {
            // Values are concatenated into the XML as given, one Address per configuration.
            return "<Application name=\"" + name + "\"><TransferProperties><StoragePath>" + dir + "</StoragePath><URL>" + url +
                "</URL><Type>" + type + "</Type><StoreFile>1</StoreFile></TransferProperties><SubscribedAdresses><Address>" +
                address + "</Address></SubscribedAdresses></Application>";
        }

        public static penDirectorConfiguration Configuration(string name)
        {
            return ConfigurationManager.Instance.Configurations.Find(c => c.Name == name);
        }

        /// <summary>Docks an emulated pen (pen store layout of stubs/README.md) and waits until penDirectorLogic lists it.</summary>
        public static IPen DockPen(string serial, string properties, string stf = null)
        {
            string dir = Path.Combine(PenStore, serial);
            Directory.CreateDirectory(Path.Combine(dir, "objects"));
            File.WriteAllText(Path.Combine(dir, "properties"), "serial=" + serial + "\n" + properties);
            if (stf != null) File.WriteAllText(Path.Combine(dir, "objects", "strokes.stf2"), stf);
            // The docked marker is written last, so the properties and strokes already exist when
            // the pen is detected.
            File.WriteAllText(Path.Combine(dir, "docked"), "usb");
            IPen pen = null;
            // Returns the same IPen PenManager lists, found by serial within the default 20
            // seconds.
            WaitFor(() => (pen = PenManager.Instance.GetDockedPens().FirstOrDefault(p => p.GetId() == serial)) != null);
            return pen;
        }

        public static string PenFile(string serial, string name)
        {
            string path = Path.Combine(PenStore, serial, name);
            // Null when the file does not exist, so tests can check that a file was removed.
            return File.Exists(path) ? File.ReadAllText(path) : null;
        }

        public static void WaitFor(Func<bool> condition, int seconds = 20)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            // Checks before sleeping, so a condition already true returns at once. Otherwise it
            // polls every 50 ms and fails with "timed out" once the deadline passes.
            while (!condition())
            {
                Assert.True(DateTime.Now < end, "timed out");
                Thread.Sleep(50);
            }
        }
    }

    /// <summary>Collects what a job tells its visualisator, as penDirector's visualizers do.</summary>
    public class Visual : IJobVisual
    {
        public readonly ManualResetEvent Done = new ManualResetEvent(false);
        public ITransaction Report;
        public void JobStarted(string syncObject) { }
        public bool JobProgressing(int progressPercentage, object stateInfoObject) { return true; }
        /// <summary>
        /// Keeps the report before setting Done, so Wait's caller always finds Report filled.
        /// </summary>
        public void JobCompleted(ITransaction report) { Report = report; Done.Set(); }
        /// <summary>
        /// Every interruption is answered with Cancel.
        /// </summary>
        public InterupResult JobInterrupt(InterruptReason reason, object failingObject) { return InterupResult.Cancel; }
        public void Wait() { Assert.True(Done.WaitOne(60000), "job did not complete"); }
    }
}
