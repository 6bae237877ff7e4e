/*
 * Wraps a native emulated-pen handle behind the pen emulation interfaces, passing each operation
 * to InternalCAPI and turning non-success results into PenEmulatorException. A pen is either
 * created fresh in the emulator under a newly reserved id, or wrapped around an existing handle
 * whose type is read back from its PID. Both paths lock the id in SerialGenerator, and Dispose
 * releases that id together with the native handle. Connection state is a local flag, and equality
 * and hashing use the id string.
 */
using Evmetix.Live.Common;
using Evmetix.Live.PenAccess.Common;

namespace Evmetix.Live.PenAccess.EmulationApi
{
    internal class PenEmulationImpl : IPenEmulation, ILowLevelPenEmulation, IPenTransferSpeed, IPenRemovable, System.IDisposable
    {
        private readonly PenId _penId;
        
        private readonly PenEmulatorPenConnectionType _connection;
        private readonly PenType _penType;
        private readonly string _penIdAsString;
        /// <summary>
        /// Volatile, so a write made on one thread (attach, detach or MarkConnection) is seen by
        /// Connected on another.
        /// </summary>
        private volatile bool _connected;
        private readonly uint _penHandle;

        public PenEmulationImpl(           
            uint penEmulator,
            PenType penType,
            PenEmulatorPenConnectionType connection)
        {
            _connection = connection;
            _penType = penType;
            // The id is locked before the native create call, so it is already reserved while the
            // emulator builds the pen.
            _penId = new PenId(SerialGenerator.NextFreePenId());
            _penIdAsString = _penId.ToString();
            SerialGenerator.LockPenId(_penId.ToNumber());
            // The pen's PID comes from its type, together with the fixed vendor id, and the native
            // call writes the new handle into _penHandle.
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorCreatePen(penEmulator, _penIdAsString, EmuPenUtils.PenTypeToPid(penType),
                                           EmuPenUtils.VendorID, out _penHandle));
        }

        // Constructor is used when created a pen from an existing penhandle, like from handleevent
        public PenEmulationImpl(uint penHandle, PenEmulatorPenConnectionType connection,bool connected,string penId)
        {
            _penHandle = penHandle;
            _connection = connection;
            _connected = connected;
            ushort pid;
            // The pen type is not passed in here; it is worked out from the PID the native handle
            // reports.
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenGetPID(penHandle, out pid));
            _penType = EmuPenUtils.PidToPenType(pid);
            _penId = new PenId(penId);
            _penIdAsString = _penId.ToString();
            SerialGenerator.LockPenId(_penId.ToNumber());
        }

        ~PenEmulationImpl()
        {
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Runs from both Dispose and the finalizer. It frees the reserved id if one was set, then
        /// releases the native handle.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_penId != null)
                SerialGenerator.ReleasePenId(_penId.ToNumber());
            InternalCAPI.EvmetixPenEmulatorPenRelease(_penHandle);
        }

        public string GetId()
        {
            return _penIdAsString;
        }

        public void SimulateConnect()
        {
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenAttach(_penHandle, _connection));
            _connected = true;
        }

        public void SimulateDisconnect()
        {
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenDetach(_penHandle, _connection));
            _connected = false;
        }

        public bool Connected()
        {
            return _connected;
        }

        /// <summary>
        /// Changes only the local flag and makes no attach or detach call.
        /// </summary>
        internal void MarkConnection(bool val)
        {
            _connected = val;
        }

        public void SetStrokes(PenData[] data)
        {
            // Only data[0] is used. Its file path is stored under the fixed object name
            // strokes.stf2, which RemoveStrokes deletes.
            if (data == null || data.Length == 0)
                throw new LibraryException(LIBRARY_ERROR.ILLEGAL_PARAMETER);
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenPutObjectWithPath(_penHandle, "strokes.stf2", data[0].Data.FilePath));
        }

        public void AddFile(string id, string path)
        {
            if (!System.IO.File.Exists(path))
                throw new LibraryException(LIBRARY_ERROR.ILLEGAL_PARAMETER);
            // The whole file is loaded into memory and stored as a binary object under id.
            byte[] bytes = System.IO.File.ReadAllBytes(path);
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenPutBinaryObject(_penHandle, id, bytes, (uint)bytes.Length));
        }

        public void RemoveStrokes()
        {
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenDeleteObject(_penHandle, "strokes.stf2"));
        }

        public void SendNotification(byte[] notificationData)
        {            
            // notificationData must not be null, because its Length is read to pass the size.
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenSendNotification(_penHandle, notificationData, (uint)notificationData.Length));
        }

        public PenType GetPenType()
        {
            return _penType;
        }

        public System.IO.Stream Get(string id)
        {
            System.IntPtr jsonPtr;
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenGetJsonObject(_penHandle, id, out jsonPtr));
            // The native string is copied into a managed string first, so the buffer can then be
            // freed through the emulator's own free function.
            var tmpString = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(jsonPtr);
            InternalCAPI.EvmetixPenEmulatorFree(jsonPtr);
            return new System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(tmpString));
        }

        public void Set(string id, System.IO.Stream data)
        {
            // data.Length needs a stream that reports its length. Read may return fewer bytes than
            // asked, so the loop keeps going; for example, a length of 10 might arrive as 6 and
            // then 4. Only the first total bytes are decoded.
            byte[] tmp = new byte[data.Length];
            int total = 0, n;
            while (total < tmp.Length && (n = data.Read(tmp, total, tmp.Length - total)) > 0)
                total += n;
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenPutJsonObject(_penHandle, id, System.Text.Encoding.UTF8.GetString(tmp, 0, total)));
        }

        public void Remove(string id)
        {
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenDeleteObject(_penHandle, id));
        }

        public void ForgetPen()
        {
            PenEmulatorException.RaiseIfNotSucceeded(InternalCAPI.EvmetixPenEmulatorPenForget(_penHandle));
        }

        /// <summary>
        /// The requested speed is ignored, and Get reports Normal.
        /// </summary>
        public void Set(PenTransferSpeed speed)
        {
            // Do nothing
        }

        public PenTransferSpeed Get()
        {
            return PenTransferSpeed.Normal;
        }

        public override bool Equals(object o)
        {
            // Any IPenEmulation with the same id counts as equal, so two wrappers of one pen
            // compare equal. GetHashCode uses the same string so the two stay consistent.
            var impl = o as IPenEmulation;
            if (impl == null)
                return false;
            return impl.GetId() == _penIdAsString;
        }

        public override int GetHashCode()
        {
            return _penIdAsString.GetHashCode();
        }
    }
}
