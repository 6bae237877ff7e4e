/*
 * Tracks the strokes of one pen writing live, on top of the saved stroke buffer kept by
 * LocalStrokes. A stroke is built through ActiveStroke, and FinalizeStroke moves it into a Pgc.
 * DropToSavedBuffer, also run by StoreToDisk, flushes the Pgc into the base buffer and starts a
 * new empty Pgc. HasStrokes and StrokeSize combine both stores. The owning
 * InteractiveStrokesManager is told when dropped data changes and drops the entry once a
 * disconnected pen has no data left.
 */
using System;
using Evmetix.nPGCAdapter;
using EvmetixGenericStreamer;
using Evmetix.LogInterface;

namespace penDirectorLogic {
    internal class InteractivePgc : LocalStrokes {

        Pgc _pgc;
        PenStroke _activeStroke;
        bool _connected;
        InteractiveStrokesManager _isManager;
        protected object _isSynchObject = new Object();

        public InteractivePgc (InteractiveStrokesManager isManager, ILogger logger, byte[] strokeData)
            : base(logger, strokeData) {

            _isManager = isManager;
            // Serial, system time and product name come from the dropped data that the base
            // constructor stored.
            CreatePgc(_penSerial, _strokeData.GetSystemTime(), _strokeData.GetProductName());
        }

        public InteractivePgc(InteractiveStrokesManager isManager, ILogger logger, String penSerial, long time, String productName)
            : base(logger, penSerial) {

            _isManager = isManager;
            _logger = logger;

            CreatePgc(penSerial, time, productName);
        }

        private void CreatePgc(String penSerial, long time, String productName) {

            lock (_internalSynchObject) {
                _penSerial = penSerial;
                // The serial, creation time and product name given here are copied into each
                // replacement Pgc by Reset and DropToSavedBuffer.
                _pgc = new Pgc(penSerial, 1280, time, productName);
            }
        }

        new public static string Ext { get { return LocalStrokes.isExt; } }

        public bool Connected {
            get {
                return _connected;
            }
            set {
                _connected = value;
            }
        }

        public new PenDataWrapper DroppedData {
            get {
                return _strokeData;
            }
            set {
                lock (_internalSynchObject) {
                    _strokeData = value;
                }
                // The manager is notified before the removal check, so it hears of the change even
                // when the entry is removed next.
                _isManager.NotifyPenStateChanged(_penSerial);

                // The entry is removed only for a disconnected pen with strokes in neither the
                // dropped data nor the Pgc. A connected pen keeps its entry even when empty.
                if (_connected == false) {
                    if (_strokeData == null || _strokeData.HasStrokes() == false) {
                        if (_pgc == null || _pgc.HasStrokes == false) {
                            // no data at all - remove item
                            _isManager.RemoveFromList(_penSerial);
                        }
                    }
                }
            }
        }

        public Pgc PGC {
            get { return _pgc; }
        }

        public override Boolean HasStrokes {
            get {
                lock (_isSynchObject) {
                    if (_pgc != null && _pgc.HasStrokes) {
                        return true;
                    }
                }
                // Live strokes are checked first; without them the saved buffer decides.
                return base.HasStrokes;
            }
        }

        public override int StrokeSize {
            get {
                int bufferSize = base.StrokeSize;

                lock (_isSynchObject) {
                    if (_pgc != null && _pgc.HasStrokes) {
                        // Example: 100 bytes in the base buffer and a 40 byte Pgc buffer give 140.
                        // An empty Pgc adds nothing.
                        bufferSize += _pgc.GetPGCBuffer().Length;
                    }
                }

                return bufferSize;
            }
        }

        public PenStroke ActiveStroke {
            get {
                // Created on demand, so after FinalizeStroke clears it the next access starts a
                // fresh stroke.
                if (_activeStroke == null) {
                    _activeStroke = new PenStroke();
                }
                return _activeStroke;
            }
        }

        public ISInfo GetFullInfo(PenManagerClass gspm) {
            ISInfo penInfo = new ISInfo();

            lock (_isSynchObject) {
                try {
                    penInfo.penSerial = _pgc.PenSerial;
                    penInfo.productName = _pgc.PenBrand; // set default value
                    // Out arguments write straight into the struct fields. The brand default on
                    // productName survives only if GetPenInfo throws before assigning it.
                    gspm.GetPenInfo(_pgc.PenSerial, 
                                    out penInfo.productName, 
                                    out penInfo.reportVersion, 
                                    out penInfo.hardwareVersion, 
                                    out penInfo.softwareVersion, 
                                    out penInfo.bluetoothAddress, 
                                    out penInfo.vid, 
                                    out penInfo.pid, 
                                    out penInfo.frameRate);
                } catch (Exception ex) {
                    // Any failure, including a null Pgc, is logged, and the partly filled struct
                    // is returned instead of an exception.
                    if (_logger != null) {
                        _logger.error("Failed to get interactive pen information", ex);
                    }
                }
            }

            return penInfo;
        }

        public Boolean FinalizeStroke() {

            lock (_isSynchObject) {
                // Returns false when there is no Pgc or no active stroke, so a second call in a
                // row adds nothing.
                if (_pgc != null && _activeStroke != null) {
                    _pgc.AddStroke(_activeStroke);
                    _activeStroke = null;
                    return true;
                }
            }
            return false;
        }

        public override void StoreToDisk(String storageFolder) {
            // Live strokes move into the saved buffer first, so the base write includes them.
            DropToSavedBuffer();
            base.StoreToDisk(storageFolder);
        }

        public override void Reset() {
            lock (_isSynchObject) {
                if (_pgc != null) {
                    // The replacement keeps the serial, creation time and brand but holds no
                    // strokes.
                    _pgc = new Pgc(_pgc.PenSerial, 1280, _pgc.CreationTime, _pgc.PenBrand);
                }
            }
            base.Reset();
        }

        public void DropToSavedBuffer() {
            lock (_isSynchObject) {
                try {
                    if (_pgc != null && _pgc.HasStrokes) {

                        AddStrokes(_pgc.GetPGCBuffer());

                        // The Pgc is replaced only after its buffer is copied. This keeps
                        // HasStrokes and StrokeSize from counting the strokes twice and stops the
                        // next drop from adding them again. If AddStrokes throws, the old Pgc
                        // stays and the error is logged.
                        _pgc = new Pgc(_pgc.PenSerial, 1280, _pgc.CreationTime, _pgc.PenBrand);
                    }
                } catch (Exception ex) {
                    if (_logger != null) {
                        _logger.error("Failed to drop interactive strokes to buffer", ex);
                    }
                }
            }
        }
    }
}
