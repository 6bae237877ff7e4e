/*
 * Lists connection kinds: none, USB or Bluetooth.
 */
namespace penDirector
{
    public enum ConnetionTypeInternal
    {
        None,
        Usb,
        Bluetooth
    }
}
