/*
 * Drives the FileLoggerImpl singleton against a log file in a new temp folder: init may be called
 * again on the same file, entries are written as "INFO:" or "ERROR:" with the exception's message,
 * and "{1}" comes back as written. Then about 76,000 characters of entries must leave the file at
 * most 65,536 bytes, starting "Log continued at:" and keeping the newest line, and ClearLog must
 * empty the text.
 */
using System;
using System.IO;
using CommonLogging;
using Xunit;

public class LoggingTests
{
    [Fact]
    public void EntriesAreAppendedAndTheFileIsTrimmedPastItsSize()
    {
        var file = new FileInfo(Path.Combine(Path.GetTempPath(), "log-" + Guid.NewGuid().ToString("N"), "app.log"));
        var logger = FileLoggerImpl.Instance;
        Assert.True(logger.init(file, false));
        logger.info("first entry");
        Assert.True(logger.init(file, false));
        logger.error("failed", new InvalidOperationException("boom"));
        logger.error("page {1} failed", new InvalidOperationException("boom"));
        string text = logger.logText();
        Assert.Contains("INFO: first entry", text);
        Assert.Contains("ERROR: failed, Exception message: boom", text);
        Assert.Contains("ERROR: page {1} failed, Exception message: boom", text);

        for (int i = 0; i < 1200; i++) logger.info(new string('x', 60) + i);
        file.Refresh();
        Assert.True(file.Length <= 65536);
        Assert.StartsWith("Log continued at:", File.ReadAllText(file.FullName));
        Assert.Contains("x1199", logger.logText());

        Assert.True(logger.ClearLog());
        Assert.Equal("", logger.logText());
        file.Directory.Delete(true);
    }
}
