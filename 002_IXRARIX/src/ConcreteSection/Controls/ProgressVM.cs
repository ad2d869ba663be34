using System;
using System.ComponentModel;
using System.Windows;
using IXRARIX.Core.Pipeline;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// The status bar's view of the project's meshing and analysis progress. The pipeline reports
    /// on its worker thread; the view model passes each change on to the UI thread.
    /// </summary>
    public class ProgressVM : INotifyPropertyChanged
    {
        private IEventTaskProgress mTask;

        /// <summary>
        /// Watches the given progress (null for none) instead of the one watched before.
        /// </summary>
        public void SetTask(IEventTaskProgress task)
        {
            if (ReferenceEquals(task, mTask))
                return;
            if (mTask != null)
                mTask.Changed -= OnTaskChanged;
            mTask = task;
            if (mTask != null)
                mTask.Changed += OnTaskChanged;
            OnTaskChanged(null, EventArgs.Empty);
        }

        public bool IsActive => mTask?.IsActive ?? false;

        public Visibility Visibility => IsActive ? Visibility.Visible : Visibility.Collapsed;

        /// <summary>
        /// A task that cannot tell how far it is shows a moving bar.
        /// </summary>
        public bool IsIndeterminate => mTask?.Cycle ?? false;

        public double Percent => IsActive ? 100.0 * Math.Max(0.0, Math.Min(1.0, mTask.Fraction)) : 0.0;

        public string Text => IsActive ? (string.IsNullOrEmpty(mTask.Message) ? mTask.Name : mTask.Name + ": " + mTask.Message) : mTask?.Status;

        private void OnTaskChanged(object sender, EventArgs e)
        {
            var dispatcher = Application.Current?.Dispatcher;
            if (dispatcher != null && !dispatcher.CheckAccess())
            {
                dispatcher.BeginInvoke(new Action(() => OnTaskChanged(sender, e)));
                return;
            }
            OnPropertyChanged(string.Empty);
        }

        #region Property Change Events
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion
    }
}
