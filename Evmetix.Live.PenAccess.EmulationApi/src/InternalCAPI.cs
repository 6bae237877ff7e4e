/*
 * Declares the native pen emulator's C functions for P/Invoke, all using the cdecl convention and
 * loaded from one library name. The emulator and each pen are identified by UInt32 handles that
 * Create and CreatePen return through out parameters, and every later call takes one of them.
 * Arrays and strings that the native side hands back arrive as raw IntPtr values, so callers must
 * read and release them themselves.
 */
using System;
using System.Runtime.InteropServices;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    /// <summary>
    /// P/Invoke declarations of the native pen emulator (libEvmetixPenEmulator). Every function
    /// returns a status, 0 on success; handles are small numbers the native side hands out.
    /// </summary>
    internal static class InternalCAPI
    {
        /// <summary>
        /// Given without a prefix or extension, so the runtime can probe for the platform's own
        /// file name for the library.
        /// </summary>
        private const string Lib = "EvmetixPenEmulator";

        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        internal delegate void PenEmulatorPenCreatedCallback(IntPtr serial, IntPtr param);

        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        internal delegate void PenEmulatorPenForgottenCallback(IntPtr serial, IntPtr param);

        /// <summary>
        /// LPStr copies the name into a null-terminated ANSI buffer, which the marshaller frees
        /// after the call; the new emulator's handle comes back through the out parameter.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorCreate([MarshalAs(UnmanagedType.LPStr)] string name, out UInt32 emulator);

        /// <summary>
        /// The marshaller keeps these delegates alive only for the duration of this call, so the
        /// caller must hold references to them for as long as native code may invoke them.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorSetEventHandlers(UInt32 emulator, PenEmulatorPenCreatedCallback penCreated,
            PenEmulatorPenForgottenCallback penForgotten, IntPtr param);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorRelease(UInt32 emulator);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorGetPens(UInt32 emulator, out IntPtr pens, out UInt32 count);

        /// <summary>
        /// Takes the pointer by ref, so the native side can write to the caller's variable as well
        /// as release the array.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern void EvmetixPenEmulatorPensFree(ref IntPtr pens);

        /// <summary>
        /// pid and vid are 16-bit, the width of USB product and vendor ids.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorCreatePen(UInt32 emulator, [MarshalAs(UnmanagedType.LPStr)] string serial,
            UInt16 pid, UInt16 vid, out UInt32 pen);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern void EvmetixPenEmulatorFree(IntPtr memory);

        /// <summary>
        /// Returns a UInt32 rather than an int status.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern UInt32 EvmetixPenEmulatorPenRetain(UInt32 pen);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenRelease(UInt32 pen);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenGetSerial(UInt32 pen, out IntPtr serial);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenGetPID(UInt32 pen, out UInt16 pid);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenGetConnections(UInt32 pen, out IntPtr connections, out UInt32 count);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern void EvmetixPenEmulatorPenConnectionsFree(ref IntPtr connections);

        /// <summary>
        /// The enum is passed as its underlying int, so the values 0, 1 and 2 reach native code
        /// unchanged.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenAttach(UInt32 pen, PenEmulatorPenConnectionType connection);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenDetach(UInt32 pen, PenEmulatorPenConnectionType connection);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenForget(UInt32 pen);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenPutObjectWithPath(UInt32 pen, [MarshalAs(UnmanagedType.LPStr)] string name,
            [MarshalAs(UnmanagedType.LPStr)] string path);

        /// <summary>
        /// The byte array reaches native code as a pointer to its first element and carries no
        /// length of its own, so length must not exceed data.Length.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenPutBinaryObject(UInt32 pen, [MarshalAs(UnmanagedType.LPStr)] string name,
            byte[] data, UInt32 length);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenPutJsonObject(UInt32 pen, [MarshalAs(UnmanagedType.LPStr)] string name,
            [MarshalAs(UnmanagedType.LPStr)] string json);

        /// <summary>
        /// The JSON comes back as a raw pointer, which the marshaller neither decodes nor frees.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenGetJsonObject(UInt32 pen, [MarshalAs(UnmanagedType.LPStr)] string name, out IntPtr json);

        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenDeleteObject(UInt32 pen, [MarshalAs(UnmanagedType.LPStr)] string name);

        /// <summary>
        /// As with PutBinaryObject, length is the count of bytes the native side reads from data.
        /// </summary>
        [DllImport(Lib, CallingConvention = CallingConvention.Cdecl)]
        internal static extern int EvmetixPenEmulatorPenSendNotification(UInt32 pen, byte[] data, UInt32 length);
    }
}
