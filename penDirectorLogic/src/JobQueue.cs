using System;
using System.Collections.Generic;
using System.Linq;

namespace penDirectorLogic
{
  /// <summary>
  /// Queue class to enqueue jobs. Processor will dequeue and process jobs one by one.
  /// </summary>
  internal class JobQueue
  {
    /// <summary>
    /// Queue of jobs. New job is added to end of queue and
    /// processed jobs are dequeued from the beggining of the queue.
    /// </summary>
    private List<penDirectorJob> _jobsList; //list was chosen to enable simple compare based job enqueue

    /// <summary>
    /// Constructor
    /// </summary>
    public JobQueue()
    {
      _jobsList = new List<penDirectorJob>();
    }

    /// <summary>
    /// Enqueues new job for processing and signals that there is a job to process.
    /// </summary>
    /// <param name="job">Job to enqueue</param>
    public void EnqueueJob(penDirectorJob job)
    {
      bool enqueued = false;
      lock (_jobsList)
      {
        // The duplicate check covers waiting jobs only. A running job was already removed, so an
        // equal job can be queued again.
        foreach (penDirectorJob j in _jobsList)
        {
          //if the queue of the jobs contains an equal job, we don't add a new job
          if (j.CompareTo(job) == 0)
          {
            enqueued = true;
            break;
          }
        }
        if (!enqueued)
        {
          _jobsList.Add(job);
          _jobsList.Count();
        }
        else
        {
          // The dropped job is never processed, so a caller waiting on it is released here.
          job._jobThreadEvent.Set();
        }

      }      
      //Signal the processor that there is a job to process
      if (NewJobEvent != null)
      {
        NewJobEvent();
      }
    }

    /// <summary>
    /// Gets a job from queue to process
    /// If queue is empty, returns null
    /// </summary>
    /// <returns>Job to process</returns>
    public penDirectorJob GetJobToProcess() // Called by the processor to obtain a new job.
    {
      penDirectorJob job = null;
      lock (_jobsList)
      {
        if (_jobsList.Count > 0)
        {
          // FIFO order: the oldest job is taken first.
          job = _jobsList[0];
          _jobsList.RemoveAt(0);
        }
      }
      return job;
    }

    /// <summary>
    /// Removes all jobs from queue
    /// (Keeps current job)
    /// </summary>
    public int ClearQueue()
    {
      int jobsRemoved = 0;
      lock (_jobsList)
      {
        // Returns the number of waiting jobs removed. Callers waiting on them are released.
        jobsRemoved = _jobsList.Count;
        _jobsList.ForEach(j => j._jobThreadEvent.Set());
        _jobsList.Clear();
      }
      return jobsRemoved;
    }

    /// <summary>
    /// Occurs when new job is enqueued
    /// </summary>
    public event NewJob NewJobEvent;
  }
}
