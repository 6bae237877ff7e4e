/*
 * Supplies the application's settings through one shared PropertyProvider, built on first access
 * to Instance. The provider is initialized with a penDirectorSettings factory that offers two XML
 * sources at the same relative path: the admin source under the common application data folder and
 * the user source under the user's local application data folder. When the provider asks for
 * defaults, the factory registers a fixed set of named properties, several bound to an ...Enabled
 * parent through DependOn. Save writes only the user source. SetLogger has to run before the first
 * Instance access for the logger to reach the provider and sources.
 */
using System.Collections.Generic;
using Evmetix.LogInterface;
using MelnoRel;
using System.IO;
using System;
using System.Reflection;

namespace penDirectorLogic
{
    public class penDirectorSettings : PropertyFactory
    {
        /// <summary>
        /// Captured when Instance first builds the provider and its sources; later SetLogger calls
        /// do not reach objects already created.
        /// </summary>
        private static ILogger      _logger    = null;
        /// <summary>
        /// Created lazily by the Instance getter; every caller shares this one provider.
        /// </summary>
        private static PropertyProvider _instance  = null;
        protected XmlPropertySource _adminPropertiesSource;
        protected XmlPropertySource _userPropertiesSource;
        /// <summary>
        /// Begins with a backslash so that appending it to a special folder path yields a full
        /// Windows file path.
        /// </summary>
        private const string    _xmlRelativePath = "\\Evmetix\\penDirector\\penDirectorSettings.xml";
        private const string    _logFolder       = "\\Evmetix\\penDirector\\logs";

        public static PropertyProvider Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PropertyProvider();
                    // _instance is assigned before Initialize runs, so the Property objects
                    // created during default initialization already see the provider rather than
                    // null.
                    _instance.Initialize(new penDirectorSettings (_instance), _logger);
                }
                return _instance;
            }
        }

        public static void SetLogger(ILogger logger)
        {
            _logger = logger;
        }
        public penDirectorSettings(PropertyProvider propertyProvider)
            : base(propertyProvider)
        {
        }
        /// <summary>
        /// Provides an Admin property source
        /// </summary>
        public override PropertySource CreateAdminPropertiesSource()
        {
            // Machine-wide file: the common application data folder followed by the relative path.
            string fullPath =   Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +
                                _xmlRelativePath;
            _adminPropertiesSource = new XmlPropertySource(new FileInfo(fullPath), _logger);
            return _adminPropertiesSource;
        }
        /// <summary>
        /// Provides a User property source
        /// </summary>
        public override PropertySource CreateUserPropertiesSource()
        {
            // Per-user file: same relative path under the user's local application data folder.
            string fullPath =   Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) +
                                _xmlRelativePath;
            _userPropertiesSource = new XmlPropertySource(new FileInfo(fullPath), _logger);
            return _userPropertiesSource;
        }
        /// <summary>
        /// The Property factory will call this callback method to let users initialize the provider with
        /// default property values.
        /// This is gonna happen when no property output configuration sources have been initialized.
        /// </summary>
        public override void InitializeDefaultProperties(Dictionary<string, Property> properties)
        {
            string installDir;
            // Prefers an InstallDir value from the admin XML; this needs
            // CreateAdminPropertiesSource to have run first, since _adminPropertiesSource is used
            // here.
            if (!_adminPropertiesSource.GetElementValue("InstallDir", out installDir))
            {
                // Falls back to the folder of the running assembly. CodeBase is a URI, so its local
                // path is taken; the next line strips a "file:\" prefix should one remain.
                installDir = Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath);
                installDir = installDir.Replace("file:\\", "");
            }
            // The same installDir also prefixes the SyncOkSound default further down.
            _providerToInitialize.AddProperty(new Property("InstallDir", installDir, _instance));
            // Default folder for the transaction logs, read by TransactionManager under this key.
            _providerToInitialize.AddProperty(new Property(TransactionManager.TRANSACTION_LOG_FILE_LOCATION, Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)+_logFolder, _instance));
            // Default of 2000 transactions per log file, which TransactionManager uses as its
            // rollover limit.
            _providerToInitialize.AddProperty(new Property(TransactionManager.TRANSACTION_LOG_FILE_SIZE, "2000", _instance));

            #region Device Tab Properties
            _providerToInitialize.AddProperty(new Property("PenSettingsTabVisible", "1", _instance));
            // Parent and child pattern: AddProperty returns the added property, and the next
            // property is made to DependOn it.
            Property parentProp = _providerToInitialize.AddProperty(new Property("AutoPowerEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("AutoPower", "0", _instance)).DependOn(parentProp);
            _providerToInitialize.AddProperty(new Property("SetPenClockManEnabled", "1", _instance));			
            _providerToInitialize.AddProperty(new Property("DeleteDataFromPenManEnabled", "1", _instance));
            parentProp = _providerToInitialize.AddProperty(new Property("BatteryAlertEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("BatteryAlert", "30", _instance)).DependOn(parentProp);
            _providerToInitialize.AddProperty(new Property("PenOwnerDataEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("PenAccessEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("BTPinCodeMask", "0", _instance));
            _providerToInitialize.AddProperty(new Property("PasswordLengthCheck", "0", _instance));
            #endregion
            #region BT Pairing Tab Properties
            _providerToInitialize.AddProperty(new Property("BTPairingTabVisible", "1", _instance));
            _providerToInitialize.AddProperty(new Property("BTOnOffEnabled", "1", _instance));
            #endregion
            #region Sync Tab Properties
            _providerToInitialize.AddProperty(new Property("SyncTabVisible", "1", _instance));
            parentProp = _providerToInitialize.AddProperty(new Property("DeleteDataFromPenEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("DeleteDataFromPen", "1", _instance)).DependOn(parentProp);
            parentProp = _providerToInitialize.AddProperty(new Property("SetPenClockEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("SetPenClock", "1", _instance)).DependOn(parentProp);
            parentProp = _providerToInitialize.AddProperty(new Property("SyncModeEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("SyncMode", "1", _instance)).DependOn(parentProp);
            parentProp = _providerToInitialize.AddProperty(new Property("NotifyActionEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("NotifyAction", "1", _instance)).DependOn(parentProp);
            _providerToInitialize.AddProperty(new Property("NotifyFailed", "1", _instance));
            _providerToInitialize.AddProperty(new Property("SetTimeBeforeSync", "1", _instance));
            _providerToInitialize.AddProperty(new Property("StoreToPcIfPostFailed", "1", _instance));
            // Built from installDir, so the assembly-folder fallback also changes where this sound
            // file is looked for.
            _providerToInitialize.AddProperty(new Property("SyncOkSound", installDir + "\\transferComplete.wav", _instance));
            #endregion
            
            //GUI Settings
            _providerToInitialize.AddProperty(new Property("SupportInformationEnabled", "1", _instance));
            parentProp = _providerToInitialize.AddProperty(new Property("GUILanguageEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("GUILanguage", "1033", _instance)).DependOn(parentProp);
            _providerToInitialize.AddProperty(new Property("ShutdownEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("SyncNowEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("PathToLogo", "", _instance));			

            parentProp = _providerToInitialize.AddProperty(new Property("SetWakeUpTimeWhenDocked", "0", _instance));
            _providerToInitialize.AddProperty(new Property("WakeUpTime", "0", _instance)).DependOn(parentProp);	
            parentProp = _providerToInitialize.AddProperty(new Property("SavePenPasswordEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("SavePenPassword", "0", _instance)).DependOn(parentProp);	
            
            _providerToInitialize.AddProperty(new Property("PenUpgraderEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("PathToDfu", "", _instance));
            _providerToInitialize.AddProperty(new Property("BrowseDFUEnabled", "1", _instance));

            _providerToInitialize.AddProperty(new Property("PenKeyLoaderEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("PenKeyLoaderProEnabled", "0", _instance));
            
            parentProp = _providerToInitialize.AddProperty(new Property("PenPostUrlEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("PenPostUrl", "", _instance)).DependOn(parentProp);

            _providerToInitialize.AddProperty(new Property("PenDataTransferTabVisible", "1", _instance));

            _providerToInitialize.AddProperty(new Property("OverridePasswordProtectionEnabled", "0", _instance));

            parentProp = _providerToInitialize.AddProperty(new Property("ShowProgressBarEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("ShowProgressBar", "0", _instance));

            _providerToInitialize.AddProperty(new Property("HelpEnabled", "1", _instance));
            _providerToInitialize.AddProperty(new Property("EvmetixObexUUID", "0", _instance));
            _providerToInitialize.AddProperty(new Property("ShipmentModeVisible", "0", _instance));
            _providerToInitialize.AddProperty(new Property("LicenseDate", "0", _instance));

        }
        
        /// <summary>
        /// Creates the folder of the user file when needed and saves only the user source; the
        /// admin file is never written here. _userPropertiesSource must already exist, which holds
        /// once the provider has created its sources.
        /// </summary>
        public override void Save()
        {
                // create folder for configuration file if it does not exists
                DirectoryInfo folder = _userPropertiesSource.Path.Directory;
                if (!folder.Exists)
                {
                    folder.Create();
                }
                // save
                _userPropertiesSource.Save();
        }
    }
}
