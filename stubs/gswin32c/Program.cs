// Stand-in for gswin32c.exe (Ghostscript's Windows console program): it hands its arguments on to
// the gs of Debian's ghostscript package, with Windows path separators turned into '/', and exits
// with gs's exit code.
// The Windows printer is a device this machine lacks, so the shim stands in for it too: an output
// file "%printer%<name>" becomes the next free number in the spool folder of that printer,
// $GSWIN32C_SPOOL/<name>/<n>.pdf (default /tmp/gswin32c-spool/<name>/). The Windows printer device
// -sDEVICE=mswinpr2 is replaced by pdfwrite (ps2write keeps its device and writes <n>.ps), and the
// printer device's own settings (-dBitsPerPixel, -sOutputICCProfile), which gs refuses for the
// spool's devices, are dropped.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace Gswin32c
{
    static class Program
    {
        const string Printer = "-sOutputFile=%printer%";

        static int Main(string[] args)
        {
            string printer = args.Where(a => a.StartsWith(Printer, StringComparison.OrdinalIgnoreCase)).Select(a => a.Substring(Printer.Length)).LastOrDefault();
            if (printer != null)
            {
                string device = args.Where(a => a.StartsWith("-sDEVICE=", StringComparison.OrdinalIgnoreCase)).Select(a => a.Substring(9).ToLowerInvariant()).LastOrDefault();
                string spool = Path.Combine(Environment.GetEnvironmentVariable("GSWIN32C_SPOOL") ?? "/tmp/gswin32c-spool", printer.Replace('/', '_').Replace('\\', '_'));
                Directory.CreateDirectory(spool);
                string ext = device == "ps2write" ? ".ps" : ".pdf";
                int n = 1;
                while (File.Exists(Path.Combine(spool, n + ext))) n++;
                args = args.Where(a => !a.StartsWith("-dBitsPerPixel=", StringComparison.OrdinalIgnoreCase) && !a.StartsWith("-sOutputICCProfile=", StringComparison.OrdinalIgnoreCase))
                    .Select(a => a.StartsWith(Printer, StringComparison.OrdinalIgnoreCase) ? "-sOutputFile=" + Path.Combine(spool, n + ext)
                        : a.Equals("-sDEVICE=mswinpr2", StringComparison.OrdinalIgnoreCase) ? "-sDEVICE=pdfwrite" : a).ToArray();
            }
            string arguments = string.Join(" ", args.Select(a => "\"" + a.Replace('\\', '/').Replace("\"", "\\\"") + "\""));
            using (Process gs = Process.Start(new ProcessStartInfo("gs", arguments) { UseShellExecute = false }))
            {
                gs.WaitForExit();
                return gs.ExitCode;
            }
        }
    }
}
