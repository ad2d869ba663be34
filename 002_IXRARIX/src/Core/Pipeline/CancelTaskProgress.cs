using System.Threading;

namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// Task progress whose watcher may cancel the task, through the task's own cancellation source.
    /// </summary>
    public class CancelTaskProgress : EventTaskProgress
    {
        private readonly CancellationTokenSource mSource;

        /// <param name="source">The task's source; null when the task cannot be cancelled.</param>
        public CancelTaskProgress(CancellationTokenSource source)
        {
            mSource = source;
        }

        public bool CanCancel => mSource != null;

        public void Cancel()
        {
            mSource?.Cancel();
        }
    }
}
