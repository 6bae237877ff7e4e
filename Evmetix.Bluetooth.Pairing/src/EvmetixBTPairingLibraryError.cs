using System.ComponentModel;

namespace Evmetix.Bluetooth.Pairing
{
	/// <summary>
	/// Represents Evmetix BT pairing library return values.
	/// </summary>
	public enum EvmetixBTPairingLibraryError
	{
		/// <summary>
		/// No error. Function call succeeded.
		/// </summary>
		[Description( "No error. Function call succeeded." )]
		API_OK = 0,
		/// <summary>
		/// Function call failed.
		/// </summary>
		[Description( "Function call failed." )]
		API_FAIL = 1,
		/// <summary>
		/// The parameter value is out of bounds or in wrong format.
		/// </summary>
		[Description( "The parameter value is out of bounds or in wrong format." )]
		INVALIDPARAMETER = 2,
		/// <summary>
		/// Bluetooth adapter is missing
		/// </summary>
		[Description( "Bluetooth adapter is missing" )]
		NO_BLUETOOTH = 3,
		/// <summary>
		/// Pairing operation failed.
		/// </summary>
		[Description( "Pairing operation failed." )]
		PAIR_FAIL = 4,
		/// <summary>
		/// Registering device as HID failed.
		/// </summary>
		[Description( "Registering device as HID failed." )]
		REGISTER_HID_FAIL = 5,
		/// <summary>
		/// An attempt was made to pair already paired device.
		/// </summary>
		[Description( "An attempt was made to pair already paired device." )]
		DEVICE_ALREADY_PAIRED = 6,
		/// <summary>
		/// Device was not connected.
		/// </summary>
		[Description( "Device was not connected." )]
		DEVICE_WAS_NOT_CONNECTED = 7,
		/// <summary>
		/// The pin code specified is incorrect.
		/// </summary>
		[Description( "The pin code specified is incorrect." )]
		WRONG_PIN = 8,
		/// <summary>
		/// The pen accepted the pairing request and waits to finish the pairing on its side.
		/// </summary>
		[Description( "The device waits for pairing." )]
		EVMETIX_BT_LIBRARY_UNEXPECTED_BATTRANS_RESULT_WAIFORPAIR = 9,
	};
}
