/*
 * Converts STF ink data from a stream into PGC output through the native converter, either as one
 * stream or as a dictionary of streams keyed by MAC address. Both public methods first buffer the
 * whole input with StreamToByteArray. They then pass it to the native call with the options and a
 * brand pointer, and turn any non-OK code into an InkConverterException. Finally they copy the
 * native buffers into managed MemoryStreams and release the native memory.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;

namespace Evmetix.Live.InkConverter
{
  /// <summary>
  /// Values mirror the native return codes: OK is 0 and the rest count up implicitly, so
  /// WRONG_ARGUMENT is 1 and UNDEFINED_ERROR is 8.
  /// </summary>
  public enum InkConverterErrorCode : int
  {
    OK = 0, // succesful operation
    WRONG_ARGUMENT, // some argument values are not acceptable
    BAD_FORMAT, // some input has a wrong format
    ENCRYPTED_DATA, // encrypted data given to an operation that can't decrypt it
    NO_SUCH_PROPERTY, // no such property (range)
    API_FAIL, // API failure: unexpected state of internal data, etc.
    INVALIDPAGEADDRESS, // returned packet had an invalid page address
    PGC_CREATION_FAILED, // it was not possible to create a Pgc xml
    UNDEFINED_ERROR, // should not happen
  }

  /// <summary>
  /// Values are powers of two so they can be combined with |; for example IgnoreUtilityPidgets |
  /// NoPenletIdStrokes passes 3 to the native side.
  /// </summary>
  public enum ConversionOptions {
    NoOptions = 0,
    IgnoreUtilityPidgets = 1,
    NoPenletIdStrokes = 2,
    StfToPgc11and2to1 = 4,
  }

  /// <summary>
  /// Sequential layout matches one element of the array the native side returns; with default
  /// packing it is 24 bytes in a 64-bit process and 16 in a 32-bit one, and that size is the stride
  /// used when walking the array.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  internal struct AuthenticatedData {
    internal UInt64 MacAddress;
    internal uint PgcDataLength;
    internal IntPtr PgcData;
  }

  public static class InkConverter
  {
    public static System.IO.MemoryStream ConvertStfToPgc11(System.IO.Stream stf2, ConversionOptions conversionOptions = ConversionOptions.NoOptions, string penBrand = null)
    {
      byte[] byteInput = StreamToByteArray(stf2, penBrand);

      // The brand wrapper's Ptr is handed to the native call, and the using block disposes the
      // wrapper only after the results are copied.
      using (Utf8String branding = new Utf8String(penBrand)) {
        IntPtr mem = IntPtr.Zero;
        uint len = 0;
        
        // Throws before any copy if the native code is not OK, so nothing is freed on that path.
        InkConverterException.RaiseIfNotSucceeded(
          InternalCApi.InkConverterConvertStfToPgcEx(byteInput, (uint)byteInput.Length, conversionOptions, branding.Ptr, out mem, out len));
        
        // The native buffer is copied into managed memory before it is freed, so the returned
        // stream does not depend on native memory.
        byte[] byteOutput = new byte[len];
        Marshal.Copy(mem, byteOutput, 0, (int)len);
        
        InternalCApi.InkConverterFreePgcData(ref mem);
  
        return new System.IO.MemoryStream(byteOutput);
      }
    }
    public static Dictionary<UInt64, System.IO.MemoryStream> ConvertAuthenticatedStfToPgcs(System.IO.Stream stf2, ConversionOptions conversionOptions = ConversionOptions.NoOptions, string penBrand = null)
    {
      byte[] byteInput = StreamToByteArray(stf2, penBrand);
      var output = new Dictionary<UInt64, System.IO.MemoryStream>();
      using (Utf8String branding = new Utf8String(penBrand))
      {
        IntPtr mem;
        uint len; 
        InkConverterException.RaiseIfNotSucceeded(
          InternalCApi.InkConverterConvertAuthenticatedStfToPgcsEx(byteInput, (uint)byteInput.Length, conversionOptions, branding.Ptr, out mem, out len));

        // len counts AuthenticatedData entries, not bytes; entry i sits at mem + i * structSize,
        // so on 64-bit entry 2 starts 48 bytes in.
        for (int i = 0; i < (long)len; ++i)
        {
          int structSize = Marshal.SizeOf(typeof(AuthenticatedData));
          var data = (AuthenticatedData)Marshal.PtrToStructure(new IntPtr(mem.ToInt64() + i * structSize), typeof(AuthenticatedData));
          // Entries with no PGC bytes are skipped and get no dictionary key; a repeated MacAddress
          // overwrites the earlier stream.
          if (data.PgcDataLength > 0)
          {
            byte[] result = new byte[data.PgcDataLength];
            Marshal.Copy(data.PgcData, result, 0, (int)data.PgcDataLength);
            output[data.MacAddress] = new System.IO.MemoryStream(result);
            InternalCApi.InkConverterFreePgcData(ref data.PgcData);
          }
        }
      
        // Releases the entry array itself, after each entry's own PGC buffer was handled in the
        // loop.
        InternalCApi.InkConverterFreePgcAuthenticatedData(ref mem);
        return output;
      }
    }

    /// <summary>
    /// Validates the arguments, then reads the stream from its current position to the end into a
    /// byte array.
    /// </summary>
    private static byte[] StreamToByteArray(System.IO.Stream stf2, string penBrand)
    {
      if (stf2 == null)
      {
        throw new System.ArgumentException("Stf file stream is null or empty.");
      }

      // The limit is 128 UTF-16 chars and is checked before the stream is read; a null brand is
      // allowed.
      if ((penBrand != null) && (penBrand.Length > 128))
      {
        throw new System.ArgumentException("Name is too long.");
      }

      byte[] byteInput = null;
      using (var ms = new System.IO.MemoryStream())
      {
        stf2.CopyTo(ms);
        byteInput = ms.ToArray();
      }

      // A stream already at its end yields zero bytes and is rejected with the same message as a
      // null stream.
      if ((byteInput == null) || (byteInput.Length == 0))
      {
         throw new System.ArgumentException("Stf file stream is null or empty.");       
      }
      return byteInput;
    }
  }

  public class InkConverterException : Exception
  {
    InkConverterErrorCode _code;
    internal InkConverterException(InkConverterErrorCode code, string message)
      : base(message)
    {
      _code = code;
    }

    /// <summary>
    /// The message is the enum name, such as BAD_FORMAT, while ErrorCode keeps the code value for
    /// callers.
    /// </summary>
    internal static void RaiseIfNotSucceeded(InkConverterErrorCode result)
    {
      if (result != InkConverterErrorCode.OK)
      {
        throw new InkConverterException(result, result.ToString());
      }
    }

    public InkConverterErrorCode ErrorCode
    {
      get { return _code; }
    }
  }
}
