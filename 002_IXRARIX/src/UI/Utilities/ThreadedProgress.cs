using System;
using System.Threading;
using System.Windows;
using System.Windows.Threading;
using IXRARIX.Core.Pipeline;
using IXRARIX.UI.Controls;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Shows a task's progress while the program's own window is busy. The progress window runs on
    /// a thread of its own, so it keeps drawing while the user interface thread works.
    /// </summary>
    public class ThreadedProgress
    {
        /// <summary>
        /// A task that ends within this time shows no window at all.
        /// </summary>
        private const int cDelay = 1000;

        private CancellationTokenSource mStop;

        /// <summary>
        /// Starts following the progress, over the owner window; a window already shown is closed.
        /// </summary>
        /// <param name="immediate">True to show the window at once rather than after a short delay.</param>
        public void Start(IEventTaskProgress progress, Window owner, bool immediate)
        {
            Stop();
            if (progress == null)
            {
                return;
            }

            mStop = new CancellationTokenSource();
            CancellationToken stop = mStop.Token;
            // The owner is read here, on its own thread; the progress thread cannot touch it.
            var ownerBounds = new Rect(owner.Left, owner.Top, owner.ActualWidth, owner.ActualHeight);
            bool canCancel = (progress as CancelTaskProgress)?.CanCancel ?? false;

            var thread = new Thread(() => Run(progress, ownerBounds, canCancel, immediate ? 0 : cDelay, stop));
            thread.SetApartmentState(ApartmentState.STA);
            thread.IsBackground = true;
            thread.Start();
        }

        /// <summary>
        /// Closes the progress window, or keeps it from opening.
        /// </summary>
        public void Stop()
        {
            mStop?.Cancel();
            mStop = null;
        }

        private static void Run(IEventTaskProgress progress, Rect ownerBounds, bool canCancel, int delay, CancellationToken stop)
        {
            if (stop.WaitHandle.WaitOne(delay))
            {
                return;
            }

            var dialog = new ProgressDialog(progress, ownerBounds, canCancel);
            // The timer belongs to this thread's dispatcher, so it may close the window itself.
            var timer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(100) };
            timer.Tick += (s, e) =>
            {
                if (stop.IsCancellationRequested)
                {
                    timer.Stop();
                    dialog.Close();
                }
            };
            timer.Start();
            dialog.ShowDialog();
            Dispatcher.CurrentDispatcher.InvokeShutdown();
        }
    }
}
