using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using Evmetix.Live.PenAccess.Client;
using Xunit;

namespace penDirectorLogic.Tests
{
    public class PenJobTests
    {
        const string Certificate = "MIIBjzCCATmgAwIBAgIUJYTWr5KOpX8vfqqKQ9is9ikxQDIwDQYJKoZIhvcNAQELBQAwGzEZMBcGA1UEAwwQVGVzdCBjZXJ0aWZpY2F0ZTAgFw0yNjEyMTUxMjEwMTNaGA8yMTI2MTEyMTEyMTAxM1owGzEZMBcGA1UEAwwQVGVzdCBjZXJ0aWZpY2F0ZTBcMA0GCSqGSIb3DQEBAQUAA0sAMEgCQQC6rfJuADDyK4zJoqCGTAbD3ZIuZcDXvwC6c7O+hVNXKzPlH4GqbkPx7bYuWpREgm02Ec4Yn2hC/obkBy5HglwDAgMBAAGjUzBRMB0GA1UdDgQWBBS/Rz5+IGMYsUU+RZTzCyXwcamPjzAfBgNVHSMEGDAWgBS/Rz5+IGMYsUU+RZTzCyXwcamPjzAPBgNVHRMBAf8EBTADAQH/MA0GCSqGSIb3DQEBCwUAA0EAGfKVKrp2FAuzjBKvFzLdpvHhKFDSUyZSlLn5khwBX05Uy1mFoZxDFsxNh4yqkDivAQLjWKSID9Lsk1EL8XL22Q==";

        static string Stf(string serial, params string[] pages)
        {
            string s = "STF 1\nSERIAL " + serial + "\n";
            foreach (string p in pages)
                s += "PAGE " + p + "\nSTROKE 1797000000000 2\n0 10 10 100\n10 20 20 120\n";
            return s;
        }

        /// <summary>A docked pen's strokes become PGC, split by the configurations, stored, posted, notified, cleared and logged.</summary>
        [Fact]
        public void DockedPenIsSynchronized()
        {
            Env.Init();
            IPen pen = Env.DockPen("SYNC-1", "type=UltimateSmallMem\nowner=Ann\n", Stf("SYNC-1", "1.128.0.1", "1.128.1.2", "1.128.2.3"));
            Visual visual = new Visual();
            PenManager.Instance.SynchronizePen(pen, visual);
            visual.Wait();

            TransactionsPenDirectorTrans report = (TransactionsPenDirectorTrans)visual.Report;
            Assert.Equal(StatusType.SUCCESS, report.Common.Status);
            string stored = File.ReadAllText(report.Pgc.Single(p => p.ConfigurationName == "Store").FileName);
            Assert.Contains("PAGE 1.128.0.1", stored);
            Assert.DoesNotContain("1.128.1.2", stored);
            Assert.Equal(StatusType.SUCCESS, report.Pgc.Single(p => p.ConfigurationName == "Post").PGCPostStatus);
            string posted;
            lock (Env.Posts) posted = Env.Posts.Select(b => Encoding.UTF8.GetString(b)).Last(b => b.Contains("SERIAL SYNC-1"));
            Assert.Contains("PAGE 1.128.1.2", posted);
            Assert.DoesNotContain("1.128.0.1", posted);
            Assert.Equal(StatusType.SUCCESS, report.Notification.Status);
            Assert.Contains("PAGE 1.128.1.2", File.ReadAllText(Directory.GetFiles(Path.Combine(Env.PcSdk, "viewer"), "SYNC-1-*.pgc").Single()));
            string left = Env.PenFile("SYNC-1", "objects/strokes.stf2");
            Assert.Contains("PAGE 1.128.2.3", left);
            Assert.DoesNotContain("1.128.0.1", left);
            Assert.Contains(JobRouter.Instance.TransactionLog.GetMaxTransactionsMerged().Items.OfType<TransactionsPenDirectorTrans>(), t => t.id == report.id);
        }

        /// <summary>A pen without strokes is not synchronized: the transaction says NODATA.</summary>
        [Fact]
        public void EmptyPenReportsNoData()
        {
            Env.Init();
            Visual visual = new Visual();
            PenManager.Instance.SynchronizePen(Env.DockPen("EMPTY-1", "type=UltimateSmallMem\n"), visual);
            visual.Wait();
            Assert.Equal(StatusType.NODATA, visual.Report.Common.Status);
        }

        /// <summary>A locked pen that docks is unlocked with the password saved in appdata.dat.</summary>
        [Fact]
        public void SavedPasswordUnlocksDockedPen()
        {
            Env.Init();
            string appdata = Path.Combine(Env.Data, "Evmetix", "penDirector", "appdata.dat");
            Directory.CreateDirectory(Path.GetDirectoryName(appdata));
            File.WriteAllLines(appdata, new[] { "LOCK-0:other", "LOCK-1:secret" }.Select(l => Convert.ToBase64String(Utils.EncryptString(l))));
            Env.DockPen("LOCK-1", "password=secret\nlocked=1\n");
            Env.WaitFor(() => Env.PenFile("LOCK-1", "properties").Contains("locked=0"));
        }

        /// <summary>A certificate is loaded (signing key and registration XML written) and cleared again.</summary>
        [Fact]
        public void CertificateIsLoadedAndCleared()
        {
            Env.Init();
            IPen pen = Env.DockPen("CERT-1", "type=NovaPenClassic\n");
            string regFile = Path.Combine(Env.Root, "registration.xml");
            var cert = new EvmetixEncryptionCertificate(Convert.FromBase64String(Certificate));
            var load = (TransactionsPenKeyloaderTrans)JobRouter.Instance.EnqueueJobAndWait(new LoadCertificateJob(pen, cert, null, regFile, true));
            Assert.Equal(StatusType.SUCCESS, load.Common.Status);
            Assert.NotNull(Env.PenFile("CERT-1", "objects/certificate.der"));
            Assert.NotNull(Env.PenFile("CERT-1", "objects/signingkey.xml"));
            Assert.Contains("CERT-1", File.ReadAllText(regFile));
            Assert.Contains("Test certificate", File.ReadAllText(regFile));

            var clear = (TransactionsPenKeyloaderTrans)JobRouter.Instance.EnqueueJobAndWait(new ClearCertificateJob(pen, null));
            Assert.Equal(StatusType.SUCCESS, clear.Common.Status);
            Assert.Equal(EventTypes.CLEAR_CERTIFICATE, clear.Event);
            Assert.Null(Env.PenFile("CERT-1", "objects/certificate.der"));
            Assert.Null(Env.PenFile("CERT-1", "objects/signingkey.xml"));
        }

        /// <summary>One firmware package upgrades two docked pens; each gets a logged transaction.</summary>
        [Fact]
        public void FirmwareUpgradesTwoPens()
        {
            Env.Init();
            byte[] package = Encoding.UTF8.GetBytes("EVMETIX-FIRMWARE 1\nPID 7\nVID 9\nVERSION 2.0\n");
            var upgraders = new Dictionary<PAFUpgradableItem, IPenUpgrader>();
            foreach (string serial in new[] { "FW-1", "FW-2" })
            {
                IPen pen = Env.DockPen(serial, "type=LivePen2\npid=7\nvid=9\nfirmware=1.0\n");
                upgraders.Add(new PAFUpgradableItem(pen), ((IPenUpgradeable)pen).CreateUpgrader(package));
            }
            PAFUpgradeJob job = new PAFUpgradeJob(upgraders, package, "2.0");
            ManualResetEvent finished = new ManualResetEvent(false);
            job.Finished += p => finished.Set();
            job.DoWork();
            Assert.True(finished.WaitOne(60000));

            Assert.Equal(2, job.UpgradeStatus.Count);
            foreach (TransactionsPenUpgraderTrans t in job.UpgradeStatus)
            {
                Assert.Equal(StatusType.SUCCESS, t.Common.Status);
                Assert.Equal("1.0", t.BeforeVersion);
                Assert.Contains(JobRouter.Instance.TransactionLog.GetMaxTransactionsMerged().Items.OfType<TransactionsPenUpgraderTrans>(), l => l.id == t.id);
            }
            Assert.Contains("firmware=2.0", Env.PenFile("FW-1", "properties"));
            Assert.Contains("firmware=2.0", Env.PenFile("FW-2", "properties"));
        }
    }
}
