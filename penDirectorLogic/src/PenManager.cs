/*
 * Keeps one process-wide list of docked pens and passes pen events from the pen access framework
 * manager on to this class's static events. Initialize loads local strokes from disk, creates the
 * framework manager, subscribes the connect, disconnect, notification and malfunction handlers,
 * and then enumerates the pens already present. Stop removes those subscriptions, clears the list
 * and saves local strokes. Each connect path adds the pen to m_DockedPens under a lock, turns on
 * string notifications and tries to unlock the pen with a saved password before raising its event
 * once per subscriber. The static handlers reach shared state through Instance, so Initialize must
 * run on that instance first.
 */
using System;
using System.Collections.Generic;
using Evmetix.Service;
using Evmetix.Live.PenAccess.Common;
using Evmetix.Live.PenAccess.Client;
using System.IO;
using Evmetix.LogInterface;


namespace penDirectorLogic
{
    /// <summary>
    /// Process-wide singleton reached through Instance; the private constructor creates only the
    /// docked pen list, and every member that touches the framework manager needs Initialize first.
    /// </summary>
    public class PenManager
    {
        #region Singleton realization
        /// <summary>
        /// Pen director pen manager instance
        /// </summary>
        private static PenManager instance;

        /// <summary>
        /// Gets singleton instance of penDirector pen manager class
        /// </summary>
        public static PenManager Instance
        {
            get
            {
                // The instance is created on first access, so any later call returns that same
                // object.
                if (instance == null)
                {
                    instance = new PenManager();
                }
                return instance;
            }

        }

        /// <summary>
        /// Private constructor singleton variant
        /// </summary>
        private PenManager()
        {
            // Create docked pens list
            m_DockedPens = new List<IPen>();
        }

        #endregion

        #region _PafManager handlers

        /// <summary>
        /// Pen access framework manager
        /// </summary>
        private Evmetix.Live.PenAccess.Client.PenManager _PafManager;
        /// <summary>
        /// Holds the framework version for the failure log in Initialize; it stays empty if the
        /// manager cannot be created.
        /// </summary>
        private string _PafVersion;
        /// <summary>
        /// Docked pens list
        /// </summary>
        List<IPen> m_DockedPens;
        /// <summary>
        /// Created and read from disk in Initialize and written back in Stop.
        /// </summary>
        private LocalStrokesManager _localStrokes;
        /// <summary>
        /// Compared as an int with the "SetTimeBeforeSync" setting; Before (1) makes pen
        /// enumeration adjust each pen's clock.
        /// </summary>
        public enum SetTimeTypeEnum
        {
            After,
            Before
        };
        private ILogger _logger;

        /// <summary>
        /// Pen connect handler delegate
        /// </summary>
        public static event PenConnectHandler PenConnected;

        /// <summary>
        /// Pen disconnect handler delegate
        /// </summary>
        public static event PenDisconnectHandler PenDisconnected;

        /// <summary>
        /// Pen notification handler delegate
        /// </summary>
        public static event PenNotificationHandler PenNotification;

        /// <summary>
        /// Malfunctioned pen connect handler delegate
        /// </summary>
        public static event MalfunctionedPenConnectedHandler MalfunctionedPenConnected;

        /// <summary>
        /// Initialize pen manager
        /// </summary>
        public void Initialize(ILogger logger)
        {
            _PafVersion = "";
            _logger = logger;
            // Local strokes are read before the framework manager is created, so they are loaded
            // even if the framework part below throws.
            _localStrokes = new LocalStrokesManager(_logger, Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\Evmetix\penDirector\LocalStrokes\", new LocalStrokesFactory(_logger));
			_localStrokes.ReadFromDisk();
			try
            {
                _PafManager = new Evmetix.Live.PenAccess.Client.PenManager();
                _PafVersion = Evmetix.Live.PenAccess.Client.PenManager.Version;
                // The connect and malfunction handlers are static and reach state through
                // Instance, so they only work when this object is the singleton.
                _PafManager.PenConnected += PenConnectedFunc;
                _PafManager.PenDisconnected += PenDisconnectFunc;
                _PafManager.PenNotification += new PenNotificationDelegate(PenNotificationFunc);
				_PafManager.MalfunctionedPenConnected += new MalfunctionedPenConnectedDelegate(MalfunctionedPenConnectedFunc);

				// Enumeration runs after the handlers are attached; a pen both enumerated and
				// reported by an event is added to the list only once because of the Contains
				// checks.
				GetPensFromService();
                                
            }
            catch(Exception ex)
            {
                // The error is logged and then rethrown, so the caller still sees the failure.
                if (Instance._logger != null)
                {
                    Instance._logger.error(string.Format("Failed to initialize pen access framework {0}", _PafVersion), ex);
                }
                throw;
            }
        }

        public LocalStrokesManager LocalStrokes
        {
            get 
            { 
                return _localStrokes; 
            }
        }

        /// <summary>
        /// Forwards framework notifications unchanged to the static PenNotification event; they are
        /// dropped when nobody is subscribed.
        /// </summary>
        private void PenNotificationFunc(IPen pen, NotifyType type, string customData)
        {
            if (PenNotification != null)
            {
                PenNotification(pen, type, customData);
            }
        }

        public void Stop()
        {
            if (_PafManager != null)
            {
                // Detaching the handlers keeps a stopped manager from changing the list or raising
                // events.
                _PafManager.PenConnected -= PenConnectedFunc;
                _PafManager.PenDisconnected -= PenDisconnectFunc;
                _PafManager.PenNotification -= PenNotificationFunc;
                _PafManager.MalfunctionedPenConnected -= MalfunctionedPenConnectedFunc;
            }
            m_DockedPens.Clear();

		    // Saves the local strokes that Initialize read from disk.
		    LocalStrokes.SaveToDisk();

        }

		public string GetVersion()
		{
            return Evmetix.Live.PenAccess.Client.PenManager.Version;
		}

        /// <summary>
        /// Needs a completed Initialize, because _PafManager is only set there.
        /// </summary>
        public string GetPAFServiceVersion()
        {
            return _PafManager.ServiceVersion;
        }

        /// <summary>
        /// Returns false instead of throwing when the framework cannot export its logs; only the
        /// exception message is logged.
        /// </summary>
        public bool ExportLogs(string folderPath)
        {
            try
            {
                _PafManager.ExportLogs(folderPath);
            }
            catch (Exception ex)
            {
                _logger.error(string.Format("Failed to export PAF logs, exception: {0}", ex.Message));
                return false;
            }
            return true;
        }

        /// <summary>
        /// Registers pens that were already present when Initialize ran: each one is added if new,
        /// has notifications enabled, has its clock adjusted when the setting says Before, and is
        /// then unlocked if possible.
        /// </summary>
        protected void GetPensFromService()
        {
            try
            {
                foreach (IPen pen in _PafManager.EnumeratePens())
                {
					// Each pen has its own try, so one failing pen is logged and the rest are
					// still processed.
					try
					{
                        Console.WriteLine("Pen - {0}", pen.GetType().ToString());
						if ( !m_DockedPens.Contains(pen) )
						{
							m_DockedPens.Add( pen );
						}
                        EnablePenNotifications(pen);

                        if((int)penDirectorSettings.Instance.GetProperty("SetTimeBeforeSync") == (int)SetTimeTypeEnum.Before)
						{
							AdjustPenTime( pen );
						}

                        string penSerial = pen.GetId();
                        TryToUnlockPen(pen, penSerial);
					}
                    catch (Exception ex)
					{
                        if (Instance._logger != null)
                        {
                            Instance._logger.error("Failed to get pen serial", ex);
                        }
					}
				}
			}
            catch (Exception ex)
			{
                // An enumeration failure is logged and not rethrown, so Initialize still
                // completes.
                if (Instance._logger != null)
                {
                    Instance._logger.error("Failed to enumerate pens", ex);
                }
			}
        }

        /// <summary>
        /// Synchronize current pen
        /// </summary>
        public void SynchronizePen(IPen pen, IJobVisual visualisator)
        {
            // Builds the sync job from the configuration and puts it on the job router queue; the
            // method returns without waiting for the job.
            usbSynchronizationJob syncJob = ConfigurationManager.Instance.CreateSynchronizationJob(pen, visualisator);

            JobRouter.Instance.EnqueueJob(syncJob);
        }

        /// <summary>
        /// Unlock pen if required
        /// </summary>
        /// <param name="pen">usb pen</param>
        /// <param name="penSerial">pen serial number</param>
        private static void TryToUnlockPen(IPen pen, string penSerial)
        {
            // Pens without the security interface are never unlocked.
            IPenSecurity penSecurity = pen as IPenSecurity;
            try
            {
                if (penSecurity != null && penSecurity.IsLocked())
                {
                    // The saved password is looked up by pen serial in appdata.dat under local
                    // application data; Unlock is skipped if the file or an entry for this serial
                    // is missing.
                    string appdataFileName = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\Evmetix\penDirector\appdata.dat";
                    string pwd = null;
                    if (File.Exists(appdataFileName) && Utils.SearchSavedPasswordInFile(appdataFileName, penSerial, out pwd))
                    {
                        penSecurity.Unlock(pwd);
                    }
                }
            }
            catch (Exception ex)
            {
                 if (Instance._logger != null)
                 {
                     Instance._logger.error("Failed to unlock pen", ex);
                 }
            }
        }
        /// <summary>
        /// Try to set auto power off for connected pen
        /// </summary>
        /// <param name="pen">pen that was connected</param>
        private static void TryToSetAutoPowerOff(IPen pen)
        {
            try
            {
                // Runs only for pens that support auto power and are known to be unlocked; pens
                // without the security interface are skipped as well.
                IPenAutoPower penAutoPower = pen as IPenAutoPower;
                if (penAutoPower == null)
                {
                    return;
                }
                IPenSecurity penSecurity = pen as IPenSecurity;
                if (penSecurity == null || penSecurity.IsLocked())
                {
                    return;
                }
                // The default off interval from Utils is written only when the AutoPowerEnabled
                // setting is false.
                if (!(bool)penDirectorSettings.Instance.GetProperty("AutoPowerEnabled"))
                {
                    ushort offInterval = Utils.GetDefaultAutoPowerOffInSeconds();
                    penAutoPower.SetOffInterval(offInterval);
                }
            }
            catch (Exception ex)
            {
                if (Instance._logger != null)
                {
                    Instance._logger.error("Failed to set auto power off", ex);
                }
            }
        }

        /// <summary>
        /// Pen connect function
        /// </summary>
        /// <param name="pen">Connected pen interface</param>
        static void PenConnectedFunc(IPen pen)
        {
            try
            {
                // Runs for framework connect events and for recovered malfunctioned pens.
                Instance._logger.info("PenManager.PenConnectedFunc: event arrived");
                string penSerial = pen.GetId();
                // The flag lets the log call happen outside the lock and only for a pen that was
                // new to the list.
                bool isPenAdded = false;
                //Must lock the docked pen list before access it!!!
                lock (Instance.m_DockedPens)
                {
                    if (!Instance.m_DockedPens.Contains(pen))
                    {
                        Instance.m_DockedPens.Add(pen);
                        isPenAdded = true;
                    }
                }
                if(isPenAdded)
                {
                    Instance._logger.info(String.Format("PenManager.PenConnectedFunc: Added {0} pen {1} to list.", Utils.GetPenConnectionType(pen), penSerial));
                }
              
                // The remaining steps run even when the pen was already listed, so a repeated
                // connect still enables notifications, tries to unlock the pen and raises
                // PenConnected again.
                EnablePenNotifications(pen);
                TryToUnlockPen(pen, penSerial);
                TryToSetAutoPowerOff(pen);
                
                if (PenConnected != null) // Notify all subscribers
                {
                    foreach (System.Delegate deleg in PenConnected.GetInvocationList()) // Notify each subscriber asynchronously
                    {
                        // One EventSeed is built for each subscriber, holding that delegate, the
                        // pen and the logger.
                        EventSeed newSeed = new EventSeed(deleg, pen, Instance._logger);
                        newSeed.Notify();
                    }
                }

            }
            catch (Exception ex)
            {
                if (Instance._logger != null)
                {
                    Instance._logger.error("Failed to connect pen", ex);
                }
            }
        }

        /// <summary>
        /// Only string notifications are selected before notifications are turned on; pens without
        /// the notifications interface are left as they are.
        /// </summary>
        private static void EnablePenNotifications(IPen pen)
        {
            try
            {
                IPenNotifications penNotications;
                if ((penNotications = pen as IPenNotifications) != null)
                {
                    penNotications.SetNotificationsFilter(PenNotificationType.STRING);
                    penNotications.SetNotificationsEnabled(true);
                }
            }
            catch (Exception ex)
            {
                if (Instance._logger != null)
                {
                    Instance._logger.error("Failed to enable notifications", ex);
                }
            }
        }

        /// <summary>
        /// An error reported by the framework that is not an IPen is ignored.
        /// </summary>
        private static void MalfunctionedPenConnectedFunc(IErrorPen errorPen)
        {
			try
			{
                Instance._logger.info("PenManager.MalfunctionedPenConnectedFunc: event arrived");
				IPen pen = errorPen as IPen;

				if ( pen != null )
				{
					// If Recover clears the error, the pen goes through the normal connect path
					// and raises PenConnected, not MalfunctionedPenConnected.
					if ( errorPen.GetError() != PEN_ERROR.PEN_ERROR_NONE )
					{
                        if (Instance._logger != null)
                        {
                            Instance._logger.info(string.Format("Error pen {0} was connected", pen.GetId()));
                        }
						if ( errorPen.Recover() == PEN_ERROR.PEN_ERROR_NONE )
						{
							if (Instance._logger != null)
							{
                                Instance._logger.info(string.Format("Error pen {0} was recovered", pen.GetId()));
                            }

							// now process it as a softpen connection
							PenConnectedFunc( pen );

							return;
						}
					}

					// Reached when the pen reports no error or recovery failed; the pen is still
					// added to the docked list.
					string penSerial = pen.GetId();
                    bool isPenAdded = false;
					lock (Instance.m_DockedPens)
					{
                        if (!Instance.m_DockedPens.Contains(pen))
						{
                            Instance.m_DockedPens.Add(pen);
                            isPenAdded = true;
						}
						else
						{
							// A pen that is already listed returns here, so
							// MalfunctionedPenConnected is raised only once per listed pen.
							return;
						}
					}
                    if (isPenAdded)
                    {
                        Instance._logger.info(String.Format("PenManager.MalfunctionedPenConnectedFunc: Added {0} pen {1} to list", Utils.GetPenConnectionType(pen), penSerial));
                    }


					if ( MalfunctionedPenConnected != null )	// Notify all subscribers
					{
						foreach ( System.Delegate deleg in MalfunctionedPenConnected.GetInvocationList() )	// Notify each subscriber asynchronously
						{
							EventSeed newSeed = new EventSeed(deleg, pen, Instance._logger);

							newSeed.Notify();
						}
					}					
				}
			}
            catch (Exception ex)
			{
				if (Instance._logger != null)
				{
					Instance._logger.error("Failed to connect error pen", ex);
				}
			}
        }

        public int GetDockedPensCount()
        {
            lock (Instance.m_DockedPens)
            {
                return m_DockedPens.Count;
            }
        }

        public bool IsAnyPenDocked()
        {
            lock (Instance.m_DockedPens)
            {
                return m_DockedPens.Count != 0;
            }
        }

		/// <summary>
		/// Returns true for the first stroke-capable pen that is not in error: a pen without the
		/// error interface, one reporting PEN_ERROR_NONE, or one whose GetError throws PenException
		/// with PEN_ERROR_NOT_SUPPORTED.
		/// </summary>
		public bool IsAnyNonCorruptedSyncPenDocked()
		{
			lock (Instance.m_DockedPens)
			{
				foreach ( IPen pen in m_DockedPens )
				{
					// test if pen is a sync pen at all
					if ( pen is IPenStrokes || pen is IPenStrokesPages )
					{
						try
						{
							IErrorPen errorPen = pen as IErrorPen;

							if ( errorPen == null )
							{
								return true;
							}

							if ( errorPen.GetError() == PEN_ERROR.PEN_ERROR_NONE )
							{
								return true;
							}
						}
						catch (PenException penEx)
                    {
                        // A pen that cannot report its error state is counted as usable; any other
                        // exception is logged and the loop moves on to the next pen.
                        if (penEx.ErrorCode == PEN_ERROR.PEN_ERROR_NOT_SUPPORTED)
                        {
                            return true;
                        }
                        Instance._logger.error("Failed to get pen error state", penEx);
                    }
						catch (Exception ex)
						{
							Instance._logger.error("Failed to get pen error state", ex);
						}
					}
				
				}	// for each pen
			}
			// Also the result for an empty list or when every sync pen is in error.
			return false;
		}

		/// <summary>
        /// Gets pen array
        /// </summary>
        /// <returns></returns>
        public IPen[] GetDockedPens()
        {
            // Returns a new array, so changing it does not change the docked list.
            return m_DockedPens.ToArray();
        }

		/// <summary>
		/// Pen Disconnect Function
		/// </summary>
		/// <param name="pen">Disconnected pen interface</param>
        public void PenDisconnectFunc(IPen pen)
        {
            // Registered as the framework disconnect handler in Initialize.
            try
            {
                Instance._logger.info("PenManager.PenDisconnectFunc: event arrived");
                bool isPenRemoved = false;
                //Must lock the docked pen list before access it!!!
                lock (Instance.m_DockedPens)
                {
                    //Remove disconnected pen from Docked pen list
                    if (Instance.m_DockedPens.Contains(pen))
                    {
                        Instance.m_DockedPens.Remove(pen);
                        isPenRemoved = true;
                    }
                }
                if (isPenRemoved)
                {
                    Instance._logger.info("PenManager.PenDisconnectFunc: pen removed from the list");
                }

                // Subscribers are notified even when the pen was not in the list.
                if (PenDisconnected != null)
                {
                    foreach (System.Delegate deleg in PenDisconnected.GetInvocationList()) // Notify each subscriber asynchronously
                    {
                        EventSeed newSeed = new EventSeed(deleg, pen, Instance._logger);
                        newSeed.Notify();
                    }

                }

                Instance._logger.info("PenManager.PenDisconnectFunc: removed pen id is : " + pen.GetId());
            }
            catch (Exception ex)
            {
                if (Instance._logger != null)
                {
                    Instance._logger.error("Failed to disconnect pen", ex);
                }
            }
        }
        #endregion

		/// <summary>
		/// Adjust current pen time. If current pen is locked, function just returns.
		/// </summary>
		/// <param name="pen">connected pen</param>
		public static void AdjustPenTime(IPen pen)
		{
			// Does nothing unless the SetPenClock setting is true, the pen is not locked (or has
			// no security interface) and it exposes properties; any exception is swallowed.
			try
			{
                IPenSecurity penSecurity = pen as IPenSecurity;
                IPenProperties penProperties = pen as IPenProperties;
                if((bool)penDirectorSettings.Instance.GetProperty("SetPenClock"))
                {
                    if (penSecurity == null || !penSecurity.IsLocked())
                    {
                        if (penProperties != null)
                        {
                            bool setPenTime = true;
                            Console.WriteLine("PM: Pen Type = {0}", pen.GetPenType().ToString());
                            // For the listed pen types the clock is first read and compared with
                            // UTC now; other pen types are always set.
                            if(	pen.GetPenType() == PenType.USB20		        ||
                                pen.GetPenType() == PenType.Bluetooth3G			||
                                pen.GetPenType() == PenType.Bluetooth2_NonLicensed||
                                pen.GetPenType() == PenType.USB20_Plus          ||
                                pen.GetPenType() == PenType.Bluetooth2_Licensed	||
                                pen.GetPenType() == PenType.USB20_Jazz	        ||
                                pen.GetPenType() == PenType.Bluetooth3G_BT2Support  ||
                                pen.GetPenType() == PenType.Bluetooth3G_J       ||
                                pen.GetPenType() == PenType.Bluetooth4G         ||
                                pen.GetPenType() == PenType.Bluetooth4G_BT2     ||
                                pen.GetPenType() == PenType.Bluetooth4G_J)
                            {
                                // check if time of the pen is not same as the current time (not before call since 1HZ can happened between)
                                DateTime now = DateTime.UtcNow;
                                DateTime penTime = (DateTime)penProperties.GetProperty(PropertyID.TIME);
                                // A difference under one second keeps the pen clock: a pen 0.4 s
                                // behind is left alone, while one 1.5 s behind gets the current
                                // UTC time.
                                if(Math.Abs((now-penTime).TotalMilliseconds) < 1000)
                                {
                                    setPenTime = false;
                                }
                            }
                            if(setPenTime)
                            {
                                penProperties.SetProperty(PropertyID.TIME, DateTime.UtcNow);
                            }
                        }
                    }
                }
            }
			catch 
			{
			}
		}

	}
}
