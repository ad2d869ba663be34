/*
 * Status bar that shows project progress and the viewport's mouse position, the latter only in the
 * Model and Results views. The markup is loaded in OnLoaded, so the ProgressVM and its bindings
 * exist only after the control loads, and until then SetProgress does nothing. Project changes
 * point the progress model at the open project's progress, and window changes make bindings
 * re-read MouseLocation.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Graphics;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// Interaction logic for StatusBar.xaml
    /// </summary>
    public partial class StatusBar : UserControl, INotifyPropertyChanged
    {
        private ProgressVM mModel;
        private string mMouseLocation;

        #region Constructors
        public StatusBar()
        {
            mModel = null;
            mMouseLocation = null;

            Loaded += OnLoaded;
        }
        #endregion

        public void OnChange(Data.Change change)
        {
            if (change.Type == Data.ChangeType.Project)
            {
                SetProgress();
            }
            else if (change.Type == Data.ChangeType.Window)
            {
                // A window change can switch the view type, which decides whether MouseLocation is
                // null, so its binding is re-read.
                OnPropertyChanged(nameof(MouseLocation));
            }
        }

        public void SetMouseLocation(string position)
        {
            mMouseLocation = position;
            OnPropertyChanged(nameof(MouseLocation));
        }

        /// <summary>
        /// In other views the stored position is kept but hidden, and it shows again when the view
        /// returns to Model or Results.
        /// </summary>
        public string MouseLocation => GraphicsViewport.ActiveViewType == CSGraphicMode.Results || GraphicsViewport.ActiveViewType == CSGraphicMode.Model ?
            mMouseLocation : null;

        private void SetProgress()
        {
            // With no project open the progress model is cleared; while mModel is still null, both
            // calls are skipped.
            if (Management.CS.Controller.IsProjectOpen)
                mModel?.SetTask(Management.CS.Controller.Project.Progress);
            else mModel?.SetTask(null);
        }

        #region Property Change Events
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            var handler = PropertyChanged;
            handler?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            InitializeComponent();
            mModel = new ProgressVM();
            ProgressGrid.DataContext = mModel;
            // The progress grid's own DataContext was set first and is not replaced by this
            // inherited one, so it keeps binding to the ProgressVM while the rest binds to this
            // control.
            DataContext = this;
            // On programOpen, the Project Change event is fired before the window finishes loading.
            // Thus we need get the progress of the Project manually in the case the window is finishing loading right now.
            SetProgress();
        }
    }
}
