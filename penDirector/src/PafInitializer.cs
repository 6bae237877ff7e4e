/*
 * Initializes the PenManager singleton on a background task, retrying every five seconds until it
 * succeeds or Quit is called. Initilaize starts the task, and DoInitializing makes one attempt and
 * raises InitializationSucceeded on success. Quit clears the shared _run flag and blocks until the
 * loop ends.
 */
using System;
using System.Threading.Tasks;
using CommonLogging;
using penDirectorLogic;

// ReSharper disable EmptyGeneralCatchClause
namespace penDirector
{
    internal class PafInitializer
    {
        // Holder of background task! Do NOT remove without redesign.
        private Task _initTask;
        private bool _run = true;

        public PafInitializer()
        {
        }

        public void Initilaize()
        {
            _initTask = new Task(() =>
            {
                while (_run && !DoInitializing())
                    System.Threading.Thread.Sleep(5000);
                // The flag is also cleared after success, so a later Quit returns at once instead
                // of waiting.
                _run = false;
            });

            _initTask.Start();
        }

        public void Quit()
        {
            if (_initTask == null || !_run)
                return;

            _run = false;
            _initTask.Wait();
        }

        public event InitSucceeded InitializationSucceeded;       

        private bool DoInitializing()
        {
            try
            {
                PenManager pm = PenManager.Instance;
                pm.Initialize(FileLoggerImpl.Instance);

                // Handlers run on the background task thread. An exception they throw is caught
                // below and the attempt counts as failed.
                if (InitializationSucceeded != null)
                    InitializationSucceeded();

                return true;
            }
            catch (Exception exc)
            {
                FileLoggerImpl.Instance.error("Failed to initialize Pen Access Framework", exc);
            }

            return false;
        }
    }
}
