/*
 * Wraps one RepostTask as a job for the job router. Prepare signals the start to the visualiser,
 * DoWork reposts the file and logs any failure, and Finish adds the task's report to the
 * transaction log and signals completion. Two jobs compare equal only when they hold the same task
 * object.
 */
using System;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    public class RepostJob : penDirectorJob
    {
        private RepostTask _ItemToPost;

        public RepostJob(RepostTask _task, IJobVisual visualisator, ILogger logger)
            : base(visualisator)
        {
            _logger = logger;
            _ItemToPost = _task;
        }

        /// <summary>
        /// Prepare job for running
        /// </summary>
        /// <param name="logger"></param>
        /// <returns></returns>
        internal override bool Prepare(ILogger logger)
        {
            
            // Never refuses the job; it only tells the visualiser that the job has started, with
            // an empty text.
            if (_visualisator != null)
            {
                _visualisator.JobStarted("");
            }
            return true;
        }

        /// <summary>
        /// Do actual work
        /// </summary>
        internal override void DoWork()
        {
            try
            {
                // A job built without a task finishes without work and without a transaction
                // entry.
                if (_ItemToPost == null)
                {
                    return;
                }
                _ItemToPost.Repost();
            }
            catch (Exception ex)
            {
                _logger.error("Failed to repost file", ex);

            }
        }

        /// <summary>
        /// Finish job
        /// </summary>
        /// <param name="transactionLog">transaction logger instance</param>
        internal override void Finish(TransactionManager transactionLog)
        {
            // The report exists only after Repost has run, so a job that did no work adds nothing
            // to the transaction log.
            if (_ItemToPost != null && _ItemToPost.Report != null)
            {
                _ItemToPost.Report.DeduceStatus();
                transactionLog.AddTransaction(_ItemToPost.Report);
            }
            if (_visualisator != null)
            {
                _visualisator.JobCompleted(null);
            }
        }




        /// <summary>
        /// Returns 0 only for another RepostJob that holds the same task reference; every other
        /// object gives -1.
        /// </summary>
        public override int CompareTo(object obj)
        {
            RepostJob rjob = obj as RepostJob;

            if (rjob == null)
            {
                return -1;
            }
            if(_ItemToPost != rjob._ItemToPost)
            {
                return -1;
            }
            return 0;
        }

        internal override string GetName()
        {
            return JobRouter.RepostJobCategory;
        }
    }
}
