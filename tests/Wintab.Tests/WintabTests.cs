/*
 * Runs Wintab.exe end to end on an X display. It builds the input PDF with Ghostscript, starts the
 * program in its own temp folder and waits for the page images. It then draws a stroke and presses
 * the accept button with synthetic XTest pointer events, and finally checks the images and the
 * signature file the program leaves behind.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using Xunit;

public class WintabTests
{
    /// <summary>
    /// Xlib and XTest entry points used to send synthetic pointer motion and button events;
    /// XOpenDisplay with a null name opens the display named by DISPLAY.
    /// </summary>
    [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(IntPtr name);
    [DllImport("libX11.so.6")] static extern int XFlush(IntPtr display);
    [DllImport("libXtst.so.6")] static extern int XTestFakeMotionEvent(IntPtr display, int screen, int x, int y, ulong delay);
    [DllImport("libXtst.so.6")] static extern int XTestFakeButtonEvent(IntPtr display, uint button, bool press, ulong delay);

    // Wintab.exe (as RenmeVex starts it) renders a two-page PDF through the gswin32c shim and shows it;
    // a stroke dragged on its pad with the mouse is written to wacom.txt when Aceptar is clicked.
    // The screen positions are those of xvfb-run's default 1280x1024 screen.
    [Fact]
    public void RendersThePdfAndWritesTheDrawnSignature()
    {
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(dir, "fondo"));
        string pdf = Path.Combine(dir, "doc.pdf");
        // The pdfwrite device writes two empty pages; the test waits for gs to exit so the file is
        // complete before Wintab.exe reads it.
        Process.Start(new ProcessStartInfo("gs", "-q -sDEVICE=pdfwrite -o " + pdf + " -c showpage showpage") { UseShellExecute = false }).WaitForExit();
        string exe = Path.Combine(Path.GetDirectoryName(typeof(WintabTests).Assembly.Location), "Wintab.exe");
        using (Process wintab = Process.Start(new ProcessStartInfo(exe, "\"" + pdf + "\"") { WorkingDirectory = dir, UseShellExecute = false }))
        {
            // Polls up to 60 times at 500 ms, 30 s in all, for the second page image, then sleeps
            // 5 s more before sending any input.
            for (int i = 0; i < 60 && !File.Exists(Path.Combine(dir, "fondo", "Pag02.png")); i++) Thread.Sleep(500);
            Thread.Sleep(5000);
            IntPtr x = XOpenDisplay(IntPtr.Zero);
            // Mouse moves the pointer to (px, py) on the current screen (-1). It then presses
            // button 1 when button is positive, releases it when negative, or only moves on 0.
            // XFlush sends the events at once, and the pause lets the program handle them.
            void Mouse(int px, int py, int button = 0)
            {
                XTestFakeMotionEvent(x, -1, px, py, 0);
                if (button != 0) XTestFakeButtonEvent(x, 1, button > 0, 0);
                XFlush(x);
                Thread.Sleep(100);
            }
            // Press at (300, 850), drag through (340, 870), release at (380, 830): one stroke
            // drawn on the pad.
            Mouse(300, 850, 1); Mouse(340, 870); Mouse(380, 830); Mouse(380, 830, -1);
            // A press and release at (919, 863) is the click on Aceptar, after which the program
            // must exit within 20 s.
            Mouse(919, 863, 1); Mouse(919, 863, -1);
            Assert.True(wintab.WaitForExit(20000));
        }
        Assert.True(File.Exists(Path.Combine(dir, "fondo", "Pag02.png")));
        string[] firma = File.ReadAllLines(Path.Combine(dir, "wacom.txt"));
        // Only the first and fourth lines of wacom.txt are checked.
        Assert.Equal(new[] { "SIGNATURE 1", "0 63 100" }, new[] { firma[0], firma[3] });
    }
}
