/*
 * Upgrades the firmware of a set of pens in parallel and records one transaction per pen. DoWork
 * starts a background thread, which keeps only the pens that implement IPenUpgradeable, clears
 * their memory and queues one thread-pool work item per pen. Each work item runs its upgrader and
 * then increments a shared finished counter under a lock on _penUpgraders. The last one sets a
 * manual-reset event that the worker thread waits on before it writes every transaction to the
 * transaction log. Per-pen progress events are averaged into one percentage, and the worker's
 * finally block raises a 100% progress event and Finished.
 */
using Evmetix.Live.PenAccess.Client;
using CommonLogging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Live.InkConverter;

using PStream = Evmetix.Live.PenAccess.Common.IPenStream;

namespace penDirectorLogic
{
    public class PAFUpgradeJob : IUpgradeJob
    {
        private Dictionary<PAFUpgradableItem, IPenUpgrader> _upgraders;
        private List<TransactionsPenUpgraderTrans> _UpgradeStatus = new List<TransactionsPenUpgraderTrans>();
        /// <summary>
        /// Holds the pens that passed PrepareUpgraders. Its count is the target for _NmbFinished
        /// and the divisor for the averaged progress, and the list itself is the lock object for
        /// the finished counter.
        /// </summary>
        private List<UpgradeInfoHolder> _penUpgraders = new List<UpgradeInfoHolder>();

        private byte[] _firmware;
        private int _skipped = 0;
        /// <summary>
        /// Cancel runs on another thread while the worker and pool threads read this flag, so it is
        /// volatile to keep the write visible to them.
        /// </summary>
        private volatile bool _CancelUpdate;
        private int _NmbFinished = 0;
        /// <summary>
        /// Starts unset. It is set once _NmbFinished reaches _penUpgraders.Count.
        /// </summary>
        private EventWaitHandle _UpgradeFinished = new EventWaitHandle(false, EventResetMode.ManualReset);
        /// <summary>
        /// Written by every DoUpgrade that succeeds, so it holds whichever pen was assigned last.
        /// This pen is what Finished receives.
        /// </summary>
        private IPen _upgradedPen;
        private Thread UpgradeThread;
        private string _newFirmware;
        private int _Progress;

        public PAFUpgradeJob(Dictionary<PAFUpgradableItem, IPenUpgrader> upgraders, byte[] firmware, string newFirmware)
        {
            _firmware = firmware;
            _upgraders = upgraders;
            _newFirmware = newFirmware;
        }

        #region IUpgradeJob Members
        
        /// <summary>
        /// Returns immediately. Because the thread is a background thread, it does not keep the
        /// process alive. If creating or starting the thread throws, Finished is raised with null
        /// straight away.
        /// </summary>
        public void DoWork()
        {
            try
            {
                UpgradeThread = new Thread(WorkThread_ForUpgrade);
                UpgradeThread.Name = "UpgradeThread";
                UpgradeThread.IsBackground = true;
                UpgradeThread.Start();
            }
            catch (Exception ex)
            {
                FileLoggerImpl.Instance.error("Failed to start upgrade thread", ex);
                if (null != Finished)
                    Finished(null);
            }
        }

        /// <summary>
        /// In this step we need to put all found pens and pens list to an other list
        /// because in the next step the displayed pen list on the PansConnect will be changed.
        /// </summary>
        private void PrepareUpgraders()
        {
            // A null pen is skipped without being counted. A pen that isn't upgradeable, or whose
            // setup throws, adds one to _skipped.
            foreach (var upg in _upgraders)
            {
                IPen pen = upg.Key.Pen;
                if (null == pen)
                    continue;
                try
                {
                    // Do not update if pen is not PAF updatable
                    if(!(pen is IPenUpgradeable))
                    {
                        FileLoggerImpl.Instance.info(String.Format("The upgrade of pen {0} was skipped because it isn't upgradeable.", pen.GetId()));
                        _skipped++;
                        continue;
                    }
                    
                    IPenUpgrader upgrader = upg.Value;
                    // The progress handler is attached before the holder is added, so
                    // upgrader_Progress can match this pen as soon as it reports.
                    upgrader.Progress += upgrader_Progress;
                    UpgradeInfoHolder info = new UpgradeInfoHolder(pen, upgrader);
                    _penUpgraders.Add(info);

                    //Clear the pen memory, as it is not being done in upgrade process
                    try
                    {
                        // A pen that supports strokes has its strokes removed. Otherwise
                        // ClearMemory is used if the pen supports maintenance. Failures here are
                        // ignored, so the pen is still upgraded.
                        IPenStrokes p = pen as IPenStrokes;
                        if (p != null)
                        {
                            p.RemoveStrokes();
                        }
                        else
                        {
                            IPenMaintenance maint = pen as IPenMaintenance;
                            if (maint != null)
                                maint.ClearMemory();
                        }
                    }
                    catch { }
                }
                catch (Exception)
                {
                    _skipped++;
                }
            }
        }

        /// <summary>
        /// Prefers the product property; with the "as string" cast, a non-string value gives null.
        /// Without that property, the pen type picks a fixed name. An unlisted type or any
        /// exception leaves "N/A".
        /// </summary>
        public static string GetPenModel(IPenProperties properties, IPen pen)
        {
            string model = "N/A";
            try
            {
                if(null != properties && properties.HasProperty(PropertyID.PNProduct))
                    model = properties.GetProperty(PropertyID.PNProduct) as string;
                else
                {
                    switch (pen.GetPenType())
                    {
                        case PenType.LivePen1:
                            model = "Live Pen 1";
                            break;
                        case PenType.LivePen2:
                            model = "Live Pen 2";
                            break;
                        case PenType.PanasonicTouch:
                            model = "Panasonic Touch Pen";
                            break;
                        case PenType.LivePen2Pro:
                            model = "Live Pen 2 Pro";
                            break;
                        case PenType.LivePen3:
                            model = "AP-701";
                            break;
                        case PenType.LivePen3Pro:
                            model = "AP-801";
                            break;
                    }
                }
            }
            catch { }
            return model;
        }

        /// <summary>
        /// This method is run in a thread and it starts the upgrade process
        /// </summary>
        private void WorkThread_ForUpgrade()
        {
            // The counters are reset at the start of each run, so the finished count compares only
            // against this run's completions.
            _skipped = 0;
            _NmbFinished = 0;

            try
            {
                PrepareUpgraders();

                //If the user has stopped the upgrade process.
                if (_CancelUpdate)
                    return;
                
                // Returning here, like the cancel check above, still runs the finally block, so
                // listeners receive 100% progress and Finished even when no pen is upgraded.
                if(_penUpgraders.Count == 0)
                    return;

                // The event is manual-reset, so it is reset before queuing; otherwise a signal
                // left over from an earlier run would end the wait at once.
                _UpgradeFinished.Reset();
                bool someUpgradings = false;
                //Add the upgrade jobs to thread pool
                foreach (var holder in _penUpgraders)
                {
                    // The try/finally adds the transaction to _UpgradeStatus even if reading the
                    // pen details throws partway, so every prepared pen gets an entry.
                    TransactionsPenUpgraderTrans transaction = new TransactionsPenUpgraderTrans();
                    try
                    {
                        transaction.PenModel = GetPenModel(holder.Pen.PenProperties, holder.Pen);
                        transaction.Common.PenId = Utils.GetPenIdPlusPenOwner(holder.Pen);
                        transaction.Common.Connection = Utils.GetPenConnectionType(holder.Pen);
                        transaction.Common.Status = StatusType.NA;
                        transaction.AfterVersion = _newFirmware;
                        try
                        {
                            // If the current version can't be read, BeforeVersion is recorded as
                            // "N/A".
                            transaction.BeforeVersion = holder.Pen.GetFirmareVersion();
                        }
                        catch { transaction.BeforeVersion = "N/A"; }
                    }
                    finally
                    {
                        _UpgradeStatus.Add(transaction);
                    }

                    try
                    {
                        // DoUpgrade is static and takes one object, so the job, holder and
                        // transaction travel in an array whose order must match the unpacking in
                        // DoUpgrade.
                        ThreadPool.QueueUserWorkItem(DoUpgrade, new object[] { this, holder, transaction });
                        someUpgradings = true;
                    }
                    catch (Exception ex)
                    {
                        // If queuing fails, this pen is counted as finished here so that the wait
                        // below can still end. It is marked CANCELED if Cancel was already
                        // requested, otherwise FAILED.
                        transaction.Common.Status = _CancelUpdate ? StatusType.CANCELED : StatusType.FAILED;
                        lock (_penUpgraders)
                        {
                            _NmbFinished++;
                            if (_NmbFinished >= _penUpgraders.Count)
                                _UpgradeFinished.Set();
                        }
                        FileLoggerImpl.Instance.error("Failed to upgrade pen.", ex);
                    }
                }

                // Wait until all upgrades are ready.
                if (someUpgradings)
                    _UpgradeFinished.WaitOne();

                //Save transaction logs
                foreach (TransactionsPenUpgraderTrans logtrans in _UpgradeStatus)
                    JobRouter.Instance.TransactionLog.AddTransaction(logtrans);

                FileLoggerImpl.Instance.info(String.Format("The upgrade is finished."));
                return;
            }
            catch { return; }
            finally
            {
                // These events fire after a normal finish, an early return or a swallowed
                // exception alike.
                if(null != ProgressChanged)
                    ProgressChanged(100);
                
                if (null != Finished)
                    Finished(_upgradedPen);
            }
        }

        /// <summary>
        /// This performs upgrade on one pen.
        /// </summary>
        /// <param name="o"></param>
        private static void DoUpgrade(object o)
        {
            // Unpacks the array in the order WorkThread_ForUpgrade built it: job, holder,
            // transaction.
            object[] param = o as object[];
            PAFUpgradeJob This = param[0] as PAFUpgradeJob;
            IPenUpgrader upgrader = (param[1] as UpgradeInfoHolder).Upgrader;
            TransactionsPenUpgraderTrans transaction = param[2] as TransactionsPenUpgraderTrans;
            try
            {
                IPen newPen = This._upgradedPen = upgrader.Upgrade(false);
                // When the id recorded before the upgrade equals this fixed string, the id and
                // model are read again from the pen returned by the upgrade.
                if(transaction.Common.PenId == "AAA-AAA-AAA-AA")
                {
                    try { transaction.Common.PenId = newPen.GetId();}
                    catch { /* nothing to do here */}
                    transaction.PenModel = GetPenModel(newPen.PenProperties, newPen);
                }
                FileLoggerImpl.Instance.info(String.Format("The pen {0} was successfully upgraded.", transaction.Common.PenId));
                transaction.Common.Status = StatusType.SUCCESS;
                
                string afterVersion = This._newFirmware;
                try
                {
                    // For this pen type, the version is read back from the pen and the expected
                    // version is appended. For example, a reported "2.1" with _newFirmware "3.0"
                    // gives "2.1 (3.0) ".
                    if (newPen.GetPenType() == PenType.LivePen1)
                        afterVersion = newPen.GetFirmareVersion() + " (" + This._newFirmware + ") ";
                }
                catch { }

                transaction.AfterVersion = afterVersion;
                return;
            }
            catch(Exception e)
            {
                // Any failure after Cancel is reported as CANCELED rather than FAILED.
                transaction.Common.Status = This._CancelUpdate ? StatusType.CANCELED : StatusType.FAILED;
                FileLoggerImpl.Instance.error("Failed to upgrade pen.", e);
                return;
            }
            finally
            {
                // The count is taken in finally, so success and failure both count. The lock keeps
                // concurrent pool threads from losing increments, and whichever item reaches the
                // total releases the waiting worker.
                lock (This._penUpgraders)
                {
                    This._NmbFinished++;
                    if (This._NmbFinished >= This._penUpgraders.Count)
                        This._UpgradeFinished.Set();
                }
            }
        }

        /// <summary>
        /// The function calculates the total progress by considering the progress,
        /// of all pens
        /// </summary>
        /// <returns>It returns the total progress.</returns>
        private int CalculateProgress()
        {
            // Integer average over all prepared pens. For example, three pens at 100, 50 and 0
            // give 150 / 3 = 50.
            int progress = 0;
            foreach (UpgradeInfoHolder holder in _penUpgraders)
                progress += holder.Progress;

            if (_penUpgraders.Count > 0)
                progress /= _penUpgraders.Count;

            return progress;
        }

        private void upgrader_Progress(IPen pen, int percentage)
        {
            int progress = percentage;
            
            // With a single pen, the raw percentage is reported directly. With several pens, a
            // null pen is ignored, and a value outside 0 to 100 is not stored but still triggers a
            // recomputed average.
            if(_penUpgraders.Count > 1)
            {
                if (null == pen)
                    return;
                
                if (percentage >= 0 && percentage <= 100)
                {
                    foreach (UpgradeInfoHolder holder in _penUpgraders)
                    {
                        if (holder.Pen == pen)
                        {
                            holder.Progress = percentage;
                            break;
                        }
                    }
                }
                progress = CalculateProgress();
            }
            
            // The event fires only when the value changes; _Progress holds the last value
            // reported.
            if (null != ProgressChanged && _Progress != progress)
            {
                _Progress = progress;
                ProgressChanged(progress);
            }
        }

        public void Cancel()
        {
            // The flag is set before aborting so that failures caused by the aborts are recorded
            // as CANCELED. Upgraders that aren't abortable keep running.
            _CancelUpdate = true;

            foreach (var upg in _upgraders)
            {
                IPenUpgraderAbortable abortable = upg.Value as IPenUpgraderAbortable;
                if(null != abortable)
                    abortable.Abort();
            }
        }

        public int Skipped { get { return _skipped;} }

        public List<TransactionsPenUpgraderTrans> UpgradeStatus { get { return _UpgradeStatus;} }

        public event JobFinishedDelegate Finished;
        public event JobProgressDelegate ProgressChanged;
        #endregion

    }
}
