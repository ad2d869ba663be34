/*
 * Keeps a tabbed side panel of filter, grid, section-property, modify, result and report panels in
 * step with the active graphic mode. The host passes each Data.Change to OnChange. OnChange
 * records the mode in mCurrentGraphicMode and raises PropertyChanged for the visibility and
 * caption properties, which the control's XAML can bind to because DataContext is the control
 * itself. It then forwards the change to the filters and child panels and finally picks a tab.
 * OnItemVisibilityChanged moves the selection off a tab that has just been hidden, choosing a
 * replacement from the current mode.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace IXRARIX.ConcreteSection.Controls
{
    public partial class ProjectManager : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// Drives every visibility and caption property below; it starts as Model and changes only
        /// through a ViewTypeChange in OnChange.
        /// </summary>
        private CSGraphicMode mCurrentGraphicMode;

        /// <summary>
        /// changeMessage is not stored; only the grid inspector's callback captures it, so grid
        /// edits publish a Window change through it.
        /// </summary>
        public ProjectManager(Action<Data.Change> changeMessage)
        {
            mCurrentGraphicMode = CSGraphicMode.Model;
            DataContext = this;

            InitializeComponent();

            this.mModelFilterInspector.Inspector = new UI.Inspector.SingleInspector(Filters.ModelFilter.Filter);
            this.mResultFilterInspector.Inspector = new UI.Inspector.SingleInspector(Filters.ResultFilter.Filter);
            this.mInteractionGraphFilterInspector.Inspector = new UI.Inspector.SingleInspector(Filters.InteractionGraphFilter.Filter);
            // Each time the grid inspector invokes this callback, it publishes a Window change and
            // then sets the modification warning.
            this.mGridInspector.Inspector = new UI.Graphics.Grids.GridInspector(() =>
            {
                changeMessage(new Data.Change(Data.ChangeType.Window));
                Management.CS.Controller.SetModificationWarning();
            }, true);
            this.mSectionInspector.Inspector = new Inspectors.Results.SectionPropertyInspector();
            this.mSectionInspector.Control.NameWidth = 150;
        }

        internal void OnChange(Data.Change change)
        {
            if (change is ViewTypeChange)
            {
                // Notifications are raised only when the mode really differs, so a repeated
                // ViewTypeChange to the same mode does not re-notify bindings.
                if (mCurrentGraphicMode != ((ViewTypeChange)change).Mode)
                {
                    mCurrentGraphicMode = ((ViewTypeChange)change).Mode;

                    // These names are plain strings and must match the property names exactly, or
                    // the bound controls will not update.
                    OnPropertyChanged("ModifyVis");
                    OnPropertyChanged("ModelFilterName");
                    OnPropertyChanged("ModelFilterVis");
                    OnPropertyChanged("ResultFilterVis");
                    OnPropertyChanged("ResultsVis");
                    OnPropertyChanged("ReportFilterVis");
                    OnPropertyChanged("InteractionGraphFilterVis");

                    OnPropertyChanged("GridVis");
                    OnPropertyChanged("PropVis");
                }
            }

            // Every change, whatever its type, reaches the three filter handlers and the child
            // controls below.
            ModelFilterChange(change);
            ResultFilterChange(change);
            InteractionGraphFilterChange(change);

            this.mModifyControl.OnChange(change);
            this.mResultControl.OnChange(change);
            // The grid inspector is told only whether this is a Project change.
            GridInspector.OnChange(change.Type == Data.ChangeType.Project);
            (mSectionInspector.Inspector as IXRARIX.ConcreteSection.Inspectors.Results.SectionPropertyInspector)?.HandelChange();

            // This runs after mCurrentGraphicMode has been updated, so a ViewTypeChange into
            // ReportView is already forwarded to the report inspectors.
            ReportViewChange(change);

            // This runs last, after visibilities and child panels have reacted to the change.
            SetSelectedTab(change);
        }

        private void SetSelectedTab(Data.Change change)
        {
            // The tab choice follows the viewport's ActiveViewType, not mCurrentGraphicMode; only
            // Model and ReportView select a tab, and every other mode leaves the selection as it
            // is.
            switch (Graphics.GraphicsViewport.ActiveViewType)
            {
                case CSGraphicMode.Model:
                    // In Model view, a selection change brings the first tab forward.
                    if (Data.ChangeType.Selection == change.Type)
                        this.mTabControl.SelectedIndex = 0;
                    break;

                case CSGraphicMode.BendingDiagram:
                    break;

                case CSGraphicMode.MomentXDiagram:
                    break;

                case CSGraphicMode.MomentYDiagram:
                    break;

                case CSGraphicMode.Results:
                    break;

                case CSGraphicMode.ResultsDiagram:
                    break;

                case CSGraphicMode.ReportView:
                    // Report table selections, settings changes and report creation show the
                    // report filter tab, while switching into report view shows the report table
                    // tab.
                    if (Data.ChangeType.ReportTableSelect == change.Type || Data.ChangeType.ReportSettings == change.Type)
                    {
                        var index = IndexOf(mReportFilterInspector);
                        mTabControl.SelectedIndex = index;
                    }
                    else if (Data.ChangeType.ReportCreated == change.Type)
                    {
                        var index = IndexOf(mReportFilterInspector);
                        mTabControl.SelectedIndex = index;
                    }
                    else if (change is ViewTypeChange)
                    {
                        var index = IndexOf(mReportTableInspector);
                        mTabControl.SelectedIndex = index;
                    }
                    break;

                case CSGraphicMode.SectionGeneratorView:
                    break;

                case CSGraphicMode.SurfaceDiagram:
                    break;

                case CSGraphicMode.None:
                    break;

                default:
                    break;
            }
        }

        private void ModelFilterChange(Data.Change change)
        {
            // The shared static filter updates itself from the change before its inspector
            // redraws, so the inspector shows the new values.
            Filters.ModelFilter.Filter.OnChange(change);
            mModelFilterInspector.Inspector.Refresh();
        }

        private void ResultFilterChange(Data.Change change)
        {
            Filters.ResultFilter.Filter.OnChange(change);
            mResultFilterInspector.Inspector.Refresh();

            // ShowModel is part of the ModelFilterVis rule in Results mode, so toggling it must
            // re-evaluate that binding even though the mode is unchanged.
            if (change is Filters.FilterChange && ((Filters.FilterChange)change).ChangedProperty == "ShowModel")
                OnPropertyChanged("ModelFilterVis");
        }

        private void InteractionGraphFilterChange(Data.Change change)
        {
            // The interaction-graph inspector is refreshed only while it is visible; the change
            // argument is not used.
            if (mInteractionGraphFilterInspector.IsVisible)
                mInteractionGraphFilterInspector.Inspector.Refresh();
        }

        private void ReportViewChange(Data.Change change)
        {
            // The report inspectors receive changes only while the stored mode is ReportView.
            if (CSGraphicMode.ReportView == mCurrentGraphicMode)
            {
                mReportTableInspector.OnChange(change);
                mReportFilterInspector.OnChange(change);
            }
        }

        /// <summary>
        /// Finds the tab whose Content is the given object, compared by reference; non-TabItem
        /// entries are skipped, and -1 comes back when no tab holds it.
        /// </summary>
        private int IndexOf(Object o)
        {
            for (int i = 0; i < mTabControl.Items.Count; i++)
            {
                if (mTabControl.Items[i] is TabItem)
                {
                    TabItem item = (TabItem)mTabControl.Items[i];
                    if (item?.Content == o)
                        return i;
                }
            }
            return -1;
        }

        private void CreateTreeChange(Data.Change change)
        {
        }

        /// <summary>
        /// ModifyVis and GridVis share one rule: they are visible in Model mode only.
        /// </summary>
        public Visibility ModifyVis
        {
            get
            {
                if (CSGraphicMode.Model == mCurrentGraphicMode)
                    return Visibility.Visible;
                else
                    return Visibility.Collapsed;
            }
        }

        public Visibility GridVis
        {
            get
            {
                if (CSGraphicMode.Model == mCurrentGraphicMode)
                    return Visibility.Visible;
                else
                    return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// This is the inverse of the rule above, extended to ReportView: it is hidden in Model and
        /// ReportView and visible in every other mode, including None.
        /// </summary>
        public Visibility PropVis
        {
            get
            {
                if (CSGraphicMode.Model == mCurrentGraphicMode || CSGraphicMode.ReportView == mCurrentGraphicMode)
                    return Visibility.Collapsed;
                else
                    return Visibility.Visible;
            }
        }

        /// <summary>
        /// Supplies the filter caption: in Model mode the tab reads "Filter", and elsewhere it
        /// reads "Model Filter" to tell it apart from the result filter.
        /// </summary>
        public string ModelFilterName
        {
            get
            {
                if (CSGraphicMode.Model == mCurrentGraphicMode)
                    return "Filter";
                else
                    return "Model Filter";
            }
        }

        /// <summary>
        /// The model filter also appears in Results mode, but only when the result filter's
        /// ShowModel is set; for example, Results with ShowModel false gives Collapsed.
        /// </summary>
        public Visibility ModelFilterVis
        {
            get
            {
                if (CSGraphicMode.Model == mCurrentGraphicMode)
                    return Visibility.Visible;
                else if (CSGraphicMode.Results == mCurrentGraphicMode && Filters.ResultFilter.Filter.ShowModel)
                    return Visibility.Visible;
                else
                    return Visibility.Collapsed;
            }
        }

        public Visibility ResultFilterVis
        {
            get
            {
                if (CSGraphicMode.Results == mCurrentGraphicMode)
                    return Visibility.Visible;
                else
                    return Visibility.Collapsed;
            }
        }

        public Visibility ResultsVis
        {
            get
            {
                if (CSGraphicMode.Results == mCurrentGraphicMode)
                    return Visibility.Visible;
                else
                    return Visibility.Collapsed;
            }
        }

        public Visibility ReportFilterVis
        {
            get
            {
                if (CSGraphicMode.ReportView == mCurrentGraphicMode)
                    return Visibility.Visible;
                else
                    return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// These five diagram modes are the only ones that show the interaction-graph filter.
        /// </summary>
        public Visibility InteractionGraphFilterVis
        {
            get
            {
                switch (mCurrentGraphicMode)
                {
                    case CSGraphicMode.MomentXDiagram:
                    case CSGraphicMode.MomentYDiagram:
                    case CSGraphicMode.BendingDiagram:
                    case CSGraphicMode.SurfaceDiagram:
                    case CSGraphicMode.ResultsDiagram:
                        return Visibility.Visible;

                    default:
                        return Visibility.Collapsed;
                }
            }
        }

        public UI.Inspector.Inspector InteractionGraphInspector
        {
            get
            {
                return this.mInteractionGraphFilterInspector.Inspector;
            }
        }

        /// <summary>
        /// This cast assumes mGridInspector still holds the GridInspector assigned in the
        /// constructor.
        /// </summary>
        public UI.Graphics.Grids.GridInspector GridInspector
        {
            get
            {
                return (UI.Graphics.Grids.GridInspector)mGridInspector.Inspector;
            }
        }

        /// <summary>
        /// When the selected tab becomes hidden, selection jumps to a tab suited to the current
        /// mode; for example, in Results mode it moves to index 1.
        /// </summary>
        private void OnItemVisibilityChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            TabItem item = sender as TabItem;
            // Only a tab that is becoming non-visible is handled, and only when it is the one
            // currently selected.
            if (item != null && item.Visibility != Visibility.Visible)
            {
                TabControl control = item.Parent as TabControl;
                if (control != null)
                {
                    if (control.SelectedItem == item)
                    {
                        int index = -1;
                        switch (mCurrentGraphicMode)
                        {
                            case CSGraphicMode.Model:
                                index = 0;
                                break;

                            case CSGraphicMode.Results:
                                index = 1;
                                break;

                            case CSGraphicMode.ReportView:
                                // Report view falls back to the fixed tab position 5, unlike the
                                // diagram modes, which look up their tab by content.
                                index = 5;
                                break;

                            case CSGraphicMode.MomentXDiagram:
                            case CSGraphicMode.MomentYDiagram:
                            case CSGraphicMode.BendingDiagram:
                            case CSGraphicMode.SurfaceDiagram:
                            case CSGraphicMode.ResultsDiagram:
                                index = IndexOf(mInteractionGraphFilterInspector);
                                break;
                        }
                        // A mode with no case leaves index at -1, and a lookup that finds nothing
                        // also gives -1, so the selection stays unchanged in both cases.
                        if (index >= 0 && index < control.Items.Count)
                            control.SelectedIndex = index;
                    }
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The event is raised only when it has subscribers.
        /// </summary>
        private void OnPropertyChanged(string info)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(info));
        }
    }
}
