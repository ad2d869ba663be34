using System;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Threading;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Controls;

namespace IXRARIX.ConcreteSection.Dialogs
{
    public class ThreadedProgressDialog
    {
        #region Private Fields
        private Task _compute;
        private CancellationTokenSource _cancel;
        private readonly Window _owner;
        #endregion

        #region Interface
        public async void Start(CancelTaskProgress progress)
        {
            // Make sure we have a fresh cancellation token
            CancellationTokenSource previousCancel = _cancel;
            _cancel = new CancellationTokenSource();
            CancellationToken cancelToken = _cancel.Token;
            // Stop any dialog that is still running
            if (previousCancel != null)
            {
                previousCancel.Cancel();
                // Waits until the old dialog thread has closed its window before a new one opens,
                // so two dialogs never show at once.
                await TaskHelpers.AwaitCatchCancel(_compute);
            }
            // Owner bounds are read here on the owner's thread because the dialog thread cannot
            // touch the owner window.
            Rect ownerBounds = new Rect(_owner.Left, _owner.Top, _owner.Width, _owner.Height);
            // Create the progress dialog
            _compute = RunDialogBackground(ownerBounds, progress, cancelToken);
            await _compute;
        }

        public void Stop()
        {
            if (_cancel != null)
                _cancel.Cancel();
        }
        #endregion

        #region Static Methods
        private static Task<int> RunDialogBackground(Rect ownerBounds,
            CancelTaskProgress progress,
            CancellationToken cancel)
        {
            var tcs = new TaskCompletionSource<int>();

            // Don't start if we're already canceled, or dialog is going to fail
            if (cancel.IsCancellationRequested || (progress == null))
                tcs.SetResult(0);
            // Start the background thread
            else
            {
                var thread = new Thread(RunDialog);
                // WPF windows need an STA thread; this thread runs its own dispatcher loop through
                // ShowDialog.
                thread.SetApartmentState(ApartmentState.STA);
                thread.Start();
            }

            // Local function to run the dialog in its own thread
            void RunDialog()
            {
                ProgressDialog pW;

                // Wait for slowest possible call to compute time to finish
                if (WaitForCancel(cancel, 2000))
                {
                    tcs.SetResult(0);
                    return;
                }
                // Create the dialog
                pW = new ProgressDialog(progress, ownerBounds, progress.CanCancel, false);
                // Setup kill timer
                Action idleTask = () =>
                {
                    // Close the dialog
                    pW.Close();
                    tcs.SetResult(0);
                };
                // The timer is created on this thread, so its ticks run on the dialog's dispatcher
                // and may call Close directly.
                StartCancelTimer(cancel, idleTask);
                // Run the dialog
                pW.ShowDialog();
            }
            return tcs.Task;
        }

        private static bool WaitForCancel(CancellationToken cancel, int maxWait)
        {
            int timeout = 0;
            // Pause maximum computation time, or until calculation timer thread stops
            while (timeout < maxWait)
            {
                if (cancel.IsCancellationRequested)
                    return true;
                else
                {
                    // Polls every 100 ms, so cancellation is seen at most about 100 ms late; a
                    // maxWait of 2000 gives 20 checks.
                    Task.Delay(100).Wait();
                    timeout += 100;
                }
            }
            return cancel.IsCancellationRequested;
        }

        private static void StartCancelTimer(CancellationToken cancel, Action action)
        {
            // Do any more initialization we still need to do
            DispatcherTimer timer = new DispatcherTimer();
            timer.Interval = new TimeSpan(0, 0, 0, 0, 100);
            timer.Tick += new EventHandler(
                // Local function to check for cancellation
                (sender, e) =>
                {
                    if (cancel.IsCancellationRequested)
                    {
                        action();
                        // Stopping after the action runs it once, so SetResult is never called
                        // twice.
                        timer.Stop();
                    }
                });
            timer.Start();
        }
        #endregion
    }
}
