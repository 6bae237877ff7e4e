using System;
using System.Threading;

using Evmetix.LogInterface;

namespace penDirectorLogic
{
  /// <summary>
  /// Job processor that processes all jobs in async mode one by one.
  /// </summary>
  internal class JobProcessor
  {
    private JobQueue _jobQueue;
    private Thread _jobThread;
    private EventWaitHandle _newJobWH;
    private EventWaitHandle _exitJobWH;
    private ILogger _logger;
    private TransactionManager _transactionLog;
    private string _name;
    private System.Threading.ThreadPriority _threadPriority = ThreadPriority.Normal;

    /// <summary>
    /// Creates a job processor with its own background thread.
    /// </summary>
    internal JobProcessor(TransactionManager transManager, string name, ThreadPriority priority)
    {
      _name = name;
      // The thread is started only in StartJobProcessor, and a Thread can be started once, so call
      // that method once.
      _jobThread = new Thread(JobProcessorThread);
      // Used to name the thread in logging.
      _jobThread.Name = "JobProcessor";
      // A background thread does not keep the process alive at exit.
      _jobThread.IsBackground = true;
      _jobQueue = new JobQueue();
      _jobQueue.NewJobEvent += new NewJob(NewJobHandler);
      // AutoReset lets several enqueues collapse into one wake-up. The inner loop drains the whole
      // queue, so no job is skipped.
      _newJobWH = new EventWaitHandle(false, EventResetMode.AutoReset);
      _exitJobWH = new EventWaitHandle(false, EventResetMode.AutoReset);
      _transactionLog = transManager;
      _threadPriority = priority;
    }

    /// <summary>
    /// The job processor will start processing in async mode.
    /// </summary>
    internal void StartJobProcessor(ILogger logger)
    {
      _logger = logger;
      if (_transactionLog != null)
      {
        _transactionLog.Log = logger;
      }
      else if (logger != null)
      {
        logger.info("Transaction inited without transaction log. Logging and storing transcation to transaction log/view might not happen. Please check transaction logging settings.");
      }
      _jobThread.Priority = _threadPriority;
      _jobThread.Start();
    }
    
    public string Name
    {
      get
      {
        return _name;
      }
    }

    private void JobProcessorThread()
    {
      // Main processing thread.
      while (true)
      {
        // Wait for a new job or the exit event
        int ix = WaitHandle.WaitAny(new WaitHandle[] { _newJobWH, _exitJobWH });
        // Index 1 is the exit handle. Exit is seen only between drains, so a drain in progress
        // empties the queue first.
        if (ix == 1)
        {
          // Exit event signalled, so return
          return;
        }

        penDirectorJob job = null;
        while ((job=_jobQueue.GetJobToProcess() )!=null)
        {
          try
          {
            // Start Job
            if(job.Prepare(_logger)) // Prepare Job, and if OK, do work in the job.
            {
              job.DoWork();
            }
          }
          catch (Exception e)
          {
            if (_logger != null)
            {
              _logger.error(string.Format("Failed to execute job {0}", job.GetType().ToString()), e);
            }
          }
          finally
          {
            try
            {
              job.Finish(_transactionLog);
            }
            catch (Exception e)
            {
              if (_logger != null)
              {
                _logger.error("Exception during job finishing", e);
              }
            }
            // Forces a full collection after every job.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // Signalled after Finish, even when the job failed, so a waiting caller reads the
            // final report.
            job._jobThreadEvent.Set();
          }
        }
      }
    }

    /// <summary>
    /// This function is triggered when new job is enqueued
    /// </summary>
    private void NewJobHandler()
    {
      _newJobWH.Set();
    }
    /// <summary>
    /// Enqueues the job and processes it asynchronously, without waiting for
    /// its completion.
    /// </summary>
    /// <param name="job">Job to process</param>
    public void EnqueueJob(penDirectorJob job)
    {
      _jobQueue.EnqueueJob(job);
    }

    /// <summary>
    /// Blocks the caller until this job has been processed, or dropped unprocessed as a duplicate
    /// of a waiting job or by CancelJobs. Calling it from the processor thread
    /// would never return.
    /// </summary>
    public ITransaction EnqueueJobAndWait(penDirectorJob job)
    {
      _jobQueue.EnqueueJob(job);
      job._jobThreadEvent.WaitOne();
      return job.GetReport();
    }

    internal void StopProcessing()
    {
      // Jobs still queued when the thread exits are not processed.
      _exitJobWH.Set();
    }

    /// <summary>
    /// Removes all jobs waiting in jobs queue
    /// </summary>
    /// <returns></returns>
    internal int CancelJobs()
    {
      // The job already running is not affected.
      return _jobQueue.ClearQueue();
    }
  }
}
