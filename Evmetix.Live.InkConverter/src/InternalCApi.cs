/*
 * Declares the cdecl entry points of the native converter library, bound by exact export name.
 * Conversion calls take the input bytes and their length, and return a status code plus a natively
 * allocated buffer and its length through out parameters. Each returned buffer must go back
 * through the matching free function.
 */
using System.Runtime.InteropServices;
using System;

namespace Evmetix.Live.InkConverter
{
  internal class InternalCApi
  {
    const string NativeLibraryName = "InkConverterAPI.dll";

    // Convert STF-data
    [DllImport(NativeLibraryName, ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
    internal static extern InkConverterErrorCode InkConverterConvertStfToPgc(byte[] stfData, uint stfDataLen, out IntPtr pgcData, out uint pgcDataLen);

    /// <summary>
    /// The Ex form adds the option bits and a pointer to the brand text; pgcDataLen is a byte
    /// count.
    /// </summary>
    [DllImport(NativeLibraryName, ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
    internal static extern InkConverterErrorCode InkConverterConvertStfToPgcEx(byte[] stfData, uint stfDataLen, ConversionOptions options, IntPtr penBrand, out IntPtr pgcData, out uint pgcDataLen);

    [DllImport(NativeLibraryName, ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
    internal static extern InkConverterErrorCode InkConverterConvertAuthenticatedStfToPgcs(byte[] stfData, uint stfDataLen, out IntPtr authData, out uint authDataSize);

    /// <summary>
    /// Here authDataSize counts AuthenticatedData entries, and each entry holds its own PGC buffer
    /// that is released separately from the array.
    /// </summary>
    [DllImport(NativeLibraryName, ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
    internal static extern InkConverterErrorCode InkConverterConvertAuthenticatedStfToPgcsEx(byte[] stfData, uint stfDataLen, ConversionOptions options, IntPtr penBrand, out IntPtr authData, out uint authDataSize);

    // Destructors
    [DllImport(NativeLibraryName, ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
    internal static extern InkConverterErrorCode InkConverterFreePgcData(ref IntPtr data);

    /// <summary>
    /// Frees the entry array returned by the authenticated conversion; each entry's PGC buffer goes
    /// through InkConverterFreePgcData instead.
    /// </summary>
    [DllImport(NativeLibraryName, ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
    internal static extern InkConverterErrorCode InkConverterFreePgcAuthenticatedData(ref IntPtr data);
  }
}
