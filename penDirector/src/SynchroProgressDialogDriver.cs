/*
 * Drives a SynchroProgressDialog as one IJobVisual, passing job start, progress and completion on
 * to it. Every access to the dialog is wrapped in a MethodInvoker and handed to the main form's
 * InvokeOnOtherThreadIfRequired. The dialog is created or reused only in JobStarted, and only when
 * the ShowProgressBar setting is true. Otherwise the field is cleared, so Visible, Show, Hide,
 * JobProgressing and JobCompleted do nothing until a later JobStarted creates a dialog.
 */
using penDirectorLogic;
using System.Windows.Forms;
using Evmetix.LogInterface;

namespace penDirector
{
    class SynchroProgressDialogDriver : IJobVisual
    {
        /// <summary>
        /// Null until JobStarted runs with ShowProgressBar on, and set back to null whenever a job
        /// starts with that setting off.
        /// </summary>
        SynchroProgressDialog _progressBarDialog = null;
        MainForm _mainForm = null;
        public SynchroProgressDialogDriver(MainForm mainForm)
        {
            _mainForm = mainForm;
        }

        public bool Visible
        {
            get
            {
                if (_progressBarDialog == null)
                {
                    return false;
                }
                // The result comes back through the captured res, which stays false unless the
                // delegate has run.
                bool res = false;
                _mainForm.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
                {
                    res = _progressBarDialog.Visible;
                }));
                return res;
            }
        }
        public void Hide()
        {
            if (_progressBarDialog == null)
            {
                return;
            }
            _mainForm.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                _progressBarDialog.Visible = false;
            }));
        }
        public void Show()
        {
            if (_progressBarDialog == null)
            {
                return;
            }
            _mainForm.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                // A dialog that has been disposed since the last job start is left alone rather
                // than made visible.
                if (_progressBarDialog.IsDisposed == false)
                {
                    _progressBarDialog.Visible = true;
                }
            }));

        }
        // Before antything else is done
        public void JobStarted(string penSerial)
        {
            _mainForm.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                // The setting is read again at each job start, so changing it takes effect on the
                // next job. Unboxing to bool throws if the property is null or not a bool.
                if ((bool)penDirectorSettings.Instance.GetProperty("ShowProgressBar"))
                {
                    // The same dialog instance is reused across jobs until it is disposed.
                    if ((_progressBarDialog == null) || (_progressBarDialog.IsDisposed == true))
                    {
                        _progressBarDialog = new SynchroProgressDialog();
                    }

                }
                else
                {
                    _progressBarDialog = null;
                }
                if (_progressBarDialog != null)
                {
                    // The timer is reset once per job start, before the dialog is shown and given
                    // the serial.
                    _progressBarDialog.ResetTimer();
                    _progressBarDialog.TopMost = true;
                    if (_progressBarDialog.Visible == false)
                    {
                        _progressBarDialog.Show();
                    }
                    // Do not trust the topmost...
                    _progressBarDialog.Focus();
                    _progressBarDialog.JobStarted(penSerial);
                }
            }));
        }


        public bool JobProgressing(int percents, object stateInfoObject)
        {
            _mainForm.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                if (_progressBarDialog != null)
                {
                    _progressBarDialog.JobProgressing(percents, stateInfoObject);
                }
            }));
            // Returns true whether or not a dialog exists.
            return true;
        }

        public InterupResult JobInterrupt(InterruptReason reason, object failingObject)
        {
            // No dialog is shown for interruptions and no answer given, so in the JobVisualList the
            // answer of the visualizer that asks the user stands.
            return InterupResult.NotApplicable;
        }

        public void JobCompleted(ITransaction transactionReport)
        {
            _mainForm.InvokeOnOtherThreadIfRequired(new MethodInvoker(delegate()
            {
                if (_progressBarDialog != null)
                {
                    _progressBarDialog.JobCompleted(transactionReport);
                }
            }));
        }
    }

}
