/*
 * Runs one Bluetooth synchronization as a job. The constructor chooses the tasks, and Prepare
 * creates the transaction report and announces the start. DoWork reads the pen identity from the
 * pgc data and feeds the data through each task, and Finish deduces the overall status and records
 * the report. For plain data an IS notification task runs before the supplied configuration task,
 * while encrypted data goes unparsed to the configuration task alone. One shared JobStateInfo,
 * changed by DoWork as it goes, carries state and progress to the optional visualisator.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Evmetix.LogInterface;


namespace penDirectorLogic
{
    /// <summary>
    /// encapsulates bluetooth synchronization
    /// </summary>
    public class bluetoothSynchronizatonJob : penDirectorJob
    {
        private TransactionsPenDirectorTrans _transactionReport;
        private byte[] _btData;
        private string _proposedFileName;
        private List<penDirectorTask> _btConfTasks;
        private bool _isEncrypted;
        private JobStateInfo _currentJobStateInfo;

        /// <summary>
        /// Constructs bluetooth synchronization job
        /// </summary>
        /// <param name="receivedData">this data will be written to a file</param>
        /// <param name="proposedFileName">the proposed file name which includes extension which will be used to create the pgc file</param>
        /// <param name="btConfTask">the configuration task that handles the received data</param>
        /// <param name="visualisator">receives job start and progress notifications</param>
        internal bluetoothSynchronizatonJob(byte[] receivedData, string proposedFileName, penDirectorTask btConfTask, IJobVisual visualisator)
            : base(visualisator)
        {
            // The same flag sets the task's file type, decides whether the notification task is
            // added and later decides whether the pgc is parsed.
            _isEncrypted = ((ConfigurationTask)btConfTask).Encrypted = Utils.IsEncrypted(proposedFileName);
            _btConfTasks = new List<penDirectorTask>();
            if ( !_isEncrypted )
            {
                _btConfTasks.Add(new BtNotification(_logger));
            }
            _btConfTasks.Add(btConfTask);
            _proposedFileName = proposedFileName;
            _btData = receivedData;
            _currentJobStateInfo = new JobStateInfo(JobStateEnum.DownloadingDataFromPen, "");
        }

        /// <summary>
        /// for sake of configuration
        /// </summary>
        /// <param name="logger">implementation of logger</param>
        /// <returns>false on error</returns>
        internal override bool Prepare(ILogger logger)
        {
            // The report is stored both in the base _jobTransaction and in the typed field that
            // DoWork and Finish use, so Prepare must run before DoWork or that field is null.
            _jobTransaction = _transactionReport = new TransactionsPenDirectorTrans();
            if ( _visualisator != null )
            {
                _visualisator.JobStarted("");
            }
            return base.Prepare(logger);
        }

        internal override void DoWork()
        {
            StringBuilder sb = new StringBuilder();

            bool noStrokes = false;
            PgcReader pgcReader = null;

            try
            {
                // Encrypted data is not parsed, so its PenId stays empty and noStrokes stays
                // false.
                if ( !_isEncrypted )
                {
                    pgcReader = new PgcReader(new PenDataWrapper(_btData), _logger);
                    string serialNr = pgcReader.PgcData.GetPenSerial();
                    sb.Append(serialNr);
                    string penOwner = "";
                    // A failure to read the owner is ignored and leaves the owner empty, so the
                    // pen id then holds only the serial.
                    try
                    {
                        penOwner = pgcReader.PgcData.GetPenOwner();
                    }
                    catch
                    {
                    }
                    if ( penOwner.Length > 0 )
                    {
                        // Commas become spaces, so an owner "A,B" gives a PenId of "serial - A B".
                        penOwner = penOwner.Replace(',', ' ');
                        sb.Append(" - ");
                        sb.Append(penOwner);
                    }
                    noStrokes = !pgcReader.PgcData.HasStrokes();
                }
            }
            catch ( Exception ex )
            {
                // A parse failure is logged but the tasks still run. If the reader could not be
                // built, pgcReader stays null and BluetoothPushTask.ObtainData returns null for
                // it.
                _logger.error("Failed to get pen information from pgc data", ex);
            }
            _transactionReport.Common.PenId = sb.ToString();

            // A pgc with no strokes ends the job as NODATA and no task runs.
            if ( noStrokes )
            {
                _transactionReport.Common.Status = StatusType.NODATA;
                return;
            }

            int progress = 0;
            try
            {
                _currentJobStateInfo.CurrentState = JobStateEnum.NotifyingSubscribers;
                progress = 30;

                int i = 0;
                int last = _btConfTasks.Count - 1;

                foreach ( penDirectorTask ct in _btConfTasks )
                {
                    try
                    {
                        if ( i != 00 )
                        {
                            // Progress runs from 30 to 60 across the tasks. With the notification
                            // task at i=0 and the configuration task at i=1, last is 1, so
                            // progress is 30 + 1/1*30 = 60. The first task keeps 30 and the
                            // NotifyingSubscribers state, so a one-task list never divides by
                            // last=0.
                            progress = 30 + (int)((float)i / (float)last * 30f);
                            ConfigurationTask cfgTask = ct as ConfigurationTask;
                            if ( cfgTask != null )
                            {
                                _currentJobStateInfo.StateParam = cfgTask.ConfigurationName;
                            }
                            _currentJobStateInfo.CurrentState = JobStateEnum.ProcessingConfiguration;
                        }
                        if ( _visualisator != null )
                        {
                            _visualisator.JobProgressing(progress, _currentJobStateInfo);
                        }
                        byte[] data = null;
                        // Encrypted jobs give the raw received bytes to the task, while plain jobs
                        // let each task pull its own bytes from the reader.
                        if ( _isEncrypted )
                        {
                            data = _btData;
                        }
                        else
                        {
                            data = ct.ObtainData(pgcReader);

                        }
                        // Null or empty data skips filtering and execution, but UpdateReport below
                        // still runs.
                        if ( data != null && data.Length > 0 )
                        {
                            ct.FilterData(data);
                            ct.Execute();
                            ct.Complete();
                        }
                    }
                    catch ( Exception ex )
                    {
                        _logger.error("Task execution failed", ex);
                        // A failing task marks the whole transaction FAILED, and the loop still
                        // goes on to the next task.
                        _transactionReport.Common.Status = StatusType.FAILED;
                    }
                    finally
                    {
                        // Runs after both success and failure, so every task adds its part to the
                        // report.
                        ct.UpdateReport(_transactionReport);
                    }
                    i++;
                }

                _currentJobStateInfo.CurrentState = JobStateEnum.Completing;

                if ( _visualisator != null )
                {
                    _visualisator.JobProgressing(100, _currentJobStateInfo);
                }
            }
            catch ( Exception ex )
            {
                _transactionReport.Common.Status = StatusType.FAILED;
                _logger.error("Bluetooth synch failed", ex);
            }
        }

        /// <summary>
        /// Finally report a transaction
        /// </summary>
        /// <param name="transactionLog">the transaction log</param>
        internal override void Finish(TransactionManager transactionLog)
        {
            _transactionReport.DeduceStatus();
            transactionLog.AddTransaction(_transactionReport);
        }

        /// <summary>
        /// IComparable implementation
        /// </summary>
        /// <param name="obj">the object to compare to, it is suppoesed to be of bluetoothSynchronizatonJob type</param>
        /// <returns>0 on match, -1 otherwise</returns>
        public override int CompareTo(object obj)
        {
            bluetoothSynchronizatonJob job = obj as bluetoothSynchronizatonJob;
            // Jobs match only when they hold the very same byte array instance, so equal contents
            // in different arrays still give -1.
            if ( (job == null) || (job._btData != this._btData ) )
            {
                return -1;
            }
            return 0;
        }

        internal override string GetName()
        {
            return JobRouter.RegularJobCategory;
        }
    }
}
