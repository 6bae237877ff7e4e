using System;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using System.Threading;

namespace penDirector
{
    using Evmetix.LocalizationLibrary;
    using CommonLogging;
    using penDirectorLogic;

	internal static class penDirectorApp
    {
        static LanguageManager localizationManager = null;
        static EventWaitHandle oneInstanceRunGuard = null;
        static FileStream oneInstanceLock = null;
        static MainForm _MainForm;

        static public LanguageManager LocalizationManager
        {
            get
            {
                return localizationManager;
            }
        }

        static public InteractiveStrokesManager ISManager
        {
            get;
            private set;
        }

        static public string LogFilePath
        {
            get;
            private set;
        }

        static public MainForm MainForm
        {
            get
            {
                return _MainForm;
            }
        }
		
		/// <summary>
        /// The main entry point for the application.
		/// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // Failures while creating the guard are swallowed, so startup continues without
            // single-instance protection.
            try
            {
                // Do not allow more than one penDirector instance.
                bool createNewHandle = false;

                // The name is machine-wide, so any second process opening it gets createNewHandle
                // false. The handle must stay open for the whole run; closing it early would let
                // another copy start.
                oneInstanceRunGuard = new EventWaitHandle(false, EventResetMode.AutoReset, 
                    "EVMETIX_PCSUIT_ONE_RUN_!@#$%^#$%^", out createNewHandle);

                if(null == oneInstanceRunGuard)
                {
                    return;
                }

                // The named event is private to each process under Mono; a lock on this file is
                // seen by every process, on Windows too, and is held for the whole run.
                oneInstanceLock = new FileStream(Path.Combine(Path.GetTempPath(), "penDirector.lock"),
                    FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
                try { oneInstanceLock.Lock(0, 1); }
                catch (IOException) { createNewHandle = false; }

                // Another instance owns the named event, so release our reference to it and exit
                // without touching logs or settings.
                if(false == createNewHandle)
                {
                    oneInstanceRunGuard.Close();
                    return;
                }
            }
            catch(Exception)
            {}

            try
            {
                // LocalApplicationData is per-user, so each Windows user gets a separate log file.
                LogFilePath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)+
                    @"\Evmetix\penDirector\penDirector_log.txt";

                bool doDebugLog = false;
                
                if(args.Length > 0)
                {
                    // Only the first argument is inspected; "-dl" or "/dl" in any letter case,
                    // with surrounding whitespace ignored, turns on debug logging.
                    string arg0 = args[0].ToLower().Trim();

                    doDebugLog = ((arg0 == "-dl") || (arg0 == "/dl"));
                }
                
                // create a logger instance
                FileLoggerImpl.Instance.init(new FileInfo(LogFilePath), doDebugLog);

                // set the logger for penDirectorSettings singleton
                penDirectorSettings.SetLogger(FileLoggerImpl.Instance);

                // set the logger for ConfigurationManager singleton
                ConfigurationManager.Instance.Initialize(FileLoggerImpl.Instance);

                // initialize the language manager
                try
                {
                    localizationManager = new LanguageManager();
                    // Expects InstallDir to be a string without a trailing separator; the
                    // Languages folder is appended to it.
                    string lDescriptionFile = (string) penDirectorSettings.Instance.GetProperty("InstallDir")+ "\\Languages\\";
                    localizationManager.Initialize(lDescriptionFile, FileLoggerImpl.Instance, "2.0");
                    
                    //Set UI language to what user has selected
                    localizationManager.SelectLanguage((int)penDirectorSettings.Instance.GetProperty("GUILanguage"));
                }
                catch(LanguageException le)
                {
                    // Without a language the UI cannot be shown, so startup stops here after
                    // telling the user.
                    MessageBox.Show(le.Message);
                    return;
                }

                try
                {
                    // The instance is discarded; construction failures are ignored so a problem
                    // with this component does not block startup.
                    new Evmetix.Util.PgcSplitterClass();

                }
                catch 
                {
                }

                // PafInitializer
                PafInitializer pafInitializer = new PafInitializer();
                // Subscribe before Initilaize so a success raised during that call is not missed.
                pafInitializer.InitializationSucceeded += PafInitializer_InitializationSucceeded;

                try
                {
                    // kick paf initialization to run
                    pafInitializer.Initilaize();
                }
                catch (Exception e)
                {
                    FileLoggerImpl.Instance.error("PafInitializer failed", e);
                }

                // Initialize JobRouter.
                JobRouter.Instance.StartJobProcessors(FileLoggerImpl.Instance);

                // Tracks whether StartGathering completed, so shutdown only stops gathering that
                // actually started.
                bool isSPCDInitialized = false;

                // start InteractiveStrokes gathering (SPCD)
                try
                {
                    ISManager = new InteractiveStrokesManager(FileLoggerImpl.Instance);

                    ISManager.StartGathering();

                    isSPCDInitialized = true;
                }
                catch (Exception e)
                {
                    FileLoggerImpl.Instance.error("Failed to initialize SPCD.", e);
                }
                
                // start the main form
                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);

                // _MainForm is assigned before Application.Run, so the PAF success handler can
                // reach it from then on; earlier events are dropped by that handler.
                _MainForm = new MainForm();

                // Blocks until the main form closes; everything after this is shutdown.
                Application.Run(_MainForm);

                // Shutdown order: feedback, stroke gathering, PAF, instance guard, job processors,
                // pen manager. An exception in any step skips the remaining ones and goes to the
                // handler below.
                Feedback.Instance.Quit();

                // after MainForm has closed, stop SPCD
                if (isSPCDInitialized) ISManager.StopGathering();

                // close PafInitializer
                pafInitializer.Quit();

                oneInstanceRunGuard.Close();

                JobRouter.Instance.StopAllProcessors();

                PenManager.Instance.Stop();
            }
            catch (Exception e)
            {
                // Also reached for failures after the form closed, so the message may appear
                // during shutdown.
                MessageBox.Show(String.Format("Unexpected error: {0}, \nplease try restarting application", e.Message));
                // log this exception
                FileLoggerImpl.Instance.error("penDirector initialization exception", e);
            }
        }

        /// <summary>
        /// May be raised on a non-UI thread, hence the marshaling to the form's thread.
        /// </summary>
        private static void PafInitializer_InitializationSucceeded()
        {
            // Initialization may succeed before the form exists; the icon status is then not
            // updated by this handler.
            if (_MainForm == null)
            {
                // MainForm is not initialized. Do not do anything
                return;
            }
                        
            _MainForm.InvokeOnOtherThreadIfRequired(new MethodInvoker(() => _MainForm.UpdateSystrayIconStatus()));
        }
	}

    /// <summary>
    /// Event arguments for the SheetPageNotifier event.
    /// </summary>
    public class SheetPageNotifyArgs : EventArgs
    {
        /// <summary>
        /// Defines valid eventypes.
        /// </summary>
        public enum SheetPageEvent
        {
            /// <summary>
            /// let the other threads use data from a recently parsed pen stroke.
            /// </summary>
            SheetPageNotify = 0,
            /// <summary>
            /// Tells application to take action when the pen show is selected.
            /// </summary>
            SheetPageNotifyShowPen,
            /// <summary>
            /// Tells that event receiver should dispose information pertaining to the sheet
            /// </summary>
            SheetPageDestroy,
            /// <summary>
            /// Tells that page has been unlocked and no longer valid
            /// </summary>
            SheetPageUnlocked,
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="eventType"> Explains what event has caused this notification</param>
        public SheetPageNotifyArgs(SheetPageEvent eventType)
        {
            Event = eventType;
        }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="eventType">Explains what event has caused this notification</param>
        /// <param name="aData">Event information</param>
        public SheetPageNotifyArgs(SheetPageEvent eventType, object aData)
        {
            Event = eventType;
            Data = aData;
        }
        public Object Data
        {
            get;
            set;
        }

        /// <summary>
        /// Settable only inside this assembly, while Data stays publicly writable.
        /// </summary>
        public SheetPageEvent Event
        {
            get;
            internal set;
        }
    }
}
