// Stand-in for gswin32c.exe (Ghostscript's Windows console program): it hands its arguments on to
// the gs of Debian's ghostscript package, with Windows path separators turned into '/', and exits
// with gs's exit code.
using System;
using System.Diagnostics;
using System.Linq;

namespace Gswin32c
{
    static class Program
    {
        static int Main(string[] args)
        {
            string arguments = string.Join(" ", args.Select(a => "\"" + a.Replace('\\', '/').Replace("\"", "\\\"") + "\""));
            using (Process gs = Process.Start(new ProcessStartInfo("gs", arguments) { UseShellExecute = false }))
            {
                gs.WaitForExit();
                return gs.ExitCode;
            }
        }
    }
}
