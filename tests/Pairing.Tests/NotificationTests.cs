/*
 * Drives the PC SDK notification component through one upload. EVMETIX_PCSDK_FOLDER points it at a
 * temp folder whose subscribers file maps page patterns to subscriber folder names. The test then
 * checks which pages were handled and what was copied where.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using nPCSDKNotificationAPI;
using Xunit;

public class NotificationTests
{
    [Fact]
    public void UploadReachesSubscribersOfItsPages()
    {
        string folder = Path.Combine(Path.GetTempPath(), "pcsdk-" + Guid.NewGuid());
        Directory.CreateDirectory(folder);
        Environment.SetEnvironmentVariable("EVMETIX_PCSDK_FOLDER", folder);
        File.WriteAllText(Path.Combine(folder, "subscribers"), "1.128.0.* forms\n9.9.9.9 other\n");
        string binary = Path.Combine(folder, "sign.bin");
        File.WriteAllText(binary, "x");
        try
        {
            var notifier = new EvmetixPCSDKNotification();
            byte[] pgc = Encoding.UTF8.GetBytes("PGC 1\nSERIAL PEN1\n");
            var bin = new Dictionary<string, string[]> { { "1.128.0.3", new[] { binary } } };
            Assert.Equal(0, notifier.notificationUploadPagesAndNotifySubscribers("PEN1", new[] { "1.128.0.3", "2.0.0.1" }, pgc, pgc.Length, bin));

            Assert.Equal(new[] { "1.128.0.3" }, notifier.notificationGetAllHandledPagesList());
            string forms = Path.Combine(folder, "forms");
            Assert.Equal("PGC 1\nSERIAL PEN1\n", File.ReadAllText(Directory.GetFiles(forms, "PEN1-*.pgc")[0]));
            Assert.True(File.Exists(Path.Combine(forms, "sign.bin")));
            Assert.False(Directory.Exists(Path.Combine(folder, "other")));
        }
        finally { Directory.Delete(folder, true); }
    }
}
