/*
 * Runs one interactive pen's dropped data through a list of tasks and records the outcome as a
 * transaction. Prepare must run first, because it creates the report that DoWork fills and Finish
 * resolves and hands to the transaction log. Prepare and Finish also notify the visualiser when
 * one was given. One PgcReader is shared by all tasks in turn.
 */
using System;
using System.Collections.Generic;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    public class InteractiveStrokesJob : penDirectorJob
    {

        private List<penDirectorTask> _tasks;
        private InteractivePgc _interactivePGC;
        private TransactionsPenDirectorTrans _transactionReport;
        private string _penSerial;

        internal InteractiveStrokesJob(IJobVisual visualisator, Evmetix.LogInterface.ILogger logger, InteractivePgc interactivePGC, List<penDirectorTask> tasks)
            : base(visualisator)
        {
            _logger = logger;
            _tasks = tasks;
            _interactivePGC = interactivePGC;
            _penSerial = _interactivePGC.PGC.PenSerial;
            // A notification task is appended to the caller's own list, so that list grows and
            // this task runs after all supplied tasks.
            _tasks.Add(new ISNotificationTask(_logger));
        }

        internal override bool Prepare(Evmetix.LogInterface.ILogger logger)
        {
            _transactionReport = new TransactionsPenDirectorTrans();
            if (_visualisator != null)
            {
                _visualisator.JobStarted(_penSerial);
            }
            return true;
        }

        internal override void DoWork()
        {
            // The tasks read from this reader in list order, and whatever it holds after all of
            // them have run is written back as the dropped data.
            PgcReader reader = new PgcReader(_interactivePGC.DroppedData, _logger);
            try
            {
                _transactionReport.Common.PenId = _interactivePGC.PenSerial;
                foreach (penDirectorTask task in _tasks)
                {
                    // A task updates the report only if it obtained non-empty data, even when
                    // filtering or execution then threw.
                    bool taskReceivedData = false;
                    try
                    {
                        byte[] data = task.ObtainData(reader);
                        if (data != null && data.Length > 0)
                        {
                            taskReceivedData = true;
                            if (task.FilterData(data))
                            {
                                task.Execute();
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        _logger.error("Task execution failed", e);
                        _transactionReport.Common.Status = StatusType.FAILED;
                    }
                    finally
                    {
                        if (taskReceivedData)
                        {
                            task.UpdateReport(_transactionReport);
                        }
                    }
                }
                // Complete runs only after every task has had its turn, and an exception here
                // skips the write-back of dropped data.
                foreach (penDirectorTask task in _tasks)
                {
                    task.Complete();
                }
                _interactivePGC.DroppedData = reader.PgcData;

            }
            catch (Exception e)
            {
                _transactionReport.Common.Status = StatusType.FAILED;
                _logger.error("Failed to repost file", e);

            }
        }

        internal override void Finish(TransactionManager transactionLog)
        {
            _transactionReport.DeduceStatus();
            transactionLog.AddTransaction(_transactionReport);
            if (_visualisator != null)
            {
                _visualisator.JobCompleted(_transactionReport);
            }
        }

        public override int CompareTo(object obj)
        {
            InteractiveStrokesJob job = obj as InteractiveStrokesJob;
            // Jobs compare equal only when they share the same InteractivePgc instance; null or
            // any other job type gives -1.
            if (job == null || job._interactivePGC != this._interactivePGC)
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
