/*
 * Points a TransactionManager at a scratch directory with two transactions per file, then writes,
 * reads back, clears and rewrites its log. The test checks that rotation keeps 20 files and that
 * the merged read returns the newest entries with their ids. It then checks that ids restart at 1
 * after a clear, and that entries are kept when a stray file blocks reading the next file number.
 */
using System.IO;
using System.Linq;
using Xunit;

namespace penDirectorLogic.Tests
{
    public class TransactionLogTests
    {
        /// <summary>Transactions added, read back merged across files, old files dropped past 20, all cleared.</summary>
        [Fact]
        public void LogAddsMergesLimitsFilesAndClears()
        {
            Env.Init();
            string dir = Path.Combine(Env.Root, "translog");
            MelnoRel.PropertyProvider settings = penDirectorSettings.Instance;
            string oldDir = settings.GetProperty("LogFileLocation");
            int oldSize = settings.GetProperty("LogFileSize");
            settings.SetProperty("LogFileLocation", dir);
            settings.SetProperty("LogFileSize", 2);
            TransactionManager log;
            // The manager is built while the overrides are active, and the finally block restores
            // them even if construction throws.
            try { log = new TransactionManager(); }
            finally
            {
                settings.SetProperty("LogFileLocation", oldDir);
                settings.SetProperty("LogFileSize", oldSize);
            }

            for (int i = 1; i <= 43; i++)
            {
                var t = new TransactionsPenKeyloaderTrans { Event = EventTypes.INSTALL_CERTIFICATE };
                t.Common.PenId = "PEN-" + i;
                log.AddTransaction(t);
            }
            // At 2 per file, 43 transactions need 22 files; the two oldest are dropped, so the
            // first file by name is number 2.
            string[] files = Directory.GetFiles(dir).Select(Path.GetFileName).OrderBy(f => f).ToArray();
            Assert.Equal(20, files.Length);
            Assert.EndsWith("_0000000002.xml", files[0]);
            object[] merged = log.GetMaxTransactionsMerged().Items;
            // Only the newest file's pair appears, so the ids are 42 and 43.
            Assert.Equal(new[] { 42, 43 }, merged.Cast<ITransaction>().Select(t => t.id));
            Assert.Equal("PEN-43", ((TransactionsPenKeyloaderTrans)merged[1]).Common.PenId);
            Assert.Equal(EventTypes.INSTALL_CERTIFICATE, ((TransactionsPenKeyloaderTrans)merged[1]).Event);

            Assert.True(log.ClearAllTransactionLogs());
            Assert.Empty(Directory.GetFiles(dir));
            log.AddTransaction(new TransactionsPenKeyloaderTrans());
            Assert.Equal(1, ((ITransaction)log.TransactionsObject.Items[0]).id);

            // A full log whose next number cannot be read from the file names keeps its entries.
            log.AddTransaction(new TransactionsPenKeyloaderTrans());
            string current = Directory.GetFiles(dir).Single();
            File.Copy(current, current.Replace(".xml", "_copy.xml"));
            // The current file already holds two entries, so this third one needs a new file
            // number.
            log.AddTransaction(new TransactionsPenKeyloaderTrans());
            Assert.Equal(3, log.TransactionsObject.Items.Length);
        }
    }
}
