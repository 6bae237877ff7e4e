/*
 * Blocks the repost processor with a job whose JobStarted waits on an event, so later jobs stay
 * queued behind it. While it is blocked, a second enqueue of an already queued task must return as
 * a dropped duplicate. A waiting caller must also return once CancelRepostJobs removes its job.
 * The blocking job is released in finally so the shared processor is free for other tests.
 */
using System.Threading;
using CommonLogging;
using Xunit;

namespace penDirectorLogic.Tests
{
    public class JobQueueTests
    {
        /// <summary>Keeps the repost processor busy in its first job until released.</summary>
        class Busy : IJobVisual
        {
            public readonly ManualResetEvent Started = new ManualResetEvent(false), Release = new ManualResetEvent(false);
            /// <summary>
            /// Signals Started, then holds the processor's thread until Release is set.
            /// </summary>
            public void JobStarted(string syncObject) { Started.Set(); Release.WaitOne(); }
            public bool JobProgressing(int progressPercentage, object stateInfoObject) { return true; }
            public void JobCompleted(ITransaction report) { }
            public InterupResult JobInterrupt(InterruptReason reason, object failingObject) { return InterupResult.Cancel; }
        }

        /// <summary>A caller waiting on a job that is dropped as a duplicate of a waiting one, or cancelled from the repost queue, returns.</summary>
        [Fact]
        public void WaitingCallerReturnsWhenItsJobIsDroppedOrCancelled()
        {
            Env.Init();
            Busy busy = new Busy();
            JobRouter.Instance.EnqueueJob(new RepostJob(null, busy, FileLoggerImpl.Instance));
            Assert.True(busy.Started.WaitOne(10000));
            try
            {
                RepostTask task = new RepostTask("queued.pgc", null, FileLoggerImpl.Instance);
                JobRouter.Instance.EnqueueJob(new RepostJob(task, null, FileLoggerImpl.Instance));
                // The same task object as the queued job, so this one is a duplicate and
                // EnqueueJobAndWait must return within 10 seconds instead of blocking.
                Thread duplicate = new Thread(() => JobRouter.Instance.EnqueueJobAndWait(new RepostJob(task, null, FileLoggerImpl.Instance)));
                duplicate.Start();
                Assert.True(duplicate.Join(10000));

                Thread cancelled = new Thread(() => JobRouter.Instance.EnqueueJobAndWait(new RepostJob(new RepostTask("waiting.pgc", null, FileLoggerImpl.Instance), null, FileLoggerImpl.Instance)));
                cancelled.Start();
                // Waits until the thread blocks, plus 200 ms, so its job is in the queue before
                // the cancel.
                Env.WaitFor(() => cancelled.ThreadState == ThreadState.WaitSleepJoin);
                Thread.Sleep(200);
                JobRouter.Instance.CancelRepostJobs();
                Assert.True(cancelled.Join(10000));
            }
            finally
            {
                // Always freed, or the repost processor would stay blocked for every later test in
                // the process.
                busy.Release.Set();
            }
        }
    }
}
