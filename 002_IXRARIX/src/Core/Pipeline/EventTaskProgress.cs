using System;

namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// Task progress that tells its watchers of every change, together with the level and status
    /// of the pipeline it belongs to.
    /// </summary>
    public class EventTaskProgress : TaskProgress, IEventTaskProgress
    {
        private double mLevel;
        private string mStatus;

        public event EventHandler Changed;

        public double Level
        {
            get { return mLevel; }
            set
            {
                mLevel = value;
                OnChanged();
            }
        }

        public string Status
        {
            get { return mStatus; }
            set
            {
                mStatus = value;
                OnChanged();
            }
        }

        protected override void OnChanged()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }
    }
}
