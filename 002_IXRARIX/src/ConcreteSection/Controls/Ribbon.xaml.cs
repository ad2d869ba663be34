/*
 * Holds the ribbon's state, reading from and writing to shared static filters, the unit settings
 * and the controller. It also acts as its own binding source. External code calls
 * SetChangeDelegate so that unit-style edits are broadcast, and calls OnChange after model or
 * window changes so that bound properties refresh and the draw-mode toggles re-sync. The mMyChange
 * flag marks a broadcast that the ribbon itself started; if OnChange runs while it is set, the
 * unit and result bindings are not re-raised. The undo and redo drop-downs are rebuilt each time
 * they open, with at most ten entries each, and every entry's Tag holds the step count to pass to
 * the controller.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Ribbon;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Graphics;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Utilities;
using IXRARIX.UI.Controls;
using IXRARIX.ConcreteSection.Properties;

namespace IXRARIX.ConcreteSection.Controls {
    /// <summary>
    /// Interaction logic for Ribbon.xaml
    /// </summary>
    public partial class Ribbon : UserControl, INotifyPropertyChanged {
        /// <summary>
        /// True only while the SelectedUnitStyle setter assigns the new style and runs the
        /// broadcast delegate; cleared right after.
        /// </summary>
        private bool mMyChange = false;
        /// <summary>
        /// Null until SetChangeDelegate is called, and unit-style changes made before then are not
        /// broadcast.
        /// </summary>
        private Action mUnitsChange;
        private int mRibbonIndex = 0;
        /// <summary>
        /// Loaded once and shared by every undo and redo menu item built below.
        /// </summary>
        private readonly BitmapImage mUndoIcon = new BitmapImage(new Uri("pack://application:,,,/IXRARIX.ConcreteSection;component/Controls/RibbonImages/20x20/Undo20.png"));
        private readonly BitmapImage mRedoIcon = new BitmapImage(new Uri("pack://application:,,,/IXRARIX.ConcreteSection;component/Controls/RibbonImages/20x20/Redo20.png"));
        #region constructors
        public Ribbon() {
            // The control is its own DataContext, so the bindings in Ribbon.xaml resolve against
            // the properties of this class.
            DataContext = this;
            InitializeComponent();
            // mRibbon exists only after InitializeComponent, so group setup must come after it.
            RibbonUtilities.SetupRibbonGroups(mRibbon);
        }
        #endregion
        #region delegates
        public void SetChangeDelegate(Action broadCastChange) {
            // Asserts that the delegate is not null before it is stored.
            Debugging.AssertObject(broadCastChange, "change delegate sent to Ribbon");
            mUnitsChange = broadCastChange;
        }
        #endregion
        #region Close Files

        /// <summary>
        /// Re-read on each get; DropDownOpened raises PropertyChanged for this name so the bound
        /// list picks up new entries.
        /// </summary>
        public IEnumerable<RecentFileItem> RecentFiles => Controller.RecentFiles.Items();

        #endregion
        #region unit style
        /// <summary>
        /// combo box for the unit style - the tooltip shows the detailed description
        /// </summary>
        public IEnumerable<string> UnitStyles => Unit.UnitStyleNames;
        public string SelectedUnitStyle {
            get => Unit.UnitStyle;
            set {
                // Null, empty and unchanged values are ignored. String.Compare is case-sensitive,
                // so a name that differs only in case counts as a change.
                if (!String.IsNullOrEmpty(value) && String.Compare(value, Unit.UnitStyle) != 0) {
                    mMyChange = true;
                    Unit.UnitStyle = value;
                    if (mUnitsChange != null) {
                        mUnitsChange();
                    }
                    mMyChange = false;
                }
            }
        }

        #endregion
        #region onchange
        /// <summary>
        /// Service-case names are raised on every call. The draw toggles re-sync only for Data or
        /// Window changes. Unit and result names are skipped when the change came from this
        /// ribbon's own unit-style setter.
        /// </summary>
        internal void OnChange(Change change) {
            OnPropertyChanged("ServiceCases");
            OnPropertyChanged("SelectedServiceCase");
            OnPropertyChanged("ServiceCaseVisibility");
            OnPropertyChanged("ResultCaseVisibility");
            OnPropertyChanged("DesignCaseVisibility");
            if (change.Type == ChangeType.Data || change.Type == ChangeType.Window) {
                // Each toggle is checked only when the filter's mode equals its own mode, so at
                // most one of the six shows as checked.
                mDrawNothing.IsChecked = (ModelFilter.Filter.DrawMode == DrawMode.DRAW_NOTHING);
                mDrawAreas.IsChecked = (ModelFilter.Filter.DrawMode == DrawMode.DRAW_AREAS);
                mDrawCircularBoundary.IsChecked = (ModelFilter.Filter.DrawMode == DrawMode.DRAW_CIRCLE_BOUNDARY);
                mDrawRectangularBoundary.IsChecked = (ModelFilter.Filter.DrawMode == DrawMode.DRAW_RECTANGLE_BOUNDARY);
                mDrawPolygonBoundary.IsChecked = (ModelFilter.Filter.DrawMode == DrawMode.DRAW_POLYGON_BOUNDARY);
                mPlaceReinforcement.IsChecked = (ModelFilter.Filter.DrawMode == DrawMode.PLACE_REINFORCEMENT);
            }
            if (!mMyChange) {
                OnPropertyChanged("UnitStyles");
                OnPropertyChanged("SelectedUnitStyle");
                OnPropertyChanged("ResultCases");
                OnPropertyChanged("SelectedResultCase");
                OnPropertyChanged("EffectiveEquation");
                OnPropertyChanged("UnitStyles");
                OnPropertyChanged("SelectedUnitStyle");

            }

        }
        #endregion
        #region servicecases
        /// <summary>
        /// Backed directly by the model filter's collection, so the combo box follows its add and
        /// remove notifications.
        /// </summary>
        public ObservableCollection<ServiceCase> ServiceCases => ModelFilter.Filter.VisibleLoadCaseOptions;

        public ServiceCase SelectedServiceCase {
            get => ModelFilter.Filter.VisibleServiceCase;
            set {
                // This setter raises its own change notice, unlike SelectedResultCase, which
                // relies on OnChange.
                ModelFilter.Filter.VisibleServiceCase = value;
                OnPropertyChanged("SelectedServiceCase");

            }
        }
        #endregion
        #region visibility
        /// <summary>
        /// determines if the case selector is visible
        /// </summary>
        public System.Windows.Visibility ServiceCaseVisibility => (GraphicsViewport.ActiveViewType == CSGraphicMode.Model)
            ? Visibility.Visible
            : Visibility.Collapsed;

        /// <summary>
        /// determines if the case selector is visible
        /// </summary>
        public System.Windows.Visibility ResultCaseVisibility
        {
            get
            {
                // Visible only in Results mode, while ServiceCaseVisibility is visible only in
                // Model mode, so in any other mode both selectors are collapsed.
                CSGraphicMode graphicMode = GraphicsViewport.ActiveViewType;
                return (graphicMode == CSGraphicMode.Results)
                    ? Visibility.Visible
                    : Visibility.Collapsed;
            }
        }
        #endregion
        #region resultcases
        public ObservableCollection<DisplayRC<ResultCase>> ResultCases => ResultFilter.Filter.VisibleResultCaseOptions;

        public DisplayRC<ResultCase> SelectedResultCase {
            get => ResultFilter.Filter.VisibleDisplayRC;
            set {
                ResultFilter.Filter.VisibleDisplayRC = value;
            }
        }
        #endregion

        #region results
        public string EffectiveEquation {
            get {
                // The prompt is always returned; with a selected case it becomes the prompt, a
                // newline, then "Effective Equation: " and the parent's equation.
                string answer = "Select the visible result case.";
                // With no selected display entry, the null-conditional yields null and only the
                // prompt is returned.
                ResultCase resultCase = SelectedResultCase?.Case;
                if (resultCase != null) {
                    answer += "\nEffective Equation: " + resultCase.Parent.EffectiveEquation;
                }
                return answer;
            }
        }
        #endregion
        #region PropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;
        private void OnPropertyChanged(string propertyName) {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion
        #region quick access bar
        private void UndoItem_Click(object sender, RoutedEventArgs e) {
            if (sender is RibbonMenuItem menuItem) {
                // Tag holds the 1-based position as text, so clicking the third entry gives 3 and
                // undoes the last three actions; non-positive parses are ignored.
                int items = StringHelpers.atoi(menuItem.Tag.ToString());
                if (items > 0) {
                    Controller.Undo(items);
                }
            }
        }
        private void OnShowUndoList(object sender, EventArgs e) {
            // create the menu items
            mUndoButton.Items.Clear();
            // Counts entries as they are added; it becomes each entry's Tag and tooltip count.
            int undo = 0;
            foreach (string undoItem in Controller.UndoItems) {
                undo++;
                RibbonMenuItem mi = new RibbonMenuItem() {
                    Header = undoItem,
                    Tag = undo.ToString(),
                    ImageSource = mUndoIcon
                    ,
                    ToolTip = (undo > 1) ? $"Undo last {undo} items" : "Undo this"
                };
                // provide a specific menuitem template that removes padding and margins
                if (TryFindResource("RibbonMenuItemControlTemplate") is ControlTemplate controlTemplate) {
                    // Applied only when the resource is found; otherwise the default item template
                    // stays.
                    mi.Template = controlTemplate;
                }
                mi.Click += UndoItem_Click;
                mUndoButton.Items.Add(mi);
                // Stops after the tenth entry, so longer undo histories are cut to ten in the
                // menu.
                if (undo >= 10) {
                    return;
                }
            }
        }

        private void RedoItem_Click(object sender, RoutedEventArgs e) {
            if (sender is RibbonMenuItem menuItem) {
                // Same scheme as UndoItem_Click: the Tag's count is passed to Controller.Redo when
                // positive.
                int items = StringHelpers.atoi(menuItem.Tag.ToString());
                if (items > 0) {
                    Controller.Redo(items);
                }
            }

        }
        private void OnShowRedoList(object sender, EventArgs e) {
            // create the menu items
            mRedoButton.Items.Clear();
            // 1-based position of each redo entry, used as its Tag and in its tooltip.
            int redo = 0;
            foreach (string redoItem in Controller.RedoItems) {
                redo++;
                RibbonMenuItem mi = new RibbonMenuItem() {
                    Header = redoItem,
                    Tag = redo.ToString(),
                    ImageSource = mRedoIcon,
                    ToolTip = (redo > 1) ? $"Redo last {redo} undo items" : "Redo this"
                };

                // provide a specific menuitem template that removes padding and margins
                if (TryFindResource("RibbonMenuItemControlTemplate") is ControlTemplate controlTemplate) {
                    mi.Template = controlTemplate;
                }
                mi.Click += RedoItem_Click;
                mRedoButton.Items.Add(mi);
                // Limits the redo menu to ten entries.
                if (redo >= 10) {
                    return;
                }
            }
        }
        #endregion
        #region ribbon index
        /// <summary>
        /// suppresses the ribbon's context menu
        /// </summary>
        private void OnContextMenu(object sender, ContextMenuEventArgs e) {
            // Marking the event handled stops the ribbon's own context menu from opening.
            e.Handled = true;
        }
        /// <summary>
        /// this knows when it needs to update the choices
        /// </summary>
        private void DropDownOpened(object sender, EventArgs e) {
            // Forces the recent-file binding to re-read Controller.RecentFiles whenever the menu
            // opens.
            OnPropertyChanged("RecentFiles");
        }
        /// <summary>
        /// Actipro docking window needs this for the tabs
        /// </summary>
        public int RibbonIndex {
            get => mRibbonIndex;
            set {
                // Raises the notice on every set, even when the value is unchanged.
                mRibbonIndex = value;
                OnPropertyChanged("RibbonIndex");
            }
        }
        #endregion
        #region precision

        /// <summary>
        /// Reads the IncreasePrecision command's tooltip description each time it is bound.
        /// </summary>
        public string PrecisionDescription => UICommands.IncreasePrecision.ToolTipDescription;

        #endregion
    }
}
