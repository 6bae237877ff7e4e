namespace Evmetix.Bluetooth.Pairing
{
    using System.ComponentModel;

    /// <summary>
    /// Defines the different BTPM results.
    /// </summary>
    public enum BTPairingModuleResult
    {
        /// <summary>
        /// The btpm success.
        /// </summary>
        [Description("No error. Function call succeeded.")]
        EVMETIX_BT_PAIRING_API_OK = 0,

        /// <summary>
        /// The BTPM fail.
        /// </summary>
        [Description("Function call failed.")]
        EVMETIX_BT_PAIRING_API_FAIL = 1,

        /// <summary>
        /// The BTPM invalid parameter.
        /// </summary>
        [Description("The parameter value is out of bounds or in wrong format.")]
        EVMETIX_BT_PAIRING_API_INVALIDPARAMETER = 2,

        /// <summary>
        /// The BTPM no bluetooth.
        /// </summary>
        [Description("No bluetooth module.")]
        EVMETIX_BT_PAIRING_NO_BLUETOOTH = 3,

        /// <summary>
        /// The BTPM pair fail.
        /// </summary>
        [Description(" Pairing operation failed.")]
        EVMETIX_BT_PAIRING_API_PAIR_FAIL = 4,

        /// <summary>
        /// The BTPM register HID fail
        /// </summary>
        [Description("Registering device as HID failed.")]
        EVMETIX_BT_PAIRING_API_REGISTER_HID_FAIL = 5,

        /// <summary>
        /// The Device already paired
        /// </summary>
        [Description("An attempt was made to pair already paired device.")]
        EVMETIX_BT_PAIRING_API_DEVICE_ALREADY_PAIRED = 6,

        /// <summary>
        /// Device was not connected.
        /// </summary>
        [Description("An attempt was made to pair already paired device.")]
        EVMETIX_BT_PAIRING_API_DEVICE_WAS_NOT_CONNECTED = 7,

        /// <summary>
        /// The pair device wrong PIN
        /// </summary>
        EVMETIX_BT_PAIRING_API_PAIR_WRONG_PIN = 8,
    }
}
