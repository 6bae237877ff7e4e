/*
 * Tests the Bluetooth pairing component, which reads pens from per-serial folders under
 * EVMETIX_PEN_STORE. The constructor writes two pens: PEN1, discoverable with a PIN, and PEN2, not
 * discoverable. Scans are therefore expected to find only PEN1, and Dispose deletes the store.
 */
using System;
using System.IO;
using System.Linq;
using Evmetix.Bluetooth.Pairing;
using Xunit;

public class PairingTests : IDisposable
{
    readonly string _store = Path.Combine(Path.GetTempPath(), "bt-" + Guid.NewGuid());

    public PairingTests()
    {
        Environment.SetEnvironmentVariable("EVMETIX_PEN_STORE", _store);
        Pen("PEN1", "discoverable=1\nbtaddress=00:11:22:33:44:55\nname=Pen one\npin=1234");
        Pen("PEN2", "discoverable=0\nbtaddress=00:11:22:33:44:66\nname=Hidden");
    }

    void Pen(string serial, string properties)
    {
        Directory.CreateDirectory(Path.Combine(_store, serial));
        // Each properties file is key=value lines, starting with the serial.
        File.WriteAllText(Path.Combine(_store, serial, "properties"), "serial=" + serial + "\n" + properties + "\n");
    }

    public void Dispose() { Directory.Delete(_store, true); }

    [Fact]
    public void ScanPairListRemove()
    {
        var service = new BluetoothService();
        // Single also asserts that the hidden PEN2 is left out of the scan.
        var pen = service.ScanDevices(BTPairingModuleSearchType.ALL).Single();
        Assert.Equal("Pen one", pen.Name);
        Assert.Equal("00:11:22:33:44:55", pen.AddressAsString);
        Assert.True(pen.PinRequired);

        // Pairing with the PEN1 PIN, 1234, makes the pen appear among paired devices; Remove then
        // takes it off the list again.
        pen.Pair("1234");
        var paired = service.GetPairedDevices(BTPairingModuleSearchType.ALL).Single();
        Assert.Equal("00:11:22:33:44:55", paired.AddressAsString);
        Assert.True(paired.IsPaired);

        paired.Remove();
        Assert.Empty(service.GetPairedDevices(BTPairingModuleSearchType.ALL));
    }

    [Fact]
    public void WrongPinIsRefused()
    {
        var pen = new BluetoothService().ScanDevices(BTPairingModuleSearchType.ALL).Single();
        // A PIN that does not match throws with WRONG_PIN and leaves the pen unpaired.
        var ex = Assert.Throws<EvmetixBTPairingExceptions>(() => pen.Pair("9999"));
        Assert.Equal(EvmetixBTPairingLibraryError.WRONG_PIN, ex.ErrorCode);
        Assert.False(pen.IsPaired);
    }
}
