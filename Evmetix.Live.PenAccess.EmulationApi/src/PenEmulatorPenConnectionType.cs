namespace Evmetix.Live.PenAccess.EmulationApi
{
    /// <summary>
    /// How an emulated pen is docked; the values are the native emulator's connection numbers.
    /// </summary>
    public enum PenEmulatorPenConnectionType
    {
        NotConnected = 0,
        Usb = 1,
        Bluetooth = 2
    }
}
