using System.IO;
using System.Linq;
using System.Text;
using CommonLogging;
using Xunit;

namespace penDirectorLogic.Tests
{
    public class RepostTests
    {
        static RepostTask Repost(string serial)
        {
            string file = Path.Combine(Env.Root, serial + ".pgc");
            File.WriteAllText(file, Env.Pgc(serial, "1.128.1.5"));
            RepostTask task = new RepostTask(file, Env.Configuration("Post"), FileLoggerImpl.Instance);
            JobRouter.Instance.EnqueueJobAndWait(new RepostJob(task, null, FileLoggerImpl.Instance));
            return task;
        }

        /// <summary>A stored .pgc is posted again to its configuration's URL, deleted and logged.</summary>
        [Fact]
        public void StoredPgcIsRepostedAndDeleted()
        {
            Env.Init();
            RepostTask task = Repost("REPOST-1");
            Assert.Equal(StatusType.SUCCESS, task.Report.Common.Status);
            Assert.StartsWith("REPOST-1", task.Report.Common.PenId);
            Assert.False(File.Exists(task.FilePath));
            lock (Env.Posts) Assert.Contains(Env.Posts, p => Encoding.UTF8.GetString(p).Contains("SERIAL REPOST-1"));
            Assert.Contains(JobRouter.Instance.TransactionLog.GetMaxTransactionsMerged().Items.OfType<RepostTransactionType>(),
                t => t.id == task.Report.id && t.Pgc.PGCPostStatus == StatusType.SUCCESS);
        }

        /// <summary>A refused post keeps the file and fails the transaction.</summary>
        [Fact]
        public void RefusedRepostKeepsTheFile()
        {
            Env.Init();
            Env.FailPosts = true;
            try
            {
                RepostTask task = Repost("REPOST-2");
                Assert.Equal(StatusType.FAILED, task.Report.Common.Status);
                Assert.Equal(StatusType.FAILED, task.Report.Pgc.PGCPostStatus);
                Assert.True(File.Exists(task.FilePath));
            }
            finally { Env.FailPosts = false; }
        }
    }
}
