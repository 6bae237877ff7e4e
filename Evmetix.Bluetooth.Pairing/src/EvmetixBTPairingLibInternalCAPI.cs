/*
 * Declares the native entry points of the pairing library that BluetoothService calls. Each
 * returns an int status, which callers either pass to
 * EvmetixBTPairingExceptions.RaiseIfNotSucceeded or compare with 0, matching API_OK. Lists come
 * back as unmanaged pointers plus a count, and the caller must hand each pointer back to the
 * matching Free function once it has copied the data.
 */
using System;
using System.Runtime.InteropServices;

namespace Evmetix.Bluetooth.Pairing
{
	/// <summary>
	/// Has no access modifier, so it is internal and these imports are reachable only from this
	/// assembly, even the two marked public.
	/// </summary>
	class EvmetixBTPairingLibInternalCAPI
	{
		/// <summary>
		/// Given without an extension; DllImport adds the platform's usual library suffix when it
		/// looks the file up.
		/// </summary>
		internal const String EvmetixBTPairingDllName = "EvmetixBTPairingLib";

		/// <summary>
		/// ExactSpelling means the runtime looks for this exact export name and adds no A or W
		/// suffix. UnmanagedType.I1 reads the native bool as one byte.
		/// </summary>
		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairBTEnabled", ExactSpelling = true)]
		internal static extern int IsBTEnabled( [MarshalAs( UnmanagedType.I1 )] out bool IsBTEnabled );

		/// <summary>
		/// searchType is the BTPairingModuleSearchType value cast to int. devices receives an array
		/// of count device pointers, which GetListOfDevices copies out.
		/// </summary>
		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairScanDevices", ExactSpelling = true)]
		internal static extern int ScanDevices( out IntPtr devices, out int count, [In] int searchType );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairGetPairedDevices", ExactSpelling = true)]
		internal static extern int GetPairedDevices( out IntPtr devices, out int count, [In] int searchType );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairStopScanning", ExactSpelling = true)]
		internal static extern int StopScanning();

		/// <summary>
		/// The pass key is passed as a pointer to the array's first byte, so length must give the
		/// number of bytes to read.
		/// </summary>
		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairPair", ExactSpelling = true)]
		internal static extern int Pair( [In] IntPtr device, [MarshalAs( UnmanagedType.LPArray )] [In] byte[] passKey, [In] int length );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairRemove", ExactSpelling = true)]
		internal static extern int Remove( [In] IntPtr device );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairIsConnected", ExactSpelling = true)]
		internal static extern int IsConnected( [In] IntPtr device, [MarshalAs( UnmanagedType.I1 )] out bool isConnected );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairIsPaired", ExactSpelling = true)]
		internal static extern int IsPaired( [In] IntPtr device,  [MarshalAs( UnmanagedType.I1 )] out bool isPaired);

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairPinRequired", ExactSpelling = true)]
		internal static extern int PinRequired( [In] IntPtr device, [MarshalAs( UnmanagedType.I1 )] out bool pinRequired );
		
		/// <summary>
		/// Returns a raw pointer rather than a marshalled string, so the caller must convert the
		/// native text itself.
		/// </summary>
		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairGetDeviceName", ExactSpelling = true)]
		internal static extern int GetDeviceName( [In] IntPtr device, out IntPtr name );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairGetDeviceAddress", ExactSpelling = true)]
		internal static extern int GetDeviceAddress( [In] IntPtr device, out IntPtr address );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairFreeDevice", ExactSpelling = true)]
		internal static extern int FreeDevice( out IntPtr device );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairFreeDevices", ExactSpelling = true)]
		internal static extern int FreeDevices( out IntPtr devicesArray );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairFreeBuffer", ExactSpelling = true)]
		internal static extern int FreeBuffer( out IntPtr buffer );

		[DllImport(EvmetixBTPairingDllName, CallingConvention = CallingConvention.Cdecl, EntryPoint = "abtpairDisconnectDevice", ExactSpelling = true)]
		internal static extern int DisconnectDevice( [In] IntPtr device );

		/// <summary>
		/// Returns one contiguous block of LocalDeviceInfo structs. The caller steps through it by
		/// Marshal.SizeOf; with a 24-byte struct, entry 2 starts at offset 48.
		/// </summary>
		[DllImport(EvmetixBTPairingDllName, EntryPoint = "abtpairGetLocalDevices", CharSet = CharSet.Unicode, ExactSpelling = true, CallingConvention =CallingConvention.Cdecl)]
		public static extern int GetLocalDevices(out IntPtr pDevices, out int size);

		/// <summary>
		/// Takes the same pointer GetLocalDevices returned, after every struct has been copied out.
		/// </summary>
		[DllImport(EvmetixBTPairingDllName, EntryPoint = "abtpairFreeLocalDevices", CharSet = CharSet.Unicode, ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
		public static extern int btFreeLocalDevices(ref IntPtr pDevices);
	}
}
