/*
 * Keeps one shared object whose Active flag follows Windows session-switch notifications from
 * SystemEvents. The first read of CurrentSession creates it under a lock, and the constructor
 * subscribes to SessionSwitch. Active starts true, turns false on lock, logoff, console disconnect
 * or remote connect, and turns true again on unlock, logon or console connect. Dispose
 * unsubscribes and clears the shared field, so the next CurrentSession read builds a fresh object
 * that starts active.
 */
using System;
using Microsoft.Win32;

namespace penDirector
{
    /// <summary>
    /// Tells whether the user's session is the active one at the console (not locked, not
    /// switched away); automatic synchronization runs only then.
    /// </summary>
    public class ConsoleSession : IDisposable
    {
        private static ConsoleSession _currentSession;
        private static readonly object _lock = new object();

        public static ConsoleSession CurrentSession
        {
            get
            {
                // The lock makes concurrent first reads create a single instance, so SessionSwitch
                // gets only one subscription.
                lock (_lock)
                {
                    if (_currentSession == null)
                    {
                        _currentSession = new ConsoleSession();
                    }
                    return _currentSession;
                }
            }
        }

        private ConsoleSession()
        {
            // No event reports the state at creation time, so the session is assumed active until
            // the first switch arrives.
            Active = true;
            // The static SystemEvents event holds a reference to this instance until Dispose
            // removes the handler.
            SystemEvents.SessionSwitch += SystemEvents_SessionSwitch;
        }

        public bool Active { get; private set; }

        private void SystemEvents_SessionSwitch(object sender, SessionSwitchEventArgs e)
        {
            // Reasons not listed here, such as RemoteDisconnect, leave Active as it was.
            switch (e.Reason)
            {
                case SessionSwitchReason.ConsoleDisconnect:
                case SessionSwitchReason.RemoteConnect:
                case SessionSwitchReason.SessionLock:
                case SessionSwitchReason.SessionLogoff:
                    Active = false;
                    break;
                case SessionSwitchReason.ConsoleConnect:
                case SessionSwitchReason.SessionUnlock:
                case SessionSwitchReason.SessionLogon:
                    Active = true;
                    break;
            }
        }

        public void Dispose()
        {
            SystemEvents.SessionSwitch -= SystemEvents_SessionSwitch;
            lock (_lock)
            {
                // Clearing the field only when it still refers to this instance lets
                // CurrentSession create a new, active object later.
                if (_currentSession == this)
                {
                    _currentSession = null;
                }
            }
        }
    }
}
