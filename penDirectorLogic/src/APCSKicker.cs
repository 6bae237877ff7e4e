/*
 * Watches a Windows service on a background thread. Start launches the thread, which wakes every
 * 30 seconds, reads the service's status and writes an info log whenever it is not Running. Stop
 * sets the auto-reset handle, so the thread's next wait returns true and the loop exits.
 */
using System;
using System.ServiceProcess;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    public class APCSKicker
    {
        private readonly string serviceName = "APCS";
        private System.Threading.EventWaitHandle _exitThreadWH;
        private System.Threading.Thread _thread;
        private ILogger _logger;

        public APCSKicker(ILogger logger)
        {
            _logger = logger;
            _exitThreadWH = new System.Threading.EventWaitHandle(false, System.Threading.EventResetMode.AutoReset);
            _thread = new System.Threading.Thread(APCSKickerThread);
            _thread.Name = "APCSKicker";
        }

        public void Start()
        {
            _thread.Start();
        }

        public void Stop()
        {
            _exitThreadWH.Set();
        }

        private void APCSKickerThread()
        {
            int kickingPeriod = 30000;
            while (true)
            {
                // WaitOne returns true only after Stop has set the handle, so the first status
                // check happens 30 seconds after Start rather than immediately.
                if (_exitThreadWH.WaitOne(kickingPeriod, false)) return;
                try
                {
                    ServiceController sc = new ServiceController(serviceName);
                    if (sc.Status != ServiceControllerStatus.Running)
                    {
                        _logger.info("APCS is stopped.");
                    }
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
