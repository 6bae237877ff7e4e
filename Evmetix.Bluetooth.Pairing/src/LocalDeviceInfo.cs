using System.Runtime.InteropServices;

namespace Evmetix.Bluetooth.Pairing
{
	/// <summary>
	/// Bluetooth information on this computer, see also <see cref="BTPairingModule.GetLocalDevice"/>
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct LocalDeviceInfo
	{
		/// <summary>
		/// Local device name
		/// </summary>
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 250)]
		public string name;
        
		/// <summary>
		/// Local device bluetooth address
		/// </summary>
		[MarshalAs(UnmanagedType.ByValArray, SizeConst = BluetoothDevice.BT_ADDRESS_SIZE)]
		public byte[] address;
        
		/// <summary>
		/// Local device bluetooth manufacturer
		/// </summary>
		[MarshalAs(UnmanagedType.U2)]
		public ushort manufacturer;
        
		/// <summary>
		/// Local device bluetooth lmp version
		/// </summary>
		[MarshalAs(UnmanagedType.U2)]
		public ushort lmpVersion;
	}
}
