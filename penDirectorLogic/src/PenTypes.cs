/*
 * Plain value holders for a Bluetooth device entry, a pen's model, serial and BeforeVersion, and a
 * transfer status.
 */
using Evmetix.Bluetooth.Pairing;

namespace penDirectorLogic
{
	public struct PenDirectorBTDevice
	{
		public BluetoothDevice BTDevice;
		public string Name;
		public byte[] Address;
	}

	public struct PenInfo
	{
		public string PenModel;
		public string BeforeVersion;
		public string PenSerial;
	}

	public enum TransferStatus
	{
		STATUS_NONE = 0,
		STATUS_OK = 1,
		STATUS_TRANSFER = 2,
		STATUS_PROCESSING = 3,
		STATUS_ERROR = 4,
	}
}
