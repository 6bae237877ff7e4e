// Stand-in for the pen SDK's enumerations: the members the project's code names. Where the code spells one
// thing several ways, every spelling is given with the one value.
namespace Evmetix.Live.PenAccess.Common
{
    /// <summary>Pen models (the emulator maps them to product ids).</summary>
    public enum PenType
    {
        Standard, UltimateSmallMem, UltimateSmallMemEx, UltimateLargeMem, Uchida, UchidaTouch, UchidaSlate,
        MikaS, SonyHero, OpenPen, Cipher,
        USB, USB20, USB20_Plus, USB20_Jazz, USB_FW_PEN_TYPE,
        Tiger, Tiger_Pro, LivePen1, LivePen2, LivePen2Pro, LivePen3, LivePen3Pro, LivePenPro, LivePen_Live, LivePen_Studio,
        Panda, Sitka, ILP, Teachy, Livescribe, PanasonicTouch, SmartpenProDemo, PageWriterDemo, PENDIRECTOR,
        NovaPenMicro, NovaPenLite, NovaPenLiteColor, NovaPenISurf, NovaPenClassic,
        NJI, HW, FPN, T18, T21, T23, T23L, T100, P160, P165, P167, P210, P235,
        Bluetooth2_Licensed, Bluetooth2_NonLicensed, Bluetooth3G, Bluetooth3G_J, Bluetooth3G_BT2Support,
        Bluetooth4G, Bluetooth4G_J, Bluetooth4G_BT2, BLUETOOTH_PEN_TYPE, BLUETOOTH_COMPAT_PEN_TYPE,
    }

    /// <summary>Pen properties; the comment gives the key each is kept under in the pen store.</summary>
    public enum PropertyID
    {
        /// <summary>owner: the owner's name.</summary>
        PenOwner = 1, Owner = PenOwner, OWNER = PenOwner, OWNER_NAME = PenOwner, Name = PenOwner, PENNAME = PenOwner,
        /// <summary>email</summary>
        Email = 2, OWNER_EMAIL = Email,
        /// <summary>phone</summary>
        Phone = 3, OWNER_MOBILE_PHONE = Phone,
        /// <summary>clock: the pen's clock (kept as its offset from the computer's clock).</summary>
        CurrentTime = 4, Time = CurrentTime, TIME = CurrentTime, PenTime = CurrentTime, PROP_TIME = CurrentTime, PID_TIME = CurrentTime,
        /// <summary>btpower</summary>
        BluetoothPower = 5, BluetoothOn = BluetoothPower,
        /// <summary>discoverable</summary>
        DISCOVERABLE = 6, BluetoothDiscovery = DISCOVERABLE, BluetoothDisc = DISCOVERABLE, PROP_BT_DISCOVERABILITY_ON = DISCOVERABLE,
        /// <summary>btaddress</summary>
        BluetoothAddress = 7, PROP_BT_ADDRESS = BluetoothAddress,
        /// <summary>shipment</summary>
        ShipmentMode = 8, PROP_SHIPMENT_MODE = ShipmentMode,
        /// <summary>autopower: seconds before the pen powers off (0 never).</summary>
        PID_WAKE_UP_TIME = 9,
        /// <summary>lefthand</summary>
        LeftHand = 10,
        /// <summary>model</summary>
        MODEL = 11, PNProduct = MODEL,
        /// <summary>brand</summary>
        BRAND = 12,
        /// <summary>lastsession: time of the last stroke session.</summary>
        MEMORY_LAST_SESSION_TIME = 13,
    }

    /// <summary>Error codes of the pen and of pen operations.</summary>
    public enum PEN_ERROR
    {
        PEN_ERROR_NONE = 0, PEN_ERR_NONE = PEN_ERROR_NONE, PEN_SUCCESS = PEN_ERROR_NONE, pr_none = PEN_ERROR_NONE,
        IN_PROGRESS = 1, in_progress = IN_PROGRESS, PEN_ERROR_INPROGRESS = IN_PROGRESS, PEN_GENERAL_PEN_IN_PROGRESS = IN_PROGRESS, PEN_BUSY = IN_PROGRESS,
        PEN_ERROR_NOT_CONNECTED = 2, PEN_ERROR_EVMETIX_E_PEN_NOT_CONNECTED = PEN_ERROR_NOT_CONNECTED,
        PEN_ERROR_NOT_SUPPORTED = 3,
        PEN_COMM_TIMEOUT = 4,
        LicenseRequired = 5,
        /// <summary>Wrong password, or the pen is locked (the stand-in's own code).</summary>
        PEN_ERROR_PEN_LOCKED = 6,
        /// <summary>A request the pen refuses, e.g. a firmware package for another pen (the stand-in's own code).</summary>
        PEN_ERROR_INVALID_PARAMETER = 7,
    }

    /// <summary>How a pen is connected.</summary>
    public enum ConnectionType
    {
        EMPTY_CONNECTION = 0,
        USB = 1, Usb = USB,
        BLUETOOTH = 2, BLUETOOTH_CONNECTION = BLUETOOTH,
        CRADLECOM = 3,
    }

    /// <summary>Kinds of pen data; the order follows the file endings .pgc, .pgc2, .stf2, .stf2 encrypted.</summary>
    public enum PenDataType
    {
        PenNotes = 0, PGC11 = PenNotes,
        EncryptedPenNotes = 1,
        PenStrokes = 2, STF = PenStrokes,
        EncryptedPenStrokes = 3,
        PEN_DATA_T = 4,
    }

    /// <summary>Kinds of pen notifications.</summary>
    public enum NotifyType
    {
        PEN_NOTIFY = 0,
        ERROR_NOTIFY = 1,
    }

    /// <summary>Notification filters.</summary>
    public enum PenNotificationType
    {
        STRING = 1,
    }
}
