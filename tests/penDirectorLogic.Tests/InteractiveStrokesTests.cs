/*
 * Writes a streamer event file into Env.Streamer while InteractiveStrokesManager is gathering. It
 * waits for the replayed stroke to appear under the pen id, then synchronizes that pen through a
 * Visual. The report must show a .pgc stored by the "Store" configuration with the stroke's
 * points, and nothing left to sync. StopGathering runs in finally so the gathering does not
 * outlive the test.
 */
using System.IO;
using System.Linq;
using CommonLogging;
using Xunit;

namespace penDirectorLogic.Tests
{
    public class InteractiveStrokesTests
    {
        /// <summary>Streamer events replayed from a file become strokes, synchronized into the Store configuration.</summary>
        [Fact]
        public void ReplayedStreamerStrokesAreSynchronized()
        {
            Env.Init();
            InteractiveStrokesManager manager = new InteractiveStrokesManager(FileLoggerImpl.Instance);
            manager.StartGathering();
            try
            {
                File.WriteAllText(Path.Combine(Env.Streamer, "a.pev"), "PEV 1\n" +
                    "CONNECT 1000 IS-1 PenType_DU100 42 Stream pen\n" +
                    "DOWN 1010 IS-1\nCOORD 1010 IS-1 1.128.0.7 100 200 90\nCOORD 1020 IS-1 1.128.0.7 110 210 95\nUP 1030 IS-1\n");
                Env.WaitFor(() => manager.GetStrokesSize("IS-1") > 0);
                Assert.True(manager.IsPenConnected("IS-1"));
                Assert.Equal("Stream pen", manager.getPenFullInfo("IS-1").productName);

                Visual visual = new Visual();
                Assert.True(manager.SynchronizePen(visual, "IS-1"));
                visual.Wait();
                TransactionsPenDirectorTrans report = (TransactionsPenDirectorTrans)visual.Report;
                Assert.Equal(StatusType.SUCCESS, report.Common.Status);
                PenDirectorTransactionTypePgc stored = report.Pgc.Single(p => p.ConfigurationName == "Store");
                Assert.EndsWith(".pgc", stored.FileName);
                string pgc = File.ReadAllText(stored.FileName);
                Assert.Contains("SERIAL IS-1", pgc);
                Assert.Contains("PAGE 1.128.0.7", pgc);
                // The second coordinate from the event file appears as a point line in the stored
                // document.
                Assert.Contains("10 110 210 95", pgc);
                Assert.False(manager.IsThereAnythingToSync());
            }
            finally
            {
                manager.StopGathering();
            }
        }
    }
}
