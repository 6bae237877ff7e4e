/*
 * Static entry point to the native APD library for loading and unloading pad files, listing the
 * loaded pads and reading the API version. The unload methods first force a full collection and
 * wait for finalizers, so wrappers that are no longer reachable free their native handles before
 * the native side unloads. LoadPad raises PadLoaded with the path only after the native load
 * succeeds.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Evmetix.nApdApi
{
    public delegate void PadHandler(string padFile);

    public static class ApdManager
    {

        public static void UnloadAllPads()
        {
            // Finalizers of unreachable wrappers free their handles here, before the unload call
            // below, rather than at some later point.
            GC.Collect();
            GC.WaitForPendingFinalizers();

            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdUnloadAllPads());
        }

        public static void UnloadPad(string padfile)
        {
            GC.Collect();
            GC.WaitForPendingFinalizers();

            byte[] padFileUTF8 = UtfConvert.StringToUtf8(padfile);

            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdUnloadPad(padFileUTF8));
        }

        private static PadHandler _PadLoaded;

        public static event PadHandler PadLoaded
        {
            // Synchronized accessors on a static event lock on the ApdManager type, so adding and
            // removing handlers from several threads is serialized.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _PadLoaded += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _PadLoaded -= value;
            }
        }

        public static void LoadPad(string padfile)
        {
            byte[] padFileUTF8 = UtfConvert.StringToUtf8(padfile);

            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdLoadPad(padFileUTF8));
            if (_PadLoaded != null)
            {
                _PadLoaded(padfile);
            }
        }

        public static string[] GetLoadedPadFiles()
        {
            int itemLen;
            uint count;
            IntPtr buff = new IntPtr();
            buff = IntPtr.Zero;
            // The first call passes a null buffer and only reports the count and the fixed length
            // of each item.
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetLoadedPadFiles(buff, out itemLen, out count));
            if (count == 0)
            {
                return new string[0];
            }

            string[] pads = new string[count];

            // Builds an unmanaged array of count pointers, each pointing to its own itemLen-byte
            // block; for 2 pads of length 260, that is 2 pointers plus two 260-byte blocks.
            IntPtr wrapperbuf = Marshal.AllocHGlobal((int)(count * Marshal.SizeOf(typeof(IntPtr))));
            IntPtr[] buf = new IntPtr[count];

            try
            {
                for (int i = 0; i < count; i++)
                {
                    buf[i] = Marshal.AllocHGlobal(itemLen);
                }

                Marshal.Copy(buf, 0, wrapperbuf, (int)count);
                APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetLoadedPadFiles(wrapperbuf, out itemLen, out count));

                for (int i = 0; i < count; i++)
                {
                    byte[] data = new byte[itemLen];
                    Marshal.Copy(buf[i], data, 0, itemLen);
                    pads[i] = UtfConvert.GetUtf8String(data);
                }

                return pads;
            }
            finally
            {
                // Runs even when the second call throws, so every block and the pointer array are
                // released.
                for (int i = 0; i < count; i++)
                {
                    Marshal.FreeHGlobal(buf[i]);
                }
                Marshal.FreeHGlobal(wrapperbuf);
            }

        }

        public static String GetApiVersion()
        {
            int strlen;
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetApiVersion(null, out strlen));
            byte[] buffer = new byte[strlen];
            APDException.RaiseIfNotSucceeded(ApdApiInternalCAPI.apdGetApiVersion(buffer, out strlen));
            return UtfConvert.GetUtf8String(buffer);
        }

    }
}
