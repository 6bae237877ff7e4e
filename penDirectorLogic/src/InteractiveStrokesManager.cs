using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using EvmetixGenericStreamer;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    /// <summary>
    /// Stores and manages interactive strokes logic.
    /// </summary>
    /// <remarks>
    /// <para>This class is used for gathering interactive strokes data.</para>
    /// <para>Use <c>InteractiveStrokesManager</c> to query the gathered data about the pens, to find out how many pens are connected, 
    /// to save or load data. Please note that you can hold interactive strokes from only one generic streamer pen manager at a time.</para>
    /// <para>This class is thread safe.</para>
    /// </remarks>
    public partial class InteractiveStrokesManager : LocalStrokesManager
    {
        /// <summary>
        /// Set in HandleNewCoordinate when a coordinate lands on a synchronization trigger, and
        /// cleared when that synchronization is started. One value is shared by all pens.
        /// </summary>
        private PidgetInfo? _lastPidgetInfo;
        private PenManagerClass _gspm;

        #region events
        
        /// <summary>
        /// Every event below is raised after the _localStrokes lock is released, so handlers never
        /// run while holding it.
        /// </summary>
        public event PenStateChangedDelegate PenStateChanged;
        public event PenConnectedDelegate PenConnected;
        public event PenDisconnectedDelegate PenDisconnected;
        public event PenRemovedDelegate PenRemoved;
        /// <summary>
        /// A subscriber here is what switches on trigger detection in HandleNewCoordinate. Without
        /// one, coordinates on triggers are stored as ordinary stroke data.
        /// </summary>
        public event StartNewSynchronizationDelegate StartSynchronization;

        #endregion

        /// <summary>
        /// Here we list only penModels generating interactive strokes instead of digital ink
        /// </summary>
        private PenType[] _supportedPenModels = new PenType[] { PenType.PenType_DU100 };

        /// <summary>
        /// The main constructor
        /// </summary>
        /// <param name="logger">Logger implementation</param>
        public InteractiveStrokesManager(ILogger logger) : 
            base(logger, Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) +
            "\\Evmetix\\penDirector\\ISStorage\\", new InteractiveStrokesFactory(logger))
        {
            _logger = logger;
            // C# does not allow this in the base constructor call, so the factory is linked back
            // to the manager here, once the base part is built.
            _factory.Manager = this;
        }

        /// <summary>
        /// Gets the information about the strokes size for the specified pen.
        /// </summary>
        /// <param name="penSerial">The serial number of the pen for which the information about strokes is requested.</param>
        /// <returns>The number of strokes for the specified pen. If the pen is not found, it returns 0.</returns>
        /// <remarks>It is recommended to call this method continually in order to check if there are new strokes.</remarks>
        public int GetStrokesSize(string penSerial)
        {
            // Every read and write of _localStrokes takes this lock, and the class's thread safety
            // rests on it.
            lock (_localStrokes)
            {
                if (_localStrokes.Keys.Contains(penSerial))
                {
                    return _localStrokes[penSerial].StrokeSize;
                }
            }

            return 0;
        }

        /// <summary>
        /// Checks if the specified pen is connected.
        /// </summary>
        /// <param name="penSerial">The serial number of the pen to be checked for connection.</param>
        /// <returns>True if the pen is connected; false otherwise</returns>
        public bool IsPenConnected(string penSerial)
        {
            lock (_localStrokes)
            {
                if (_localStrokes.Keys.Contains(penSerial))
                {
                    // Entries are cast to InteractivePgc throughout, so the dictionary must hold
                    // only that type.
                    return ((InteractivePgc)_localStrokes[penSerial]).Connected;
                }
            }

            return false;
        }

        /// <summary>
        /// A complex method for requesting the information about a particular pen. 
        /// </summary>
        /// <param name="penSerial">The serial number of the pen for which this information is requested.</param>
        /// <returns>The structure that contains the name od the pen and the number of the pen's strokes.</returns>
        public ISInfo getPenFullInfo(string penSerial)
        {
            // An unknown serial returns this default ISInfo rather than null.
            ISInfo info = new ISInfo();
            lock (_localStrokes)
            {
                if (_localStrokes.Keys.Contains(penSerial))
                {
                    info = ((InteractivePgc)_localStrokes[penSerial]).GetFullInfo(_gspm);
                }
            }

            return info;
        }

        /// <summary>
        /// Obtains the serial numbers of all connected pens.
        /// </summary>
        /// <returns>An array of pen serial numbers.</returns>
        public string[] GetAllConnectedPens()
        {
            List<string> serialList = new List<string>();

            lock (_localStrokes)
            {
                foreach (LocalStrokes pgc in _localStrokes.Values)
                {
                    InteractivePgc converted = pgc as InteractivePgc;
                    // Pens kept after a disconnect because they still hold strokes are skipped
                    // here.
                    if (converted.Connected)
                    {
                        serialList.Add(converted.PGC.PenSerial);
                    }
                }
            }

            return serialList.ToArray();
        }

        /// <summary>
        /// Creates the array of signle pen information structures.
        /// </summary>
        /// <returns>An array of information structures for all pens registered in the system.</returns>
        public ISInfo[] getAllPensFullInfo()
        {
            ISInfo[] infoArray = null;

            lock (_localStrokes)
            {
                // Returns null, not an empty array, when there are no pens, so callers must check
                // for null.
                if (_localStrokes.Count == 0)
                {
                    return infoArray;
                }

                // Unlike GetAllConnectedPens, this lists every entry, including disconnected pens
                // that still hold strokes.
                infoArray = new ISInfo[_localStrokes.Count];

                int idx = 0;
                foreach (InteractivePgc pgc in _localStrokes.Values)
                {
                    infoArray[idx++] = new ISInfo { penSerial = pgc.PenSerial, productName = pgc.PGC.PenBrand };
                }
            }

            return infoArray;
        }

        /// <summary>
        /// Informs if there are strokes to synchronize with the server.
        /// </summary>
        /// <returns>True if there are strokes; false otherwise</returns>
        public bool IsThereAnythingToSync()
        {
            lock (_localStrokes)
            {
                foreach (LocalStrokes pgc in _localStrokes.Values)
                {
                    // Disconnected pens that still hold strokes count too.
                    if (((InteractivePgc)pgc).HasStrokes)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Gets the location of the storage folder.
        /// </summary>
        /// <value>The path of the storage folder.</value>
        public string StorageFolder { get { return _storageFolder; } }

        /// <summary>
        /// Gets the number of currently connected pens.
        /// </summary>
        /// <value>The number of currently connected pens.</value>
        public int PensCount { get { return GetAllConnectedPens().Length; } }

        #region management functions

        /// <summary>
        /// Removes a pen's data from the database.
        /// </summary>
        /// <param name="penSerial">The serial number of a pen whose data are to be removed.</param>
        public void RemoveFromList(string penSerial)
        {
            // Carried out of the lock so that PenRemoved fires only when an entry existed, and
            // without holding the lock.
            bool removed = false;
            lock (_localStrokes)
            {
                //remove from disconnected pens and saved strokes
                if (_localStrokes.ContainsKey(penSerial))
                {
                    _localStrokes.Remove(penSerial);
                    removed = true;
                }
            }

            //throw event
            if (removed && PenRemoved != null) { PenRemoved(penSerial); }
        }

        /// <summary>
        /// Clears saved data for a particular pen.
        /// </summary>
        /// <param name="penSerial">The serial number of a pen whose data are to be cleared.</param>
        /// <remarks>If the pen is not connected, it is removed from the database.</remarks>
        public void ClearPen(string penSerial)
        {
            // Starts as true so an unknown serial is never passed to RemoveFromList.
            // PenStateChanged is still raised for it.
            bool connected = true;
            lock (_localStrokes)
            {
                if (_localStrokes.ContainsKey(penSerial))
                {
                    InteractivePgc pgc = _localStrokes[penSerial] as InteractivePgc;
                    pgc.Reset();
                    // Connected is read after Reset.
                    connected = pgc.Connected;
                }
            }

            if (PenStateChanged != null)
            {
                PenStateChanged(penSerial);
            }

            // A disconnected pen is removed once cleared, so PenStateChanged fires before
            // PenRemoved.
            if (!connected)
            {
                RemoveFromList(penSerial);
            }
        }

        /// <summary>
        /// Fires the pen state changed event for a particular pen.
        /// </summary>
        /// <param name="penSerial">The serial number of that pen for which a state has changed.</param>
        public void NotifyPenStateChanged(string penSerial)
        {
            if (PenStateChanged != null)
            {
                PenStateChanged(penSerial);
            }
        }

        /// <summary>
        /// Does a synchronization of a particular pen.
        /// </summary>
        /// <param name="visualComp">The implementation of an <c>IJobVisualisator</c> interface where the synchronization-done event is handled.</param>
        /// <param name="penSerial">The serial number of the pen to be synchronized.</param>
        /// <returns>True if synchronization completed successfully; false otherwise</returns>
        public bool SynchronizePen(IJobVisual visualComp, string penSerial)
        {
            lock (_localStrokes)
            {
                if (!_localStrokes.ContainsKey(penSerial))
                {
                    return false;
                }

                InteractivePgc pgc = _localStrokes[penSerial] as InteractivePgc;
                // A known pen with no strokes returns true without queuing a job.
                if (pgc.HasStrokes)
                {
                    // Strokes move to the saved buffer before the job is created. They stay there
                    // even when creation returns null and false is returned.
                    pgc.DropToSavedBuffer();
                    InteractiveStrokesJob synchronization = ConfigurationManager.Instance.CreateInteractiveStrokesSynchronizationJob(pgc, visualComp);
                    if (synchronization == null)
                    {
                        return false;
                    }

                    // Queuing is asynchronous: true means the job was handed to the router, not
                    // that the server received the strokes.
                    JobRouter.Instance.EnqueueJob(synchronization);
                }
            }

            return true;
        }

        /// <summary>
        /// Synchronizes all pens in the database.
        /// </summary>
        /// <param name="visualComp">The implementation of <c>IJobVisual</c> interface where the synchronization-done event is handled.</param>
        /// <returns>The number of pens successfully synchronized.</returns>
        public int SynchronizeAll(IJobVisual visualComp)
        {
            int resultSum = 0;

            lock (_localStrokes)
            {
                foreach (InteractivePgc pgc in _localStrokes.Values)
                {
                    if (pgc.HasStrokes)
                    {
                        pgc.DropToSavedBuffer();
                        InteractiveStrokesJob synchronization = ConfigurationManager.Instance.CreateInteractiveStrokesSynchronizationJob(pgc, visualComp);
                        if (synchronization != null)
                        {
                            JobRouter.Instance.EnqueueJob(synchronization);
                            // Counts jobs handed to the router. Pens without strokes and failed
                            // job creations are not counted, so 3 pens of which 1 has no strokes
                            // give at most 2.
                            resultSum++;
                        }
                    }
                }
            }

            return resultSum;
        }

        #endregion

        #region gsm functions

        /// <summary>
        /// Starts the generic streamer.
        /// </summary>
        /// <remarks>This method tries to start the GSM for a specified period of time. If it fails to start GSM, the process is aborted.</remarks>
        private void StartGCStarter()
        {
            bool gotAnswer = false;
            bool warningLogged = false;
            // There is no limit on attempts; the loop ends only when one attempt finishes within
            // the timeout.
            while (!gotAnswer)
            {
                var gspm_thread = new System.Threading.Thread(StartGenericStreamer);
                gspm_thread.Name = "GenericStreamer";
                // A background thread, so an attempt that hangs does not keep the process alive at
                // exit.
                gspm_thread.IsBackground = true;
                gspm_thread.Start();
                // Each attempt gets 15000 ms. An attempt still running after that is aborted and a
                // fresh thread is started.
                const int genericStreamerStartTimeoutBeforeAbortIsCalled = 15000;
                bool finishedSuccessfully = gspm_thread.Join(genericStreamerStartTimeoutBeforeAbortIsCalled);
                if (!finishedSuccessfully)
                {
                    // warningLogged limits the error to the first failed attempt, so a streamer
                    // that never starts logs once rather than every 15 seconds.
                    if (_logger != null && !warningLogged)
                    {
                        _logger.error("Failed to start Evmetix generic streamer. Please try restarting \"EvmetixUsbStreamer\" or \"EvmetixBTStreamer\" windows services.");
                        warningLogged = true;
                    }
                    gspm_thread.Abort();//no way to smoothly drop old gspm.StartPenManager call. Have to kill the thread.
                }
                else
                {
                    if (_logger != null)
                    {
                        _logger.info("Evmetix generic streamer successfully started.");
                    }
                    gotAnswer = true;
                }
            }
        }

        /// <summary>
        /// Starts the data gathering 
        /// </summary>
        /// <remarks>This method starts GSM and tries to read data from disk if there are any.</remarks>
        public void StartGathering()
        {
            // Stored strokes are read synchronously before the streamer thread starts. The start
            // loop runs on its own thread because it can block with no end.
            ReadFromDisk();
            new Thread(StartGCStarter)
            {
                Name = "StartGathering",
                IsBackground = true
            }.Start();
        }

        /// <summary>
        /// Stops the data gathering.
        /// </summary>
        /// <returns>True if the process succeeded; false otherwise.</returns>
        /// <remarks>This method stops the GSM and saves all the data to the disk.</remarks>
        public bool StopGathering()
        {
            try
            {
                _gspm.Stop();
            }
            catch (System.Exception e)
            {
                if (_logger != null)
                {
                    _logger.error("Failed to stop Evmetix generic streamer", e);
                }
                // SaveToDisk runs only after Stop succeeds. A failed stop returns false without
                // saving.
                return false;
            }
            SaveToDisk();
            return true;
        }

        /// <summary>
        /// Checks if the specified pen type is supported by penDirector.
        /// Only pen models generating interactive strokes instead of digital ink are supported.
        /// </summary>
        /// <param name="penType">The name of the pen model.</param>
        /// <returns>True if the PenType is supported; false otherwise.</returns>
        private bool IsPenSupported(PenType penType)
        {
            // Only PenType_DU100 is listed, so HandlePenConnected ignores every other pen type.
            return _supportedPenModels.Contains(penType);
        }

        #endregion

        #region event handlers

        /// <summary>
        /// Handles pen connect events.
        /// </summary>
        /// <param name="penSerial">The serial number of the pen that has connected to the computer.</param>
        /// <param name="type">The pen model.</param>
        /// <param name="time">The timestamp of the event.</param>
        /// <param name="productName">The name of the pen.</param>
        /// <param name="pid">The USB vendor id of the pen.</param>
        public void HandlePenConnected(string penSerial, PenType type, ulong time, string productName, ushort pid)
        {
            // Unsupported types get no entry, so their later disconnect, pen-up and coordinate
            // events find no serial and are dropped.
            if (!IsPenSupported(type))
            {
                return;
            }

            ISInfo isInfo = new ISInfo();
            bool first = false;
            lock (_localStrokes)
            {
                InteractivePgc pgc = null;
                // An existing entry, such as one kept after a disconnect because it had strokes,
                // is reused and first stays false.
                if (_localStrokes.Keys.Contains(penSerial))
                {
                    pgc = _localStrokes[penSerial] as InteractivePgc;
                }
                if (pgc == null)
                {
                    // The ulong time is cast unchecked to long, so values above long.MaxValue
                    // become negative.
                    pgc = new InteractivePgc(this, _logger, penSerial, (long)time, productName);
                    _localStrokes.Add(penSerial, pgc);
                    first = true;
                }

                pgc.Connected = true;

                isInfo.penSerial = penSerial;
                isInfo.productName = productName;
            }

            if (PenConnected != null)
            {
                PenConnected(penSerial, isInfo, first);
            }
        }

        /// <summary>
        /// Handles pen disconnect events.
        /// </summary>
        /// <param name="penSerial">The serial number of the pen that has disconnected from the computer.</param>
        /// <param name="type">The pen model.</param>
        /// <param name="time">The timestamp of the event.</param>
        public void HandlePenDisconnected(string penSerial, PenType type, ulong time)
        {
            bool stateChanged = false;
            bool removed = false;
            lock (_localStrokes)
            {
                if (_localStrokes.Keys.Contains(penSerial))
                {
                    InteractivePgc pgc = _localStrokes[penSerial] as InteractivePgc;
                    pgc.Connected = false;
                    stateChanged = true;
                    // Pens with unsent strokes stay in the list as disconnected so they can still
                    // be synchronized. Pens without strokes are dropped.
                    if (!pgc.HasStrokes)
                    {
                        _localStrokes.Remove(penSerial);
                        removed = true;
                    }
                }
                else
                {
                    return;//no strokes for this pen -> no change -> nothing to do.
                }
            }

            // For the same serial, PenDisconnected always comes before PenRemoved.
            if (stateChanged && (PenDisconnected != null))
            {
                PenDisconnected(penSerial);
            }
            if (removed && (PenRemoved != null))
            {
                PenRemoved(penSerial);
            }
        }

        /// <summary>
        /// Handles touch down events.
        /// </summary>
        /// <param name="deviceSerial">The serial number of the pen that made the touch down event.</param>
        /// <param name="type">The pen model.</param>
        /// <param name="time">The timestamp of the event.</param>
        public void HandlePenDown(string deviceSerial, PenType type, ulong time, byte penDownSeqNbr, PenTipType tipType, bool isValidColor,
                                            byte r, byte g, byte b, bool isSpcdGenerated)
        {
        }

        /// <summary>
        /// Handles touch up events.
        /// </summary>
        /// <param name="penSerial">The serial number of the pen that made the touch up event.</param>
        /// <param name="type">The pen model.</param>
        /// <param name="time">The timestamp of the event.</param>
        /// <param name="penDownSeqNbr">The stroke ID.</param>
        /// <param name="isSpcdGenerated">Specifies if the stroke has been generated by SPCD (?)</param>
        public void HandlePenUp(string penSerial, PenType type, ulong time, byte penDownSeqNbr, bool isSpcdGenerated)
        {
            bool stateChanged = false;
            lock (_localStrokes)
            {
                if (_localStrokes.Keys.Contains(penSerial))
                {
                    // PenStateChanged fires only when FinalizeStroke reports a change.
                    stateChanged = (_localStrokes[penSerial] as InteractivePgc).FinalizeStroke();
                }
                else
                {
                    return;
                }
            }

            if (stateChanged && PenStateChanged != null)
            {
                PenStateChanged(penSerial);
            }

            // _lastPidgetInfo is set only while StartSynchronization has a subscriber. Lifting the
            // pen after touching a trigger starts synchronization for this pen.
            if (_lastPidgetInfo != null)
            {
                _lastPidgetInfo = null;
                StartSynchronization(penSerial);
            } 
        }

        /// <summary>
        /// Handles new coordinate events.
        /// </summary>
        /// <remarks>A new coordinate is a piece of recorded strokes.</remarks>
        /// <param name="penSerial">The serial number of the pen that has recorded this piece of strokes.</param>
        /// <param name="type">The pen model.</param>
        /// <param name="time">The timestamp of the event.</param>
        /// <param name="page">The page location of the event.</param>
        /// <param name="x">The x coordinate.</param>
        /// <param name="y">The y coordinate.</param>
        /// <param name="imgSeqNbr">The image sequence number (1 or 0).</param>
        /// <param name="force">The force.</param>
        public void HandleNewCoordinate(string penSerial, PenType type, ulong time, string page, int x, int y, byte imgSeqNbr, byte force)
        {
            bool forcePenUp = false;
            lock (_localStrokes)
            {
                if (_localStrokes.Keys.Contains(penSerial))
                {
                    bool ignoreBackgroundCoord = false;
                    // Trigger detection runs only while StartSynchronization has a subscriber.
                    if (StartSynchronization != null)
                    {
                        PidgetInfo? cheker = InteractiveStrokesFilter.Instance.IsSynchroTrigger(page, x, y);
                        if (cheker != null)
                        {
                            PidgetInfo pi = cheker.Value;
                            pi.Address = new PageAddress(page);
                            _lastPidgetInfo = pi;
                            // Coordinates on a non-template trigger are not stored as stroke data.
                            // Coordinates on a template trigger still are.
                            if (!pi.IsTemplatePidget())
                            {
                                ignoreBackgroundCoord = true;
                            }
                        }
                        else if (_lastPidgetInfo != null)
                        {
                            // Leaving the trigger area without lifting the pen starts
                            // synchronization at once. Clearing _lastPidgetInfo keeps HandlePenUp
                            // from starting it a second time.
                            forcePenUp = true;
                            _lastPidgetInfo = null;
                        }
                    }
                    if (ignoreBackgroundCoord)
                    {
                        return;
                    }
                    else
                    {
                        (_localStrokes[penSerial] as InteractivePgc).ActiveStroke.PushApplicationCoord((long)time, page, x, y, force);
                    }
                }
                else
                {
                    return;
                }
            }
            // Raised after the lock is released, like the other events.
            if (forcePenUp)
            {
                StartSynchronization(penSerial);
            } 
        }

        #endregion
    }
}
