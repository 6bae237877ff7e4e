/*
 * Wraps one native emulated pen handle: the constructor reads the pen's serial and its connection
 * list once through the native C API, copies both into managed fields and frees the native
 * buffers, so later property reads use the cached copies.
 */
using System;
using System.Linq;
using Evmetix.Live.Common;
using System.Runtime.InteropServices;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    internal class NativePen
    {
        internal NativePen(uint nativeHandle)
        {
            this._nativeHandle = nativeHandle;

            IntPtr serialNative;
            // Throws if the native call fails; the ANSI string is copied into managed memory
            // before the native buffer is freed, so the serial stays valid.
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenGetSerial(nativeHandle, out serialNative));
            this._penSerial = Marshal.PtrToStringAnsi(serialNative);
            InternalCAPI.EvmetixPenEmulatorFree(serialNative);

            IntPtr connections;
            UInt32 count;
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenGetConnections(nativeHandle, out connections, out count));
            _connections = new int[count];
            // When count is zero the copy is skipped and the array stays empty, which IsConnected
            // and ConnectionType treat as not connected.
            if (count > 0)
                Marshal.Copy(connections, _connections, 0, (int)count);
            InternalCAPI.EvmetixPenEmulatorPenConnectionsFree(ref connections);
        }

        internal string PenSerial { get { return this._penSerial; } }

        internal bool IsConnected { get { return _connections.Length != 0; } }

        internal PenEmulatorPenConnectionType ConnectionType
        {
            get
            {
                PenEmulatorPenConnectionType result = PenEmulatorPenConnectionType.NotConnected;
                if (_connections.Length != 0)
                    result = (PenEmulatorPenConnectionType)_connections.First();

                return result;
            }
        }

        /// <summary>
        /// Each read passes the stored handle through the native retain call and returns that
        /// call's result.
        /// </summary>
        internal uint NativeHandle
        { get { return InternalCAPI.EvmetixPenEmulatorPenRetain(this._nativeHandle); } }

        private int[] _connections;
        private UInt32 _nativeHandle;
        private string _penSerial = string.Empty;
    }
}
