/*
 * Writes timestamped log lines to one configured text file through a single shared instance, and
 * lets callers read the whole file back or clear it. Callers first pass the file to init, which
 * creates its folder if needed and appends a start line; until then info and error write nothing.
 * Each entry goes through writeLogEntry, which locks on the configured FileInfo, trims the file to
 * roughly its last 16384 bytes once it has grown past 65536, appends the line and then raises
 * Changed outside the lock. Failures while trimming or reading are printed to the console or
 * swallowed, so callers get false or empty text.
 */
using Evmetix.LogInterface;
using System;
using System.IO;
using System.Text;
using System.Linq;
using System.Reflection;

namespace CommonLogging
{
    /// <summary>
    /// Written by name inside each entry, so these member names are what appear in the file.
    /// </summary>
    public enum LogLevel { INFO = 0, ERROR =1 }

    public sealed class FileLoggerImpl : ILogger
    {
        /// <summary>
        /// Created lazily: the nested holder's static constructor runs once, on first access, and
        /// the runtime makes that one-time initialisation thread-safe.
        /// </summary>
        public static FileLoggerImpl Instance { get { return SingletoneHolder.Instance; } }

        /// <summary>
        /// Size in bytes above which the file is trimmed before the next entry is appended.
        /// </summary>
        static readonly int MAX_FILE_SIZE = 65536;
        /// <summary>
        /// Number of bytes kept from the end of the file when trimming.
        /// </summary>
        static readonly int MIN_FILE_SIZE = 16384;

        static class SingletoneHolder
        {
            public static readonly FileLoggerImpl Instance;
            
            static SingletoneHolder()
            {
                Instance = new FileLoggerImpl();
            }
        }

        /// <summary>
        /// Appends one line shaped like "[date_time]:AssemblyName: ERROR: message". Nothing is
        /// written when init has not set a file. If trimming fails, checkLogFileIsValid returns
        /// false and the entry is dropped, yet Changed is still raised.
        /// </summary>
        private void writeLogEntry(string message, LogLevel logLevel, string assemblyName)
        {
            if (_configuredFile != null)
            {
                lock (_configuredFile)
                {
                    if (checkLogFileIsValid())
                    {
                        using (StreamWriter w = _configuredFile.AppendText())
                        {
                            w.WriteLine(
                                string.Format("[{0}_{1}]:{2}: {3}: {4}", DateTime.Now.ToLocalTime().ToShortDateString(), 
                                                                        DateTime.Now.ToLocalTime().ToLongTimeString(),
                                                                        assemblyName,
                                                                        logLevel,
                                                                        message));
                            w.Flush();
                        }
                    }
                }
              
                // Raised after the lock is released, so handlers do not hold up other writers
                // while they run.
                OnChanged();
            }
        }

        /// <summary>
        /// Returns the whole file as one string, or an empty string when no file is configured, the
        /// file does not exist, or opening or reading it throws.
        /// </summary>
        private string ReadLogText()
        {            
            String logText = "";
            if (_configuredFile == null)
            {
                return logText;
            }
            else
            {
                if (_configuredFile.Exists)
                {
                    lock (_configuredFile)
                    {
                        if (_configuredFile.Exists)
                        {
                            // Refresh makes the FileInfo reload its cached state before the file
                            // is opened.
                            _configuredFile.Refresh();
                            StreamReader sr = null;
                            try  {
                                using(sr = _configuredFile.OpenText()) {                               
                                    logText = sr.ReadToEnd();
                                }
                            }
                            catch (Exception ) { }
                            finally {
                                if (sr != null) {
                                    sr.Close();
                                }
                            }
                        }
                    }
                }
            }
            return logText;
       }

        /// <summary>
        /// Returns true when the file exists and is at most MAX_FILE_SIZE bytes, or after it has
        /// been trimmed successfully. For example, a 70000-byte file exceeds 65536, so everything
        /// before its last 16384 bytes is discarded, a partial first line is skipped, and the rest
        /// is rewritten after a "Log continued at:" header.
        /// </summary>
        private bool checkLogFileIsValid()
        {
            if (_configuredFile == null)
            {
                Console.WriteLine("Logger not configured!");
                return false;
            }

            // FileInfo caches Exists and Length, so without Refresh the size would not reflect
            // entries appended since the last check.
            _configuredFile.Refresh();
            bool result =  _configuredFile.Exists;

                    
            //log file too big, read last n bytes
            if (result && _configuredFile.Length > MAX_FILE_SIZE)
            {
                result = false;

                StreamReader sr = null;
                string continuedText = null;
                StreamWriter sw = null;

                try
                {
                    using (sr = new StreamReader(_configuredFile.OpenRead()))
                    {
                        // Positions the underlying stream 16384 bytes before the end, which
                        // usually lands in the middle of a line.
                        sr.BaseStream.Seek(-1 * MIN_FILE_SIZE, SeekOrigin.End);                   
                        //skip missing line chars
                        char lastReadChar = '\0';
                        // Reads characters until one that is part of Environment.NewLine, so the
                        // partial line at the seek point is dropped.
                        do
                        {
                            lastReadChar = Convert.ToChar(sr.Read());
                        }
                        while (sr.Peek() > 0 && !Environment.NewLine.Contains(lastReadChar));
                                            
                        // With a two-character newline such as CR LF the loop stops after CR; the
                        // peeked LF is left in place and ends up directly after the header.
                        char nextChar = Convert.ToChar(sr.Peek());
                        if (nextChar > '\0' && !Environment.NewLine.Contains(nextChar))
                        {
                            sr.Read();
                        }

                        StringBuilder sb = new StringBuilder(sr.ReadToEnd());
                        // The header is inserted before the kept text with no line break of its
                        // own.
                        sb.Insert(0, string.Format("Log continued at:{0}_{1}", DateTime.Now.ToShortDateString(),
                                                           DateTime.Now.ToLongTimeString()));
                        continuedText = sb.ToString();                        
                    }
                
                    //write log continued
                    if (continuedText != null && continuedText.Length > 0)
                    {
                        // Truncate empties the existing file so only the header and kept text
                        // remain, written as UTF-8.
                        using (sw = new StreamWriter(_configuredFile.Open(FileMode.Truncate, FileAccess.Write),Encoding.UTF8))
                        {
                            sw.Write(continuedText);
                            sw.Flush();
                        }
                    }

                    // Only reached when reading and rewriting both succeeded; any exception leaves
                    // result false so the caller skips the entry.
                    result = true;
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.Message + Environment.NewLine + ex.StackTrace);
                }
                finally
                {
                    if (sr != null) { sr.Close(); }
                    if (sw != null) { sw.Close(); }
                }
            }
            return result;
        }


        /// <summary>
        /// Points the logger at logFile and appends a start line, plus a detailed-mode line when
        /// requested, then raises Changed. Returns false when the file cannot be opened or the
        /// write fails; _configuredFile is set even then, so later entries still try that file.
        /// </summary>
        public bool init(FileInfo logFile, bool detailedMode) 
        {
            _detailedMode = detailedMode;
            bool success = false;
            _configuredFile = logFile;

            TextWriter logFileWriter = getLogFileWriter();
            if (logFileWriter != null)
            {
                try
                {
                    logFileWriter.WriteLine(string.Format("Log started at:{0} ; {1}", DateTime.Now.ToShortDateString(), 
                                                       DateTime.Now.ToLongTimeString()));
                    if (_detailedMode)
                    {
                        logFileWriter.WriteLine("Detailed mode enabled!");
                    }
                    OnChanged();                
                    success = true;
                }
                catch (Exception ex) 
                {
                    Console.WriteLine(ex.Message + Environment.NewLine + ex.StackTrace);
                }
                finally 
                {
                    // Closing flushes the start lines and releases the file before any entry is
                    // written.
                    logFileWriter.Close();
                }
            }
            return success;
        }

        /// <summary>
        /// Replaces an existing file with an empty one under the same lock the writers use, and
        /// also returns true when no file existed. It does not raise Changed.
        /// </summary>
        public bool ClearLog()
        {
            lock (_configuredFile)
            {
                try
                {
                    if(_configuredFile.Exists)
                    {
                        _configuredFile.Delete();
                        _configuredFile.Create().Close();
                    }
                    return true;
                }
                catch (IOException)
                {
                    // File could not be deleted - could not access file
                    return false;
                }
                catch (Exception ) 
                {
                    return false;
                }
            }
        }

        public void error(string message)
        {
            // Get calling assemply - truncate extension - simplified name without the full path
            writeLogEntry(message, LogLevel.ERROR, Assembly.GetCallingAssembly().GetName().Name);
        }

        /// <summary>
        /// In detailed mode the exception's full ToString text, which includes its stack trace, is
        /// logged; otherwise only its Message.
        /// </summary>
        public void error(string message, Exception exception)
        {
            if (_detailedMode)
            {
                // The message is an argument, not part of the template, so braces in it are
                // written as they are.
                error(string.Format("{0}, \nException details: \n {1}", message, exception));
            }
            else
            {
                error(string.Format("{0}, Exception message: {1}", message, exception.Message));
            }
        }

        public void info(string message)
        {
            writeLogEntry(message, LogLevel.INFO, Assembly.GetCallingAssembly().GetName().Name);
        }

        public string logText()
        {
            return ReadLogText();
        }

       /// <summary>
       /// Opens the configured file for appending as UTF-8. The directory is created first because
       /// Open fails when the folder is missing, while FileMode.Append creates the file itself.
       /// Returns null on any failure after printing it to the console.
       /// </summary>
       private StreamWriter getLogFileWriter()
        {
            StreamWriter logFileWriter = null;
            try
            {             
               if(!_configuredFile.Exists)
               {
                    DirectoryInfo logDirect = new DirectoryInfo(Path.GetDirectoryName(_configuredFile.FullName));
                    if (!logDirect.Exists)
                    {
                        logDirect.Create();
                    }
               }
               logFileWriter = new StreamWriter(_configuredFile.Open(FileMode.Append, FileAccess.Write), Encoding.UTF8);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message + Environment.NewLine + ex.StackTrace);
            }
            return logFileWriter;
        }

        /// <summary>
        /// Handlers run synchronously on the thread that wrote the entry.
        /// </summary>
        private void OnChanged()
        {
            if(Changed != null)
            {
                Changed(this, new EventArgs());
            }
        }

        /// <summary>
        /// Set by init; it is both the target file and the object every lock in this class
        /// synchronises on.
        /// </summary>
        private FileInfo _configuredFile;
        /// <summary>
        /// When true, error(message, exception) logs the full exception text instead of only its
        /// message.
        /// </summary>
        private bool _detailedMode;

        /// <summary>
        /// Raised after init and after each attempted entry, so readers can refresh a view from
        /// logText.
        /// </summary>
        public event EventHandler Changed;
    }
}
