namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// The progress of the task a worker runs: its name, the step it is on and how far along it is.
    /// Written by the worker thread, read by whoever shows it.
    /// </summary>
    public class TaskProgress
    {
        private bool mCycle;

        /// <summary>
        /// The task being run, or null when no task is active.
        /// </summary>
        public string Name { get; private set; }

        public string Message { get; private set; }

        /// <summary>
        /// From 0 to 1.
        /// </summary>
        public double Fraction { get; private set; }

        public bool IsActive => Name != null;

        /// <summary>
        /// True when the task cannot tell how far along it is, so the display just cycles.
        /// </summary>
        public bool Cycle
        {
            get { return mCycle; }
            set
            {
                mCycle = value;
                OnChanged();
            }
        }

        /// <summary>
        /// Begins a task from nothing done.
        /// </summary>
        public void StartNew(string name)
        {
            Name = name;
            Message = null;
            Fraction = 0;
            mCycle = false;
            OnChanged();
        }

        public void ReportProgress(string message, double fraction)
        {
            Message = message;
            Fraction = fraction;
            OnChanged();
        }

        /// <summary>
        /// Leaves no task active.
        /// </summary>
        public void Reset()
        {
            Name = null;
            Message = null;
            Fraction = 0;
            mCycle = false;
            OnChanged();
        }

        protected virtual void OnChanged()
        {
        }
    }
}
