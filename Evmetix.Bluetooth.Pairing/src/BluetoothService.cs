using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace Evmetix.Bluetooth.Pairing
{
	/// <summary>
	/// Provides Evmetix Bluetooth stack functionality.
	/// </summary>
	public class BluetoothService
	{
		/// <summary>
		/// List of paired devices
		/// </summary>
		private List<BluetoothDevice> _pairedDevices;

		/// <summary>
		/// List of scanned devices.
		/// </summary>
		private List<BluetoothDevice> _scannedDevices;

		/// <summary>
		/// Checks the BT is enabled.
		/// </summary>
		/// <returns></returns>
		public bool IsBTEnaled()
		{
			bool enabled = false;
			EvmetixBTPairingLibInternalCAPI.IsBTEnabled( out enabled );

			return enabled;
		}

		/// <summary>
		/// Runs a scanning for local BT devices.
		/// </summary>
		/// <returns></returns>
		public List<BluetoothDevice> ScanDevices( BTPairingModuleSearchType type ) 
		{
			IntPtr devicesPtr = IntPtr.Zero;
			int count = 0;

			try
			{ 
				EvmetixBTPairingExceptions.RaiseIfNotSucceeded( EvmetixBTPairingLibInternalCAPI.ScanDevices( out devicesPtr, out count,
					(int) type ) );
				_scannedDevices = GetListOfDevices( devicesPtr, count );
			}
			finally
			{ 
				// This runs even when the scan throws, so devicesPtr may still be IntPtr.Zero
				// here. On success it runs only after GetListOfDevices has copied the element
				// pointers out.
				EvmetixBTPairingLibInternalCAPI.FreeDevices( out devicesPtr );
			}

			return _scannedDevices;
		}

		/// <summary>
		/// Gets a list of paired devices.
		/// These devices were scanned and paired in EvmetixBTPairingLib.
		/// </summary>
		/// <returns></returns>
		public List<BluetoothDevice> GetPairedDevices( BTPairingModuleSearchType type )
		{

			IntPtr devicesPtr = IntPtr.Zero;
			int count = 0;

			try
			{
				EvmetixBTPairingExceptions.RaiseIfNotSucceeded( EvmetixBTPairingLibInternalCAPI.GetPairedDevices( out devicesPtr, out count,
					(int) type ) );
				_pairedDevices = GetListOfDevices( devicesPtr, count );
			}
			finally
			{
				EvmetixBTPairingLibInternalCAPI.FreeDevices(out devicesPtr);
			}
			
			return _pairedDevices;
		}

		/// <summary>
		/// Stops the scanning.
		/// </summary>
		public void StopScanning()
		{
			EvmetixBTPairingLibInternalCAPI.StopScanning();
		}

		/// <summary>
		/// Converts BT AbtpairDevice** into a List of BluetoothDevice.
		/// </summary>
		/// <param name="pointerToStruct"></param>
		/// <param name="length"></param>
		/// <returns></returns>
		private List<BluetoothDevice> GetListOfDevices( IntPtr pointerToStruct, Int32 length )
		{
			List<BluetoothDevice> list = new List<BluetoothDevice>();

			// A null array gives an empty list whatever count says.
			if ( pointerToStruct.ToInt64() != 0 )
			{
				// A negative length throws OverflowException here.
				IntPtr[] managedArray = new IntPtr[ length ];
				Marshal.Copy( pointerToStruct, managedArray, 0, length);
				for (Int32 i = 0 ; i < length; i++)
				{
					list.Add( new BluetoothDevice( managedArray[ i ] ) );
				}
			}

			return list;
		}



		// AbtpairLocalDeviceList* stuff
		public static List<LocalDeviceInfo> GetLocalDevices()
		{
			// On a nonzero status the list comes back empty, and nothing is freed.
			List<LocalDeviceInfo> list = new List<LocalDeviceInfo>();
			Int32 count = 0;
			IntPtr pStruct, pStructList;
			pStructList = new IntPtr();

			if (EvmetixBTPairingLibInternalCAPI.GetLocalDevices(out pStruct, out count) == 0)
			{

				LocalDeviceInfo ob;
				// This is the unmanaged size and serves as the array stride. For example, with a
				// size of 520, entry 2 starts at pStruct + 1040.
				Int32 strSize = System.Runtime.InteropServices.Marshal.SizeOf(typeof(LocalDeviceInfo));
				for (Int32 i = 0; i < count; i++)
				{
					ob = new LocalDeviceInfo();
					// The offset is computed in long so it cannot wrap for large indices on
					// 64-bit.
					pStructList = (IntPtr)(pStruct.ToInt64() + ((long)i * strSize));
					ob = (LocalDeviceInfo)System.Runtime.InteropServices.Marshal.PtrToStructure(pStructList, typeof(LocalDeviceInfo));
					list.Add(ob);
				}
				// The array is freed only after every entry has been copied into managed structs
				// by PtrToStructure.
				EvmetixBTPairingLibInternalCAPI.btFreeLocalDevices(ref pStruct);
			}

			return list;
		}
	}
}
