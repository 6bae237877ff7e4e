/*
 * Runs the GetStrokes sample as its own mono process against a fake pen store named by
 * EVMETIX_PEN_STORE, and checks that it converts the strokes of a pen docked at start and of a pen
 * docked only later. Pen builds each pen's folder: a properties file, an STF file holding one page
 * with one two-sample stroke, and a "docked" marker only when docked. The test polls the output
 * folder, docks the second pen by writing its marker, then checks the page address carried into
 * the PGC, that no .stf2 file is left in the output or the store, and the log line written under
 * the temp root.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Xunit;

public class GetStrokesTests
{
    static void Pen(string store, string serial, bool docked)
    {
        Directory.CreateDirectory(Path.Combine(store, serial, "objects"));
        File.WriteAllText(Path.Combine(store, serial, "properties"), "serial=" + serial + "\ntype=LivePen2\n");
        File.WriteAllText(Path.Combine(store, serial, "objects", "strokes.stf2"),
            "STF 1\nSERIAL " + serial + "\nPAGE 1.128.0.3\nSTROKE 1700000000000 2\n0 10 20 100\n10 15 25 120\n");
        if (docked) File.WriteAllText(Path.Combine(store, serial, "docked"), "usb");
    }

    /// <summary>
    /// Polls up to 100 times with 200 ms pauses, so about 20 seconds, and then asks once more, so
    /// the final state alone decides the result.
    /// </summary>
    static bool WaitFor(Func<bool> done)
    {
        for (int i = 0; i < 100 && !done(); i++) Thread.Sleep(200);
        return done();
    }

    [Fact]
    public void CollectsDockedPensAndPensDockedLater()
    {
        string root = Path.Combine(Path.GetTempPath(), "gs-" + Guid.NewGuid());
        string store = Path.Combine(root, "store"), output = Path.Combine(root, "out"), run = Path.Combine(root, "run");
        Directory.CreateDirectory(output);
        Directory.CreateDirectory(run);
        Pen(store, "PENA", true);
        Pen(store, "PENB", false);
        // The output folder is the program's only argument, and the working directory is a
        // separate run folder inside the temp root.
        var info = new ProcessStartInfo("mono", "\"" + typeof(GetStrokes.GetStrokesSample).Assembly.Location + "\" " + output)
        { UseShellExecute = false, WorkingDirectory = run, RedirectStandardInput = true, RedirectStandardOutput = true };
        info.EnvironmentVariables["EVMETIX_PEN_STORE"] = store;
        // With MONO_IOMAP set to all, Mono matches paths without regard to case and turns
        // backslashes into slashes.
        info.EnvironmentVariables["MONO_IOMAP"] = "all";
        var program = Process.Start(info);
        try
        {
            program.StandardInput.Close();
            Assert.True(WaitFor(() => Directory.GetFiles(output, "PENA-*converted.pgc").Length == 1));
            // Writing the marker is what docks PENB, and the next wait needs the program to notice
            // that while it runs.
            File.WriteAllText(Path.Combine(store, "PENB", "docked"), "usb");
            Assert.True(WaitFor(() => Directory.GetFiles(output, "PENB-*converted.pgc").Length == 1));

            Assert.Contains("PAGE 1.128.0.3", File.ReadAllText(Directory.GetFiles(output, "PENB-*")[0]));
            Assert.True(WaitFor(() => Directory.GetFiles(output, "*.stf2").Length == 0));
            Assert.Empty(Directory.GetFiles(store, "strokes.stf2", SearchOption.AllDirectories));
            Assert.Contains("Conversión a pgc realizada", File.ReadAllText(Path.Combine(root, "GetStrokes.log")));
        }
        finally
        {
            // The test ends the process itself; the temp root, with store, output, run folder and
            // log, is then removed.
            program.Kill();
            program.WaitForExit();
            Directory.Delete(root, true);
        }
    }
}
