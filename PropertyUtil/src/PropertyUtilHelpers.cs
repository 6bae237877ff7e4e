/*
 * Manages logging settings for a desktop client and a Windows service, and reads a separate
 * feature flag. UpdateLogsConfiguration calls UpdateCppPafLogs, which either creates the JSON
 * logger config from an embedded template or loads it through a JSON-to-XML reader, sets the level
 * of each logging context for both application entries, and writes it back. If the config changed,
 * the user is asked whether to restart the service. The template text and the log file paths built
 * in the static constructor are shared by the create path and the add-entry path.
 * GetStreamingUUIDValue reads a flag file on its own and returns "1" or "0".
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;
using System.ServiceProcess;
using System.Xml.Linq;
using System.Linq;
using System.Runtime.Serialization.Json;
using System.Xml.XPath;
using Microsoft.Win32;
using System.Xml;
using System.Reflection;

namespace PropertyUtil
{
    public static class PropertyUtilHelpers
    {
        const string _serviceName = "Evmetix.PafWindowsService";
        const int _logLevel = 5;
        const int _logLevelNone = 0;
        const int _maxNumOfLogFiles = 10;
        const int _maxLogFileSize = 5 * 1024 * 1024;
        /// <summary>
        /// Root log folder under the current user's temp folder; the service and client log file
        /// paths are built from it.
        /// </summary>
        static readonly string _rootLogPath = Path.Combine(Path.GetTempPath(), "Evmetix", "penDirector", "Logs");
        /// <summary>
        /// Logger config under machine-wide common application data, shared by both application
        /// entries.
        /// </summary>
        static readonly string _logConfigPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Evmetix", "Common", "Logger.json");
        static readonly string _serviceLogFilePath;
        static readonly string _clientLogFilePath;

        /// <summary>
        /// Builds the two log file paths with every directory separator doubled, because they are
        /// inserted into JSON text that is then parsed, and JSON reads \\ as one backslash; for
        /// example C:\Tmp\L\service.txt becomes C:\\Tmp\\L\\service.txt in the text and reads back
        /// unchanged.
        /// </summary>
        static PropertyUtilHelpers()
        {
            char pathSeparator = Path.DirectorySeparatorChar;
            StringBuilder separatorBuilder = new StringBuilder();
            separatorBuilder.Append(pathSeparator);
            string separator = separatorBuilder.ToString();
            // Starts from one separator and appends a second, giving the two-character form.
            StringBuilder escapedSeparatorBuilder = new StringBuilder(separatorBuilder.ToString());
            escapedSeparatorBuilder.Append(pathSeparator);
            string escapedSeparator = escapedSeparatorBuilder.ToString();

            string serviceLogFilePath = Path.Combine(_rootLogPath, "service.txt");
            string clientLogFilePath = Path.Combine(_rootLogPath, "client.txt");

            _serviceLogFilePath = serviceLogFilePath.Replace(separator, escapedSeparator);
            _clientLogFilePath = clientLogFilePath.Replace(separator, escapedSeparator);
        }

        /// <summary>
        /// Returns "1" only when the flag file reads exactly EvmetixStreamingUUID=1 after spaces,
        /// tabs and newlines are removed. A missing or unreadable file, or any other content, gives
        /// "0".
        /// </summary>
        public static string GetStreamingUUIDValue()
        {
            string evmetixStreamingUUIDValue = "0";
            StreamReader streamReader = null;
            char[] evmetixStreamingUUIDContents = null;
            try
            {
                // The x86 variable is tried first; when it is absent, the framework's common
                // program files folder is used instead.
                string commonProgramFilesPath = Environment.GetEnvironmentVariable("COMMONPROGRAMFILES(X86)");
                if (commonProgramFilesPath == null)
                {
                    commonProgramFilesPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles);
                }
                string evmetixStreamingUUIDFilePath = commonProgramFilesPath + "\\Evmetix\\Streamer\\btservice.txt";
                FileInfo evmetixStreamingUUIDFile = new FileInfo(evmetixStreamingUUIDFilePath);
                streamReader = new StreamReader(evmetixStreamingUUIDFilePath);
                // The buffer is sized by the file length in bytes, and Read fills at most that
                // many characters.
                evmetixStreamingUUIDContents = new char[evmetixStreamingUUIDFile.Length];
                streamReader.Read(evmetixStreamingUUIDContents, 0, (Int32)evmetixStreamingUUIDFile.Length);
                string evmetixStreamingUUIDString = new string(evmetixStreamingUUIDContents);

                // Spaces and tabs are removed everywhere, not only at the ends, and every platform
                // NewLine sequence is removed; the comparison is ordinal and case-sensitive.
                if (String.Equals(evmetixStreamingUUIDString.Replace(" ", "").Replace("\t", "").Replace(System.Environment.NewLine, ""), "EvmetixStreamingUUID=1"))
                {
                    evmetixStreamingUUIDValue = "1";
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // The reader is closed even when opening, reading or comparing throws; such
                // exceptions are swallowed, so the result stays "0".
                if (streamReader != null)
                {
                    streamReader.Close();
                    streamReader = null;
                }
                evmetixStreamingUUIDContents = null;
            }

            return evmetixStreamingUUIDValue;
        }

        /// <summary>
        /// The JSON reader turns each object key into an element name, so the application name
        /// works as a one-step XPath that finds that entry; the template is read only when the
        /// entry is absent.
        /// </summary>
        private static void AddNewApplicationIfNotExists(XElement root, string applicationName)
        {
            if (root.XPathSelectElement(applicationName) == null)
            {
                using (StreamReader streamReader = new StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("penDirectorSettingsTool.LogTemplate.txt")))
                {
                    // Placeholders {0} to {4} receive the log level, the file count, the maximum
                    // size in bytes (5 * 1024 * 1024 = 5242880), and the escaped service and
                    // client log paths.
                    string jsonString = String.Format(streamReader.ReadToEnd(), _logLevel, _maxNumOfLogFiles, _maxLogFileSize, _serviceLogFilePath, _clientLogFilePath);
                    using (XmlDictionaryReader jsonReader = JsonReaderWriterFactory.CreateJsonReader(new MemoryStream(Encoding.UTF8.GetBytes(jsonString)), new XmlDictionaryReaderQuotas()))
                    {
                        XElement templateRoot = XElement.Load(jsonReader);
                        // the template holds the service entry and the client entry in a fixed order,
                        // so the client takes the last node and the service the first one
                        root.Add(applicationName == "penDirector.exe" ? templateRoot.LastNode : templateRoot.FirstNode);
                    }
                }
            }
        }

        /// <summary>
        /// Returns false only when disabling and the entry is absent. Otherwise it makes sure the
        /// entry exists, sets the level child of every element under its contexts element, and
        /// returns true even when there is no contexts element.
        /// </summary>
        private static bool SetEnabledLoggingForApplication(XElement root, string applicationName, bool enableLogging)
        {
            XElement applicationNode = root.XPathSelectElement(applicationName);
            if (applicationNode == null)
            {
                if (!enableLogging)
                {
                    // in the scenario where we're disabling logging and there is no 
                    // node for applicationName, we obviously don't need to do anything
                    return false;
                }
                // in the scenario where we're enabling logging and there is no 
                // node for applicationName, we need to add a node for that application e.g. "penDirector.exe" or "PafWindowsService.exe"
                AddNewApplicationIfNotExists(root, applicationName);
                // The entry is selected again after the add, since the add returns nothing.
                applicationNode = root.XPathSelectElement(applicationName);
            }

            XElement logContextsNodes = applicationNode.XPathSelectElement("contexts");
            if (logContextsNodes != null)
            {
                var loggerNodes = logContextsNodes.Elements().Select(elem => elem);

                foreach (var loggerNode in loggerNodes)
                {
                    XElement level = loggerNode.XPathSelectElement("level");
                    level.Value = enableLogging ? _logLevel.ToString() : _logLevelNone.ToString();
                }
            }

            return true;
        }

        /// <summary>
        /// The whole config is loaded and the read stream is closed before the file is reopened for
        /// writing, because the write empties the file first. The method returns without writing
        /// when neither entry was changed, that is, when disabling and both entries are absent.
        /// </summary>
        private static void SetEnabledLogging(bool enable)
        {
            XElement root;
            using (FileStream fs = new FileStream(_logConfigPath, FileMode.Open, FileAccess.Read))
            using (XmlDictionaryReader jsonReader = JsonReaderWriterFactory.CreateJsonReader(fs, new XmlDictionaryReaderQuotas()))
            {
                root = XElement.Load(jsonReader);
                if (root == null)
                {
                    throw new Exception("Failed to load logger config");
                }
                // Both calls run before the check, so both entries are always updated; combining
                // them into one condition would let short-circuiting skip the second.
                bool penDirectorUpdated = SetEnabledLoggingForApplication(root, "penDirector.exe", enable);
                bool pafUpdated = SetEnabledLoggingForApplication(root, "PafWindowsService.exe", enable);
                if (!penDirectorUpdated && !pafUpdated)
                {
                    return;
                }
            }

            // Truncate empties the existing file. The tree is then written back as indented JSON
            // with a three-space indent, and the writer does not own the stream.
            using (FileStream fs = new FileStream(_logConfigPath, FileMode.Truncate, FileAccess.Write))
            using (XmlDictionaryWriter jsonWriter = JsonReaderWriterFactory.CreateJsonWriter(fs, Encoding.UTF8, false, true, "   "))
            {
                root.WriteTo(jsonWriter);
            }
        }

        /// <summary>
        /// Returns whether a restart should be offered. It returns false only when disabling and no
        /// config file exists. Enabling always returns true, and when the file is missing it is
        /// created from the full template, which holds both application entries.
        /// </summary>
        private static bool UpdateCppPafLogs(bool enable)
        {
            if (!enable)
            {
                if (File.Exists(_logConfigPath))
                {
                    SetEnabledLogging(enable: false);
                    return true;
                }
                return false;
            }
            else if (File.Exists(_logConfigPath))
            {
                SetEnabledLogging(enable: true);
            }
            else
            {
                string jsonTemplate;
                using (StreamReader templateReader = new StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("penDirectorSettingsTool.LogTemplate.txt")))
                {
                    jsonTemplate = templateReader.ReadToEnd();
                }
                string newJsonString = String.Format(jsonTemplate, _logLevel, _maxNumOfLogFiles, _maxLogFileSize, _serviceLogFilePath, _clientLogFilePath);
                File.WriteAllText(_logConfigPath, newJsonString);
            }
            return true;            
        }

        /// <summary>
        /// Any failure while changing the config is shown in a message and stops the method. The
        /// restart is offered only after a change and happens only if the user agrees. Restart
        /// failures are shown to the user, not thrown.
        /// </summary>
        public static void UpdateLogsConfiguration(IWin32Window owner, bool enable)
        {
            bool restartRequired;
            try
            {
                restartRequired = UpdateCppPafLogs(enable);
            }
            catch (Exception e)
            {
                MessageBox.Show("Failed to change logs configuration: " + e.Message);
                return;
            }

            if (!restartRequired)
            {
                return;
            }
            if (MessageBox.Show(owner, "The " + _serviceName + " should be restarted for changes to take effect. Restart it now?", String.Format("Restart {0}", _serviceName), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
            {
                return;
            }

            try
            {
                ServiceController serviceController = null;
                TimeSpan restartTimeOut = TimeSpan.FromMilliseconds(15000);
                serviceController = new ServiceController(_serviceName);
                // Stop is called only when the service is neither stopped nor stopping.
                // WaitForStatus then waits up to 15 seconds and throws on timeout, which the catch
                // below reports.
                if ((serviceController.Status != ServiceControllerStatus.Stopped) && (serviceController.Status != ServiceControllerStatus.StopPending))
                {
                    serviceController.Stop();
                }
                serviceController.WaitForStatus(ServiceControllerStatus.Stopped, restartTimeOut);
                // After the wait above the service is Stopped, so Start is called, followed by
                // another wait of up to 15 seconds for Running.
                if ((serviceController.Status != ServiceControllerStatus.Running) && (serviceController.Status != ServiceControllerStatus.StartPending))
                {
                    serviceController.Start();
                }
                serviceController.WaitForStatus(ServiceControllerStatus.Running, restartTimeOut);
            }
            catch (Exception e)
            {
                MessageBox.Show("Failed to restart " + _serviceName + " service: " + e.Message);
            }  
        }

        /// <summary>
        /// Asks shell32 for the 32-bit system folder. The 260-character buffer matches the classic
        /// Windows path limit, and fCreate is false, so no folder is created.
        /// </summary>
        private static string GetSystemDirectory()
        {
            StringBuilder systemX86Path = new StringBuilder(260);
            SHGetSpecialFolderPath(IntPtr.Zero, systemX86Path, (int)Environment.SpecialFolder.SystemX86, false);
            return systemX86Path.ToString();
        }

        [DllImport("shell32.dll", EntryPoint = "SHGetSpecialFolderPath")]
        private static extern bool SHGetSpecialFolderPath(IntPtr hwndOwner, [Out()] StringBuilder lpszPath, int nFolder, bool fCreate);
    }
}
