/*
 * Keeps an append-only log of transactions as XML files in a configured folder, starting a new
 * numbered file once the current one holds the configured maximum. Each AddTransaction reads the
 * whole current file through TransactionsObject, appends one item with the next id, rewrites the
 * file and raises TransactionAdded. File names carry the machine name and a ten-digit zero-padded
 * number, so name order equals number order; GetLastLogNumber, startNewLog, RemoveExtraLogFiles
 * and GetMaxTransactionsMerged all rely on that. _latestTrnsId is refreshed on every read of
 * TransactionsObject, and the single XmlSerializer doubles as the lock object.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Xml.Serialization;
using Evmetix.LogInterface;
using MelnoRel;
using System.Collections;
using System.Text.RegularExpressions;
using System.Linq;

namespace penDirectorLogic
{
    public class TransactionManager
    {

        /// <summary>
        /// Carries the transaction that was just appended and stored, passed to TransactionAdded
        /// handlers.
        /// </summary>
        public class TransactionEventArgs : EventArgs
        {
            private TransactionEventArgs()
            {
            }
            public TransactionEventArgs(ITransaction transaction) : this()
            {
                Transaction = transaction;
            }
            public ITransaction Transaction { get; set; }

        }
        #region Consts
        /// <summary>
        /// After a rollover, files beyond this count are deleted starting from the lowest numbers.
        /// </summary>
        protected const int MAX_LOG_FILES_COUNT           = 20;
        public static readonly string TRANSACTION_LOG_NAME          = "penDirector_translog";
        public static readonly string TRANSACTION_LOG_EXT          = "xml";
        public static readonly string TRANSACTION_LOG_FILE_LOCATION = "LogFileLocation";
        public static readonly string TRANSACTION_LOG_FILE_SIZE = "LogFileSize";
        /// <summary>
        /// Captures the digits directly before ".xml" at the end of a name; for
        /// penDirector_translog_HOST_0000000003.xml the logNum group is "0000000003".
        /// </summary>
        protected static readonly string TRANSACTION_LOG_FILE_NUMBER_REGEX = @"(?<logNum>\d*)(\." + TRANSACTION_LOG_EXT + ")$";
        #endregion
        /// <summary>
        /// file that stores all transaction log info
        /// </summary>
        private FileInfo _transactionLogFile;
        /// <summary>
        /// class that has all properties listed above
        /// </summary>
        private PropertyProvider _properties;
        /// <summary>
        /// Log file will contain no more then _maxTrnsNmbr transactions
        /// </summary>
        private readonly int _maxTrnsNmbr;
        /// <summary>
        /// path  to log file
        /// </summary>
        private readonly string _logFileLocation;
        /// <summary>
        /// serializer that treats xml converting for transactions log object
        /// </summary>
        private XmlSerializer _serializer;
        /// <summary>
        /// True until the first successful add, so the log path is announced only once per
        /// instance.
        /// </summary>
        private Boolean _firstRunNotify;
        /// <summary>
        /// Id of the last item in the current file, updated whenever TransactionsObject reads the
        /// file and reset to 0 by ClearAllTransactionLogs.
        /// </summary>
        private int _latestTrnsId;

        public event EventHandler<TransactionEventArgs> TransactionAdded;


        #region Constructors
        /// <summary>
        /// Reads the per-file limit and the folder from the shared settings; a negative limit or
        /// empty folder aborts construction. The current file is the one with the highest number on
        /// disk, or number 0 when none exist yet.
        /// </summary>
        public TransactionManager()
        {
            _properties = penDirectorSettings.Instance;
            _serializer = new XmlSerializer(typeof(Transactions));
            
            int logFileSize = -1;
            // The unbox cast throws unless the provider returns a boxed int for this key.
            logFileSize = (int)_properties.GetProperty(TRANSACTION_LOG_FILE_SIZE);
         
            string path = (string)_properties.GetProperty(TRANSACTION_LOG_FILE_LOCATION);
            if (_properties == null ||
                logFileSize < 0 ||
                String.IsNullOrEmpty(path))
            {
                throw new Exception("Could not get properties");
            }
            _maxTrnsNmbr     = logFileSize;
            _logFileLocation = path;
            _transactionLogFile = new FileInfo(FormatTrnsLogFullPathName(GetLastLogNumber()));
            _firstRunNotify = true;
        }
        #endregion

        #region Props

        public string TransactionLogPath
        {
            get { return _transactionLogFile.DirectoryName; }
            // Any assignment from a derived class throws; the value always follows the current log
            // file.
            protected set { throw new InvalidDataException("Property readonly"); }
        }

        #endregion
        #region Public methods

        /// <summary>
        /// Holds the serializer lock across the whole read-append-write cycle so concurrent adds in
        /// this process cannot interleave. The new id is one past _latestTrnsId as just refreshed
        /// by TransactionsObject, so ids keep counting across a rollover: with limit 2000 and a
        /// full file ending at id 2000, the read switches to a fresh empty file and the new entry
        /// gets id 2001.
        /// </summary>
        public void AddTransaction(ITransaction transaction)
        {
            lock (_serializer)
            {
                Transactions om = TransactionsObject;
                if (om != null)
                {
                    if (_firstRunNotify)
                    {
                        info("Logging transactions to:" + _transactionLogFile.FullName);
                        _firstRunNotify = false;
                    }
                    //add transaction         
                    int srcLength = om.Items.Length;
                    // The item array is rebuilt one slot longer on each add; the new transaction
                    // goes into the last slot.
                    object[] newTrsnsSet = new object[srcLength + 1];
                    Array.Copy(om.Items, newTrsnsSet, srcLength);
                    
                    transaction.id = _latestTrnsId + 1;
                    transaction.idSpecified = true;
                    newTrsnsSet[srcLength] = transaction;

                    //timestamp
                    if (transaction.Common != null)
                    {
                        // Local time, set only when the Common part is present.
                        transaction.Common.TimeStamp = DateTime.Now;
                    }

                    om.Items = newTrsnsSet;
                    storeTransactionsObject(om);
                    // Raised after storing and while the lock is still held, so handlers run
                    // inside the lock.
                    if (TransactionAdded != null)
                    {
                        TransactionAdded(this, new TransactionEventArgs(transaction));
                    }
                }
                else
                {
                    // Reached when the current file exists but could not be deserialized; nothing
                    // is written in that case.
                    error("Transactions object could not be contructed. See previous errors in log.");
                }
            }
        }
        #endregion

        /// <summary>
        /// Reads the current file and, once it already holds _maxTrnsNmbr items, switches to a new
        /// file and returns an empty set. If that switch fails, the full set is returned and the
        /// next add goes into the old file. A missing or zero-length file is created and yields an
        /// empty set; an unreadable file yields null.
        /// </summary>
        public Transactions TransactionsObject
        {
            get
            {
                Transactions om = null;
                _transactionLogFile.Refresh();
                if (_transactionLogFile.Exists && _transactionLogFile.Length > 0)
                {
                    //read saved object
                    om = ReadTransactionsFromFile(_transactionLogFile);
                    if (om != null && om.Items != null)
                    {
                        // Last item's id, or 0 for an empty file, so the next add continues the
                        // sequence.
                        _latestTrnsId = om.Items.Length > 0 ? ((ITransaction)om.Items[om.Items.Length - 1]).id : 0;
                        // check if we should proceed with new transaction log
                        if (om.Items.Length >= _maxTrnsNmbr)
                        {
                            if (startNewLog())
                            {
                                om = initTrnsObject();
                            }
                        }
                    }
                }
                else
                {
                    // Creates a zero-length file, so reads keep taking this branch until the first
                    // store writes XML into it.
                    _transactionLogFile.Create().Close();
                    om = initTrnsObject();
                }

                return om;
            }
            private set { }
        }

        /// <summary>
        /// Looks only at the current file, not at older numbered files.
        /// </summary>
        public Boolean IsEmpty()
        {
            _transactionLogFile.Refresh();
            return (!_transactionLogFile.Exists || !(_transactionLogFile.Length > 0));
        }

        /// <summary>
        /// Returns the newest _maxTrnsNmbr items across files in oldest-to-newest order, in an
        /// array of exactly _maxTrnsNmbr slots whose unfilled tail stays null. Example with limit
        /// 5, file 1 holding 3 items and file 2 holding 4: file 2 pushes all 4, leaving 1 needed;
        /// file 1 pushes only its last item; popping then places that item first, followed by the
        /// four from file 2.
        /// </summary>
        public Transactions GetMaxTransactionsMerged()
        {
            Transactions returnedOm = new Transactions();
            returnedOm.Items = new object[_maxTrnsNmbr];

            lock (_serializer)
            {
                Transactions om = null;
                long lastLogNumber = GetLastLogNumber();

                FileInfo file = null;

                int remainingMessages = _maxTrnsNmbr;
                // Files are visited newest first, so a stack puts the chunks back in oldest-first
                // order when popped.
                Stack<object[]> messageStacks = new Stack<object[]>(2);

                do
                {
                    file = new FileInfo(FormatTrnsLogFullPathName(lastLogNumber));

                    // Missing or empty numbers are skipped; resetting om at the end of each pass
                    // keeps a gap from reusing the previous file's items.
                    if (file.Exists && file.Length > 0)
                    {
                        om = ReadTransactionsFromFile(file);
                    }

                    if (om != null && om.Items != null &&
                       om.Items.Length > 0)
                    {
                        // When a file holds exactly as many items as are still needed, the else
                        // branch copies the whole array anyway.
                        if (remainingMessages > om.Items.Length)
                        {
                            messageStacks.Push(om.Items);
                        }
                        else
                        {
                            object[] newArray = new object[remainingMessages];
                            Array.Copy(om.Items, om.Items.Length - remainingMessages,
                                newArray, 0, remainingMessages);
                            messageStacks.Push(newArray);
                        }

                        remainingMessages -= om.Items.Length;
                    }

                    om = null;
                    lastLogNumber--;
                } while (lastLogNumber >= 0 && remainingMessages > 0);

                int pos = 0;
                while (messageStacks.Count > 0)
                {
                    object[] curMsgArray = messageStacks.Pop();
                    // Caps the copy at the slots still free in the result, taking the tail of the
                    // chunk when it must be cut.
                    int copyLength = _maxTrnsNmbr - pos > curMsgArray.Length ? curMsgArray.Length : _maxTrnsNmbr - pos;
                    Array.Copy(
                        curMsgArray,
                        copyLength == curMsgArray.Length ? 0 : curMsgArray.Length - copyLength,
                        returnedOm.Items,
                        pos,
                        copyLength
                        );
                    pos += curMsgArray.Length;
                }
            }
            return returnedOm;
        }

        /// <summary>
        /// Retrieves transaction object stored in xml serialized file
        /// </summary>
        /// <param name="file">FileInfo containter with path to xml serialized transaction object to retrieve</param>
        /// <returns> Transactions object. Empty one in case of error</returns>
        private Transactions ReadTransactionsFromFile(FileInfo file)
        {
            // Returns null when opening or deserializing fails; a document whose root holds no
            // items comes back with an empty Items array instead of null.
            Transactions om = null;
            Stream stream = null;
            try
            {
                stream = file.OpenRead();
                // Monitor locks are re-entrant, so taking this lock again when called from inside
                // AddTransaction does not block.
                lock (_serializer)
                {
                    om = (Transactions)_serializer.Deserialize(stream);
                    if (om.Items == null)
                    {
                        om.Items = new object[0];
                    }
                }
            }
            catch (Exception e)
            {
                error("Could not get transaction object from transaction log file:", e);
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }

            return om;
        }

        /// <summary>
        /// closes file, opens new 
        /// </summary>
        private Boolean startNewLog()
        {
            // Moves _transactionLogFile to the number after the highest on disk, creates it empty
            // and then prunes old files. Returns false, leaving the current file in place, when
            // the highest number reads as -1 or when any step throws.
            Boolean started = false;
            try
            {
                long number = GetLastLogNumber();
                if (number >= 0)
                {
                    FileInfo fNew = new FileInfo(FormatTrnsLogFullPathName(++number));
                    if (_transactionLogFile.FullName.Equals(fNew.FullName))
                    {
                        // Thrown into the catch below, so a name clash makes the method return
                        // false.
                        throw new Exception("Old transaction log file name matches the new one. File names must be distorted.");
                    }
                    _transactionLogFile = fNew;
                    info("new transaction log started at:" + _transactionLogFile.FullName);
                    if (!_transactionLogFile.Exists)
                    {
                        _transactionLogFile.Create().Close();
                    }
                    started = true;
                    // Pruning runs after the new file exists, so the new file counts toward the
                    // limit and the lowest numbers go first.
                    RemoveExtraLogFiles(MAX_LOG_FILES_COUNT);
                }
                else
                {
                    info("New Transaction log has not been started due to last log number was less then 0.");
                }
            }
            catch (Exception e)
            {
                Log.error("Could not create new transaction log:", e);
            }
            // True only when the new log file is in place.
            return started;
        }

        /// <summary>
        /// updates transaction object stored in trns. log file
        /// </summary>
        /// <param name="om">Transactions object to store</param>
        private void storeTransactionsObject(Transactions om)
        {
            // Rewrites the whole file each time; Truncate empties an existing file before
            // serializing, so no old XML is left after the new, shorter or longer, document.
            // Errors are logged, not thrown, so the caller still raises TransactionAdded.
            Stream str = null;
            try
            {
                _transactionLogFile.Refresh();
                if (_transactionLogFile.Exists)
                {
                    str = _transactionLogFile.Open(FileMode.Truncate, FileAccess.Write);
                }
                else
                {
                    str = _transactionLogFile.Create();
                }

                _serializer.Serialize(str, om);
            }
            catch (Exception e)
            {
                error("Could not store transaction log object to xml:", e);
            }
            finally
            {
                if (str != null)
                {
                    str.Close();
                }
            }
        }

        /// <summary>
        /// Returns 0 when there are no files or the folder was just created, the number of the
        /// name-sorted last file otherwise, and -1 when that file name yields no number.
        /// </summary>
        private long GetLastLogNumber()
        {
            FileInfo[] logFiles = GetLogFilesSorted();

            // there are no log files present
            long lastNumber = 0;

            // zero is right now valid number of log file so we can not use it here as a default value for error case
            if (logFiles != null && logFiles.Length > 0)
            {
                lastNumber = -1;
                // The last element after sorting carries the highest number because every number
                // is padded to the same width.
                Match match = Regex.Match(logFiles[logFiles.Length - 1].Name, TRANSACTION_LOG_FILE_NUMBER_REGEX);
                if (match != null && match.Success &&
                    match.Groups["logNum"] != null &&
                    match.Groups["logNum"].Captures.Count == 1
                   )
                {
                    try
                    {
                        lastNumber = long.Parse(match.Groups["logNum"].Captures[0].Value);
                    }
                    catch (Exception e)
                    {
                        error("Could not parse transaction log number from file name:", e);
                    }
                }
            }

            return lastNumber;
        }


        /// <summary>
        /// Deletes from the start of the name-sorted array, the lowest numbers; with 21 files and a
        /// maximum of 20, only the first is removed. A failed delete is logged and still counted,
        /// so at most the excess number of attempts are made.
        /// </summary>
        protected void RemoveExtraLogFiles(int maxFilesNumber)
        {
            FileInfo[] logFiles = GetLogFilesSorted();
            if (logFiles != null && logFiles.Length > maxFilesNumber)
            {
                int filesToDelete = logFiles.Length - maxFilesNumber;
                int index = 0;
                while (filesToDelete > 0)
                {
                    if (logFiles[index] != null && logFiles[index].Exists)
                    {
                        try
                        {
                            logFiles[index].Delete();
                        }
                        catch (Exception e)
                        {
                            error("failed to remove extra log files: ", e);
                        }
                    }
                    filesToDelete--;
                    index++;
                }
            }
        }

        /// <summary>
        /// Returns null when the folder had to be created or when listing it throws; otherwise the
        /// files for this machine sorted by name.
        /// </summary>
        private FileInfo[] GetLogFilesSorted()
        {
            DirectoryInfo di = new DirectoryInfo(_logFileLocation);
            FileInfo[] logFiles = null;
            try
            {
                if (!di.Exists)
                {
                    di.Create();
                    return null;
                }
                logFiles = di.GetFiles(FormatTrnsLogMaskFileName("*"));
                // Name order equals number order because all names share one prefix and the number
                // is padded to ten digits.
                Array.Sort<FileInfo>(logFiles, delegate(FileInfo info1, FileInfo info2) { return info1.Name.CompareTo(info2.Name); });
            }
            catch (Exception e)
            {
                error("Could not get last transaction log number. ", e);
            }
            return logFiles;
        }

        protected string FormatTrnsLogFullPathName(long number)
        {
            return _logFileLocation + Path.DirectorySeparatorChar + FormatTrnsLogFileName(number);
        }

        protected string FormatTrnsLogFileName(long number)
        {
            // D10 pads to ten digits, so 3 becomes "0000000003".
            string fileNumber = number.ToString("D10");
            return FormatTrnsLogMaskFileName(fileNumber);
        }

        private string FormatTrnsLogMaskFileName(string mask)
        {
            // With "*" as mask this builds the search pattern matching every number for this
            // machine name only.
            return TRANSACTION_LOG_NAME + "_" + Environment.MachineName + "_" + mask + "." + TRANSACTION_LOG_EXT;
        }

        private Transactions initTrnsObject()
        {
            Transactions om = new Transactions();                    
            om.Items = new object [0];
            return om;
        }
        #region Log
        /// <summary>
        /// Public setter with protected getter; every logging helper below does nothing while it is
        /// null.
        /// </summary>
        public ILogger Log
        {
            protected get;

            set;
        }
        private void info(string message)
        {
            if (Log != null)
            {
                Log.info(message);
            }
        }
        private void error(string message)
        {
            if (Log != null)
            {
                Log.error(message);
            }
        }
        private void error(string message, Exception exc)
        {
            if (Log != null)
            {
                Log.error(message, exc);
            }
        }
        #endregion

        #region Utils

        /// <summary>
        /// Deletes every log file for this machine and returns false if any could not be removed.
        /// Each file gets up to six tries, and a file that no longer exists at the first check is
        /// also reported as not deleted, with an empty message.
        /// </summary>
        public Boolean ClearAllTransactionLogs()
        {
            DirectoryInfo di = new DirectoryInfo(_logFileLocation);
            FileInfo[] files = di.GetFiles(FormatTrnsLogMaskFileName("*"));
            Boolean allFilesDeleted = true;
            for (int i = 0; i < files.Length; i++)
            {
                FileInfo file = files[i];
                bool deleted = false;
                short ntry = 5;
                string exceptionMessage = string.Empty;
                // ntry is tested before decrementing, so the loop runs for the values 5 down to 0,
                // which is six tries.
                while (!deleted && ntry-- >= 0)
                {
                    file.Refresh();
                    try
                    {
                        if (file.Exists)
                        {
                            file.Delete();
                            deleted = true;
                        }

                    }
                    catch (Exception exc)
                    {
                        exceptionMessage = exc.Message;
                    }
                }
                if (!deleted)
                {
                    allFilesDeleted = false;
                    error("Cannot delete log file:" + exceptionMessage);
                }
            }
            // The current file name is kept, so the next add recreates that file and restarts ids
            // at 1.
            _latestTrnsId = 0;
            return allFilesDeleted;
        }


        #endregion
    }
}
