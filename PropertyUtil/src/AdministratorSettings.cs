/*
 * Builds one shared property provider and creates each property it registers as an AdminProperty
 * backed by an XML file under the common application data folder. The Instance getter makes the
 * provider and hands it this factory. CreateAdminPropertiesSource opens the XML source,
 * InitializeDefaultProperties fills missing entries from a built-in table and registers each
 * property, and Save writes the file back. The admin source field is set only by
 * CreateAdminPropertiesSource, so that call must come before defaults are initialized or Save
 * runs.
 */
using System;
using System.Collections.Generic;
using System.IO;
using MelnoRel;
using penDirectorLogic;

namespace PropertyUtil
{
    /// <summary>
    /// Settings factory of the settings tool: every setting the window edits is an admin property,
    /// kept in the administrator settings file that penDirector reads (penDirectorSettings' admin
    /// source, under the common application data folder). A setting missing from that file starts
    /// from penDirector's default, since an admin property has no default of its own.
    /// </summary>
    public class AdministratorSettings : PropertyFactory
    {
        private static PropertyProvider _instance = null;
        // penDirectorSettings' relative path, joined with the platform's separator.
        private static readonly string _xmlRelativePath = Path.Combine("Evmetix", "penDirector", "penDirectorSettings.xml");
        private XmlPropertySource _adminPropertiesSource;

        /// <summary>
        /// Built lazily on first access, so every later caller shares the same provider and the
        /// same admin source.
        /// </summary>
        public static PropertyProvider Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new PropertyProvider();
                    _instance.Initialize(new AdministratorSettings(_instance), null);
                }
                return _instance;
            }
        }

        public AdministratorSettings(PropertyProvider propertyProvider)
            : base(propertyProvider)
        {
        }

        /// <summary>
        /// Stores the source in a field because InitializeDefaultProperties and Save both work on
        /// it afterwards.
        /// </summary>
        public override PropertySource CreateAdminPropertiesSource()
        {
            _adminPropertiesSource = new XmlPropertySource(new FileInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), _xmlRelativePath)), null);
            return _adminPropertiesSource;
        }

        /// <summary>
        /// The user's own file is read by the provider but never written: admin properties ignore it.
        /// </summary>
        public override PropertySource CreateUserPropertiesSource()
        {
            return new XmlPropertySource(new FileInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _xmlRelativePath)), null);
        }

        /// <summary>
        /// The table is a two-column array of name and default value, one row per setting.
        /// </summary>
        public override void InitializeDefaultProperties(Dictionary<string, Property> properties)
        {
            // If InstallDir comes back null, the concatenation below treats it as empty, giving
            // "\transferComplete.wav" for SyncOkSound.
            string installDir = penDirectorSettings.Instance.GetProperty("InstallDir");
            string[,] defaults =
            {
                { "LogFileLocation", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Evmetix\\penDirector\\logs" },
                { "LogFileSize", "2000" }, { "PathToLogo", "" }, { "EnableObex", "0" }, { "WakeUpTime", "0" }, { "SetWakeUpTimeWhenDocked", "0" },
                { "HelpEnabled", "1" }, { "OverridePasswordProtectionEnabled", "0" }, { "PenPostUrlEnabled", "1" }, { "PenPostUrl", "" },
                { "PenUpgraderEnabled", "1" }, { "PathToDfu", "" }, { "BrowseDFUEnabled", "1" }, { "PenKeyLoaderEnabled", "1" }, { "PenKeyLoaderProEnabled", "0" },
                { "SyncTabVisible", "1" }, { "DeleteDataFromPenEnabled", "1" }, { "DeleteDataFromPen", "1" }, { "SetPenClockEnabled", "1" }, { "SetPenClock", "1" },
                { "SyncModeEnabled", "1" }, { "SyncMode", "1" }, { "NotifyActionEnabled", "1" }, { "NotifyAction", "1" }, { "NotifyFailed", "1" },
                { "SyncNowEnabled", "1" }, { "SyncOkSound", installDir + "\\transferComplete.wav" }, { "ShowProgressBarEnabled", "1" }, { "ShowProgressBar", "0" },
                { "PenDataTransferTabVisible", "1" },
                { "PenSettingsTabVisible", "1" }, { "AutoPowerEnabled", "1" }, { "AutoPower", "0" }, { "SetPenClockManEnabled", "1" }, { "DeleteDataFromPenManEnabled", "1" },
                { "BatteryAlertEnabled", "1" }, { "BatteryAlert", "30" }, { "PenOwnerDataEnabled", "1" }, { "PenAccessEnabled", "1" }, { "BTPinCodeMask", "0" },
                { "PasswordLengthCheck", "0" }, { "SavePenPasswordEnabled", "1" }, { "SavePenPassword", "0" }, { "ShipmentModeVisible", "0" },
                { "BTPairingTabVisible", "1" }, { "BTOnOffEnabled", "1" }, { "EvmetixObexUUID", "0" },
                { "SupportInformationEnabled", "1" }, { "GUILanguageEnabled", "1" }, { "GUILanguage", "1033" }, { "ShutdownEnabled", "1" },
            };
            // GetLength(0) is the row count, so each name/default pair is visited once.
            for (int i = 0; i < defaults.GetLength(0); i++)
            {
                string value;
                // Only a name absent from the file is given its default, so values an
                // administrator already saved are kept; for example, a file without LogFileSize
                // gets "2000" written into the source.
                if (!_adminPropertiesSource.GetElementValue(defaults[i, 0], out value))
                {
                    _adminPropertiesSource.SetElementValue(defaults[i, 0], defaults[i, 1]);
                }
                // The property is registered whether or not the file had a value, so the provider
                // knows every name in the table.
                _providerToInitialize.AddProperty(new AdminProperty(defaults[i, 0], defaults[i, 1], _providerToInitialize));
            }
        }

        /// <summary>
        /// Writes the administrator settings file, creating its folder on first save.
        /// </summary>
        public override void Save()
        {
            // Writing into a folder that does not exist would fail, so the folder is created
            // before the first save.
            DirectoryInfo folder = _adminPropertiesSource.Path.Directory;
            if (!folder.Exists)
            {
                folder.Create();
            }
            // A false result from the source is turned into an IOException naming the file, so
            // callers see the failure.
            if (!_adminPropertiesSource.Save())
            {
                throw new IOException("Cannot write " + _adminPropertiesSource.Path);
            }
        }
    }
}
