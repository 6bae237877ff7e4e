using System;
using System.Threading;
using System.Windows.Forms;

namespace penDirector
{
    /// <summary>
    /// Runs work off the UI thread and brings its result back to it.
    /// </summary>
    internal static class Extensions
    {
        /// <summary>
        /// Runs the delegate on the control's thread, waiting for it; on that thread it runs at once.
        /// </summary>
        public static void InvokeOnOtherThreadIfRequired(this Control control, Delegate method)
        {
            if (control.InvokeRequired)
            {
                control.Invoke(method);
            }
            else if (method is MethodInvoker)
            {
                ((MethodInvoker)method)();
            }
            else if (method is Action)
            {
                ((Action)method)();
            }
            else
            {
                method.DynamicInvoke();
            }
        }

        /// <summary>
        /// Runs work on a new thread and hands its result to done on the control's thread.
        /// </summary>
        public static Thread UpdateUIAsync<T>(this Control control, Func<T> work, Action<StubTask<T>> done)
        {
            return Start(() =>
            {
                StubTask<T> task = new StubTask<T>();
                task.Result = work();
                control.InvokeOnOtherThreadIfRequired((MethodInvoker)(() => done(task)));
            });
        }

        public static Thread UpdateUIAsync(this Control control, Action work, Action<StubTask> done)
        {
            return Start(() =>
            {
                work();
                control.InvokeOnOtherThreadIfRequired((MethodInvoker)(() => done(new StubTask())));
            });
        }

        /// <summary>
        /// Without a control, done runs in the synchronization context of the calling (UI) thread.
        /// </summary>
        public static Thread UpdateUIAsync<T>(Func<T> work, Action<StubTask<T>> done)
        {
            SynchronizationContext context = SynchronizationContext.Current;
            return Start(() =>
            {
                StubTask<T> task = new StubTask<T>();
                task.Result = work();
                if (context != null)
                {
                    context.Send(state => done(task), null);
                }
                else
                {
                    done(task);
                }
            });
        }

        private static Thread Start(ThreadStart body)
        {
            Thread thread = new Thread(() =>
            {
                try
                {
                    body();
                }
                catch (ThreadAbortException)
                {
                }
                catch (ObjectDisposedException)
                {
                    // the control went away before the result came back
                }
                catch (InvalidOperationException)
                {
                    // the control's handle is gone
                }
            });
            thread.IsBackground = true;
            thread.Start();
            return thread;
        }
    }
}
