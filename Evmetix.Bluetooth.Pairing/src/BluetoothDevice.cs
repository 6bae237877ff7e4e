using System;
using System.Runtime.InteropServices;
using System.Text;

namespace Evmetix.Bluetooth.Pairing
{
	/// <summary>
	/// Represent and manage a bluetooth device
	/// </summary>
	public class BluetoothDevice : IDisposable
	{
		#region Public constants
		/// <summary>
		/// The length of a bluetooth address
		/// </summary>
		public const int BT_ADDRESS_SIZE = 6;
		#endregion

		/// <summary>
		/// Create a new instance of BluetoothDevice based on a native device
		/// </summary>
		/// <param name="nativeDevice">Set the underlying native (C++) BluetoothDevice instance</param>
		internal BluetoothDevice(IntPtr nativeDevice)
		{
			_nativeDevice = nativeDevice;
		}
        
		#region Public properties
		/// <summary>
		/// Gets the device name of this bluetooth device
		/// </summary>
		public string Name
		{
			get
			{
				var pName = IntPtr.Zero;
                
				// The native call allocates the name buffer, so it must be copied into a managed
				// string before FreeBuffer releases it.
				EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.GetDeviceName(_nativeDevice, out pName));
                
				var sName = Marshal.PtrToStringUni(pName);

				EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.FreeBuffer(out pName));

				return sName;
			}
		}

		/// <summary>
		/// Gets the bluetooth address of this bluetooth device
		/// </summary>
		public byte[] Address
		{
			get
			{
				var pAddress = IntPtr.Zero;

				// The native buffer must hold at least BT_ADDRESS_SIZE bytes and is copied into a
				// managed array before FreeBuffer releases it.
				EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.GetDeviceAddress(_nativeDevice, out pAddress));

				var result = new byte[BT_ADDRESS_SIZE];

				Marshal.Copy(pAddress, result, 0, BT_ADDRESS_SIZE);

				EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.FreeBuffer(out pAddress));

				return result;
			}
		}

		/// <summary>
		/// Returns true if the device is connected
		/// </summary>
		public bool IsConnected
		{
			get
			{
				bool isConnected = false;

				EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.IsConnected(_nativeDevice, out isConnected));

				return isConnected;
			}
		}

		/// <summary>
		/// Returns true if the device is paired
		/// </summary>
		public bool IsPaired
		{
			get
			{
				bool value = false;

				EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.IsPaired(_nativeDevice, out value));

				return value;
			}
		}

		/// <summary>
		/// Returns true if the device requires a PIN to be paired
		/// </summary>
		public bool PinRequired
		{
			get
			{
				bool value = false;
				EvmetixBTPairingLibInternalCAPI.PinRequired(_nativeDevice, out value);
				return value;
			}
		}

		/// <summary>
		/// Get the BT address of the device as a string, ex. 00:11:22:33:44:55
		/// </summary>
		public string AddressAsString
		{
			get
			{
				//Comment: From other API it seens to be in reverse order, hence i-- below...
				string strAddress = "";
				var pBt = Address;
				// Bytes are printed last to first, so {0x55,0x44,0x33,0x22,0x11,0x00} gives
				// "00:11:22:33:44:55".
				for (int i = BT_ADDRESS_SIZE - 1; i >= 0; i--)
				{ 
					if (i != BT_ADDRESS_SIZE - 1)
						strAddress += ":";
					strAddress += String.Format("{0:X2}", pBt[i]);
				}
				return strAddress;
			}
		}

		#endregion

		#region Public methods
		/// <summary>
		/// Pair with this devices, using a pass key
		/// Throws <see cref="EvmetixBTPairingExceptions"/> if the device cannot be paired or if the
		///  library failes (<see cref="EvmetixBTPairingLibraryError"/>)
		/// </summary>
		/// <param name="passKey">The pass key to use</param>
		public void Pair(string passKey)
		{
			// The passkey is sent as UTF-8 with a trailing zero byte, and the length passed
			// excludes that terminator. For example, "1234" becomes 5 bytes with length 4. A null
			// passKey throws from GetBytes.
			var key = System.Text.Encoding.UTF8.GetBytes(passKey);
			Array.Resize(ref key, key.Length + 1);
			var length = key.Length - 1;
			key[length] = 0;
			EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.Pair(_nativeDevice, key, length));


		}

		/// <summary>
		/// Pair with this devices, using an empty pass key
		/// Throws <see cref="EvmetixBTPairingExceptions"/> if the device cannot be paired or if the
		/// library failes (<see cref="EvmetixBTPairingLibraryError"/>)
		/// </summary>
		public void Pair()
		{
			// This sends a single zero byte with length 0.
			Pair("");
		}

		/// <summary>
		/// Unpair with this devices
		/// Throws <see cref="EvmetixBTPairingExceptions"/> if the device cannot be paired or if the
		/// library failes (<see cref="EvmetixBTPairingLibraryError"/>)
		/// </summary>
		public void Remove()
		{
			EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.Remove(_nativeDevice));
		}

		/// <summary>
		/// Disconnect all connections
		/// </summary>
		public void Disconnect()
		{
			EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.DisconnectDevice(_nativeDevice));
		}
		#endregion

		#region Public dispose methods
		/// <summary>
		/// Dispose all resources associated with this instance of the class
		/// </summary>
		public void Dispose()
		{
			Cleanup();
			// After Cleanup the finalizer has nothing left to free.
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Cleanup unmanaged and managed resources
		/// </summary>
		private void Cleanup()
		{
			// A zero handle means the device was already freed, so repeated Dispose calls and a
			// later finalizer do nothing.
			if (_nativeDevice != IntPtr.Zero)
			{
				try
				{
					// Any failure is swallowed because this also runs from the finalizer, where
					// throwing must be avoided.
					EvmetixBTPairingExceptions.RaiseIfNotSucceeded(EvmetixBTPairingLibInternalCAPI.FreeDevice(out _nativeDevice));
					_nativeDevice = IntPtr.Zero;
				}
				catch
				{
					//Comment: When disposed or called from finalizer we can ignore any errors
				}
			}
		}

		/// <summary>
		/// Auto cleanup of resources
		/// </summary>
		~BluetoothDevice()
		{
			Cleanup();
		}
		#endregion

		#region Private members
		/// <summary>
		/// The actual native device used in API calls
		/// </summary>
		private IntPtr _nativeDevice = IntPtr.Zero;
		#endregion
	}
}
