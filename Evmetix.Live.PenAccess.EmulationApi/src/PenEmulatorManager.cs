using Evmetix.Live.PenAccess.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    /// <summary>
    /// Performs operations in the emulated API.
    /// </summary>
    public class PenEmulatorManager : IDisposable
    {
        /// <summary>
        /// Fired when a pen is created.
        /// </summary>
        public event PenEmulatorPenCreatedDelegate PenCreated;

        /// <summary>
        /// Fired when an emulated pen is forgotten.
        /// </summary>
        public event PenEmulatorPenForgottenDelegate PenForgotten;

        /// <summary>
        /// Create a instance of the pen emulator manager.
        /// </summary>
        public PenEmulatorManager()
        {

            // The native emulator is created before any handler is registered. The handler
            // registration below needs the handle this call writes into _emulatorManager.
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorCreate("PenEmulatorManager", out this._emulatorManager));

            // The callbacks are held in fields so that the delegates handed to native code stay
            // reachable for as long as this manager lives. A delegate kept only by native code
            // could be collected while native code still calls it.
            this._penCreatedNative = PenCreatedCallback;
            this._penForgottenNative = PenForgottenCallback;
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorSetEventHandlers(
                            this._emulatorManager, _penCreatedNative, this._penForgottenNative, IntPtr.Zero));
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="PenEmulatorManager"/> class.
        /// </summary>
        ~PenEmulatorManager()
        {
            // The finalizer releases the native emulator if Dispose was never called.
            InternalCAPI.EvmetixPenEmulatorRelease(this._emulatorManager);
        }

        public void Dispose()
        {
            InternalCAPI.EvmetixPenEmulatorRelease(this._emulatorManager);
            // Dispose has already released the native emulator, so the finalizer is suppressed to
            // keep it from releasing the handle again.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Returns all created pens.
        /// </summary>
        /// <returns></returns>
        public IPenEmulation[] GetPens()
        {
            List<IPenEmulation> penList = new List<IPenEmulation>();
            // PensHandle copies the pen handles into managed memory. The using block frees the
            // native list when the loop ends, even if building a pen throws.
            using (PensHandle pens = new PensHandle(this._emulatorManager))
            {
                for (UInt32 i = 0, count = pens.Count; i < count; i++)
                {
                    // Each NativePen read of NativeHandle retains the native pen, so every
                    // PenEmulationImpl built here gets its own reference to that pen.
                    NativePen np = new NativePen(pens[i]);
                    penList.Add(new PenEmulationImpl(np.NativeHandle,np.ConnectionType, np.IsConnected, np.PenSerial));
                }
            }
            return penList.ToArray();
        }

        /// <summary>
        /// Creates a pen emulator.
        /// </summary>
        /// <param name="type">Pen type</param>
        /// <param name="connectionType">Initial connection type (def: not connected)</param>
        /// <returns>The emulator pen created.</returns>
        public IPenEmulation CreatePen(PenType type, PenEmulatorPenConnectionType connectionType = PenEmulatorPenConnectionType.NotConnected)
        {
            // A new pen is created on this manager's native emulator. Its type and initial
            // connection are passed straight through.
            return new PenEmulationImpl(this._emulatorManager, type, connectionType);
        }

        /// <summary>
        /// Removes a pen from the emulator manager.
        /// </summary>
        /// <param name="pen">The pen to remove</param>
        public void RemovePen(IPenEmulation pen)
        {
            // A connected pen is disconnected before it is forgotten. Any failure to disconnect is
            // swallowed so that removal still goes ahead.
            if (pen.Connected())
            {
                try
                {
                    pen.SimulateDisconnect();
                }
                catch { }
            }

            // Only pens that implement IPenRemovable are forgotten. For any other IPenEmulation,
            // removal stops after the disconnect.
            IPenRemovable penEx = pen as IPenRemovable;
            if (penEx != null)
                penEx.ForgetPen();
        }

        /// <summary>
        /// Gets the speed of the transfer of upgrade files and stroke sessions between the desktop and the pen. 
        /// This is only emulated and will only have an effect when transfer of data is made.
        /// </summary>
        /// <returns>The transfer speed.</returns>
        public double GetTransferSpeed()
        {
            // The value returned is fixed at 1.0, whatever was passed to SetTransferSpeed.
            return 1.0;
        }

        /// <summary>
        /// Sets the speed of the transfer of upgrade files and stroke sessions between the desktop and the pen. 
        /// This is only emulated and will only have an effect when transfer of data is made.
        /// </summary>
        /// <param name="transferSpeed">The transfer speed.</param>
        public void SetTransferSpeed(double transferSpeed)
        {
        }


        /// <summary>
        /// called back by native code.
        /// </summary>
        /// <param name="serial"></param>
        /// <param name="param"></param>
        private void PenCreatedCallback(IntPtr serial, IntPtr param)
        {
            // The serial string is read without being freed, so its memory stays owned by native
            // code. The event is raised only when at least one handler is attached.
            if (this.PenCreated != null)
                this.PenCreated(Evmetix.Live.PenAccess.Common.Util.ExtractStringWithoutFree(serial));
        }

        /// <summary>
        /// called back by native code.
        /// </summary>
        /// <param name="serial"></param>
        /// <param name="param"></param>
        private void PenForgottenCallback(IntPtr serial, IntPtr param)
        {
            // As with PenCreated, native code keeps ownership of the serial pointer. The string is
            // only copied out.
            if (this.PenForgotten != null)
                this.PenForgotten(Evmetix.Live.PenAccess.Common.Util.ExtractStringWithoutFree(serial));
        }

        private UInt32 _emulatorManager;
        private InternalCAPI.PenEmulatorPenCreatedCallback _penCreatedNative;
        private InternalCAPI.PenEmulatorPenForgottenCallback _penForgottenNative;
    }

    /// <summary>
    /// This is a snapshot of the pen handles known to one emulator manager at construction time. It
    /// owns the native list until it is disposed or finalized.
    /// </summary>
    internal class PensHandle : IDisposable
    {
        internal PensHandle(uint emulatorManagerHandle)
        {
            // Both the native pointer and the count come from one native call, and the count sizes
            // the managed copy.
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorGetPens(emulatorManagerHandle, out this._pensNative, out this._count));
            _pens = new int[_count];
            // An empty list skips the copy, leaving Count at 0 and the array empty.
            if (_count > 0)
                Marshal.Copy(_pensNative, _pens, 0, (int)_count);
        }

        ~PensHandle()
        {
            // The finalizer frees the native list only when Dispose was never called.
            InternalCAPI.EvmetixPenEmulatorPensFree(ref this._pensNative);
        }

        public void Dispose()
        {
            InternalCAPI.EvmetixPenEmulatorPensFree(ref this._pensNative);
            System.GC.SuppressFinalize(this);
        }

        internal UInt32 Count { get { return this._count; } }

        /// <summary>
        /// An index at or above Count throws IndexOutOfRangeException from the array. The stored
        /// int is reinterpreted as an unsigned handle.
        /// </summary>
        internal UInt32 this[UInt32 i] { get { return (UInt32)this._pens[i]; } }

        private IntPtr _pensNative;
        private UInt32 _count;
        private int[] _pens;
    }
}
