/*
 * Drives the pen emulator and the client pen SDK against one temp pen store set in
 * EVMETIX_PEN_STORE, so a pen created through PenEmulatorManager becomes visible to PenManager.
 * Each test gets its own store and STF file from the constructor, and Dispose shuts the emulator
 * down before deleting them. DockedPen is the shared setup: it creates a USB pen, gives it the STF
 * file as its strokes, then simulates the connect.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using Evmetix.Live.Common;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Live.PenAccess.EmulationApi;
using Xunit;

public class PenEmulationTests : IDisposable
{
    readonly string _store = Path.Combine(Path.GetTempPath(), "penstore-" + Guid.NewGuid().ToString("N"));
    readonly string _stf;
    readonly PenEmulatorManager _emulator;

    public PenEmulationTests()
    {
        Environment.SetEnvironmentVariable("EVMETIX_PEN_STORE", _store);
        _emulator = new PenEmulatorManager();
        _stf = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".stf");
        // One stroke on each of two pages, so the SDK should report both page addresses.
        File.WriteAllText(_stf, "STF 1\nSERIAL 1\nPAGE 1.128.0.3\nSTROKE 1765800000000 1\n0 10 20 100\nPAGE 1.128.0.4\nSTROKE 1765800001000 1\n0 30 40 90\n");
    }

    public void Dispose()
    {
        _emulator.Dispose();
        File.Delete(_stf);
        if (Directory.Exists(_store)) Directory.Delete(_store, true);
    }

    IPenEmulation DockedPen()
    {
        IPenEmulation pen = _emulator.CreatePen(PenType.UltimateLargeMem, PenEmulatorPenConnectionType.Usb);
        pen.SetStrokes(new[] { new PenData(PenDataType.STF, _stf) });
        pen.SimulateConnect();
        return pen;
    }

    [Fact]
    public void DockedPenIsEnumeratedWithItsStrokesUntilTheyAreRemoved()
    {
        IPenEmulation emulated = DockedPen();
        // Single holds because the store is new for each test, so only this pen can be enumerated.
        IPen pen = new PenManager().EnumeratePens().Single();

        Assert.Equal(emulated.GetId(), pen.GetId());
        Assert.Equal(PenType.UltimateLargeMem, pen.GetPenType());
        IPenData data = pen.PenStrokes.GetStrokes().Single();
        Assert.Equal(PenDataType.STF, data.GetDataType());
        // The reported data size is the byte length of the STF file given to SetStrokes.
        Assert.Equal(new FileInfo(_stf).Length, data.GetDataSize());
        Assert.Equal(new[] { "1.128.0.3", "1.128.0.4" }, data.GetPageAddresses().Select(p => p.ToString()));

        // Strokes removed on the emulator side are seen through the same IPen without enumerating
        // again, and its used memory drops to 0.
        emulated.RemoveStrokes();
        Assert.Empty(pen.PenStrokes.GetStrokes());
        Assert.Equal(0, ((IPenMemory)pen).GetUsedMemory());
    }

    [Fact]
    public void SimulateDisconnectRaisesPenDisconnectedAndRemovePenForgetsIt()
    {
        IPenEmulation emulated = DockedPen();
        var sdk = new PenManager();
        // PenDisconnected is awaited through a wait handle: the handler records the id and
        // signals, and the test waits up to 5 seconds for it.
        var gone = new ManualResetEvent(false);
        string disconnected = null;
        sdk.PenDisconnected += p => { disconnected = p.GetId(); gone.Set(); };
        string forgotten = null;
        _emulator.PenForgotten += id => forgotten = id;

        emulated.SimulateDisconnect();
        Assert.True(gone.WaitOne(5000));
        Assert.Equal(emulated.GetId(), disconnected);
        Assert.Empty(sdk.EnumeratePens());

        // After the disconnect the emulator still lists the pen; RemovePen forgets it and raises
        // PenForgotten with its id.
        _emulator.RemovePen(emulated);
        Assert.Equal(emulated.GetId(), forgotten);
        Assert.Empty(_emulator.GetPens());
    }

    [Fact]
    public void StrokesWithoutDataOrMissingFileAreRefused()
    {
        IPenEmulation pen = _emulator.CreatePen(PenType.Standard, PenEmulatorPenConnectionType.Usb);
        // An empty stroke set and a path that does not exist are both expected to throw
        // LibraryException.
        Assert.Throws<LibraryException>(() => pen.SetStrokes(new PenData[0]));
        Assert.Throws<LibraryException>(() => pen.AddFile("notes.pgc", _stf + ".missing"));
    }
}
