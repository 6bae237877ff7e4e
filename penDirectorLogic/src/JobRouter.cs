using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    /// <summary>
    /// Singleton for managing processing and storage job queues (threads) and job transaction logs 
    /// </summary>
    public class JobRouter
    {
        internal static readonly string RegularJobCategory = "regular";
        internal static readonly string RepostJobCategory = "repost";

        private static JobRouter _instance = null;
        private Dictionary<string, JobProcessor> _activeProcessors;
        private ILogger _logger;
        private TransactionManager _transactionLog;

        /// <summary>
        /// There are two queues: regular jobs run at normal thread priority, and reposts run at
        /// lowest priority so they give way to new work.
        /// </summary>
        private JobRouter()
        {
            _transactionLog = new TransactionManager();

            _activeProcessors = new Dictionary<string, JobProcessor>();
            JobProcessor procThread = new JobProcessor(_transactionLog, RegularJobCategory, ThreadPriority.Normal);
            // Processors are keyed by Name. EnqueueJob and CancelRepostJobs look them up by
            // category, so each Name must equal the category it was built with.
            _activeProcessors[procThread.Name] = procThread;
            procThread = new JobProcessor(_transactionLog, RepostJobCategory, ThreadPriority.Lowest);
            _activeProcessors[procThread.Name] = procThread;
        }

        /// <summary>
        /// Transaction Log of penDirector excecution handled by the job router
        /// </summary>
        public TransactionManager TransactionLog
        {
            get { return _transactionLog; }
        }

        /// <summary>
        /// Stars all job processors available in the system for processing jobs and providing server transaction logs
        /// </summary>
        /// <param name="logger">Logger implementation</param>
        public void StartJobProcessors(ILogger logger)
        {
            _logger = logger;
            try
            {
                // An exception from one processor ends the loop, so later processors are not
                // started. The exception is logged, not rethrown.
                foreach (JobProcessor processor in _activeProcessors.Values)
                {
                    processor.StartJobProcessor(logger);
                }
            }
            catch (Exception e)
            {
                if (_logger != null)
                {
                    _logger.error("Problem occurred when starting job processors!", e);
                }
            }
        }

        /// <summary>
        /// Stops all job processors available in the system from processing jobs and providing server transaction logs
        /// </summary>
        public void StopAllProcessors()
        {
            try
            {
                // As with starting, a failure stops the remaining processors from being stopped.
                foreach (JobProcessor processor in _activeProcessors.Values)
                {
                    processor.StopProcessing();
                }
            }
            catch (Exception e)
            {
                if (_logger != null)
                {
                    _logger.error("Problem occurred when stopping job processors!", e);
                }
            }
        }

        /// <summary>
        /// Returns the single instance of the JobRoute (singleton pattern)
        /// </summary>
        public static JobRouter Instance
        {
            get
            {
                if (_instance == null)
                {
                    _instance = new JobRouter();
                }
                return _instance;
            }
        } //singleton pattern

        private bool MatchingProcessorExist(string name)
        {
            // A job whose name matches no processor is logged at info level and dropped.
            // EnqueueJob returns without error, and EnqueueJobAndWait returns null.
            bool result = _activeProcessors.ContainsKey(name);
            if ((!result && _logger != null))
            {
                _logger.info(String.Format("There is not matching processor found for the job! Name = {0}", name));
            }

            return result;
        }

        /// <summary>
        /// Passes the job to the corresponding job processor. The transaction for this job will appear in the general transaction log sometime later.
        /// </summary>
        /// <param name="job">The job to be handled</param>
        public void EnqueueJob(penDirectorJob job)
        {
            string name = job.GetName();
            if (MatchingProcessorExist(name))
            {
                _activeProcessors[name].EnqueueJob(job);
            }
        }
        
        /// <summary>
        /// Passes the job to the corresponding job processor and waits for its completion
        /// </summary>
        /// <param name="job">The job to be handled</param>
        /// <returns>The result sent to the transaction log as a result</returns>
        public ITransaction EnqueueJobAndWait(penDirectorJob job)
        {
            ITransaction jobResult = null;
            string name = job.GetName();
            if (MatchingProcessorExist(name))
            {
                jobResult = _activeProcessors[name].EnqueueJobAndWait(job);
            }

            return jobResult;
        }

        /// <summary>
        /// Removes all the jobs from the repost job processor queue
        /// </summary>
        /// <returns>The number of cancelled jobs</returns>
        public int CancelRepostJobs()
        {
            // The repost processor is always registered in the constructor, so this lookup cannot
            // miss.
            return _activeProcessors[RepostJobCategory].CancelJobs();
        }
    }
}
