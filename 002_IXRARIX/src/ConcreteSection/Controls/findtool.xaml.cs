/*
 * Keeps a tabbed set of report tables in step with project edits, view switches and selection,
 * rebuilding rows only for the tab on screen. The constructor builds one TextReport and one
 * FindToolTabItem for each primary Core, Loads or Results table, and all the tabs share that
 * report. OnChange is the entry point. Project, data, window, units and analysis changes mark the
 * affected tabs in DirtyFlag, a project change swaps in a fresh report, and window changes re-sync
 * the case filters and re-pick the tab. GenerateActiveTabReport clears a tab's flag once its rows
 * are rebuilt, and LastSelectedTab restores the tab last shown when a view type comes back.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Graphics;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// Interaction logic for FindTool.xaml
    /// </summary>
    public partial class FindTool : UserControl
    {
        /// <summary>
        /// Report shared by every tab; NewReport replaces it on a project change and points each
        /// tab at the new instance.
        /// </summary>
        private TextReport mTextReport;
        private ObservableCollection<FindToolTabItem> mTabItems;
        /// <summary>
        /// True means the tab's rows are stale and must be regenerated the next time it is shown;
        /// every tab gets a key, set to true, in the constructor, so the indexer reads below always
        /// find one.
        /// </summary>
        private Dictionary<FindToolTabItem, bool> DirtyFlag;
        /// <summary>
        /// Tab last shown for each view type; Model and Results start with null, and other view
        /// types gain a key the first time they are left.
        /// </summary>
        private Dictionary<CSGraphicMode, FindToolTabItem> LastSelectedTab;
        /// <summary>
        /// Tab whose rows were last generated; GenerateActiveTabReport compares it with the
        /// selected tab to detect a switch.
        /// </summary>
        private FindToolTabItem mCurrentTab;
        /// <summary>
        /// View type seen at the last UpdateVisibleTabs call; it starts as SurfaceDiagram, so the
        /// first Model or Results update counts as a view switch.
        /// </summary>
        private CSGraphicMode mCurrentViewType;

        #region Constructors
        public FindTool()
        {
            mTabItems = new ObservableCollection<FindToolTabItem>();
            DirtyFlag = new Dictionary<FindToolTabItem, bool>();
            LastSelectedTab = new Dictionary<CSGraphicMode, FindToolTabItem>();
            
            // DataContext is set before InitializeComponent so bindings in the markup see this
            // control from the start.
            DataContext = this;
            InitializeComponent();
            mTextReport = new TextReport(Controller.Project, ReportStatus.SystemReport);
            mTextReport.Name = "FT Report " + (DateTime.Now.Second);

            // Only primary tables in the Core, Loads or Results groups get a tab, and each starts
            // dirty so that its first display generates rows.
            foreach (var tb in mTextReport.AvailableTables.Where(tb => TableNeededForFindTool(tb)))
            {
                var tabItem = new FindToolTabItem(mTabControl, tb, false);
                tabItem.SetReport(mTextReport);
                mTabItems.Add(tabItem);
                DirtyFlag.Add(tabItem, true);
            }

            LastSelectedTab.Add(CSGraphicMode.Model, null);
            LastSelectedTab.Add(CSGraphicMode.Results, null);

            mTabControl.SelectedIndex = 0;
            mTabControl.DataContext = mTabItems;
            // With mCurrentTab null, the first GenerateActiveTabReport call always treats the
            // selected tab as a switch.
            mCurrentTab = null;
            mCurrentViewType = CSGraphicMode.SurfaceDiagram;

            PreviewKeyDown += OnPreviewKeyDown;
        }
        #endregion

        public bool IsObjectVisible(BaseData obj)
        {
            // False for a null object, a hidden control, no current tab or a table without
            // generated rows; otherwise the table's rows must contain obj.
            return obj != null && Visibility == Visibility.Visible && mTabControl != null && mCurrentTab?.Table?.HaveGeneratedRows == true && mCurrentTab.Table.RowsContain(obj);
        }

        internal static bool IsFindToolTable()
        {
            // True for any view type other than Model and Results; in those other views OnChange
            // only tracks project changes.
            return GraphicsViewport.ActiveViewType != CSGraphicMode.Model && GraphicsViewport.ActiveViewType != CSGraphicMode.Results;
        }

        public void OnChange(Change change, bool isVisible)
        {
            if (Controller.IsProjectOpen)
            {
                if (IsFindToolTable())
                {
                    // Tabs are not shown in these views, so a project change only replaces the
                    // report and updates dirty flags, with no tab refresh.
                    if (change.Type == ChangeType.Project)
                    {
                        NewReport(ref change);
                        AddChangesToRecords(ref change);
                    }
                }
                else switch (change.Type)
                {
                    case ChangeType.Project:
                    case ChangeType.Data:
                    case ChangeType.Window:
                    case ChangeType.Units:
                    case ChangeType.AnalysisDone:
                        // Every listed change type marks affected tabs dirty; a project change
                        // first swaps in a new report so that later generation uses the new
                        // project.
                        if (change.Type == ChangeType.Project)
                        {
                            NewReport(ref change);
                        }
                        AddChangesToRecords(ref change);
                        // Tab visibility and regeneration happen only when the caller reports the
                        // control as visible; the dirty flags still record the change for later.
                        if (isVisible)
                        {
                            // A window change can bring a new view type or a new visible case, so
                            // the case filters are re-synced before the tabs are re-picked.
                            if (change.Type == ChangeType.Window)
                            {
                                SetActiveCases();
                            }
                            UpdateVisibleTabs();
                        }
                        break;
                    case ChangeType.Selection:
                        OnSelectionChange(change.Modified);
                        break;
                }
            }
        }

        private void OnTabSelectionChange(object sender, SelectionChangedEventArgs e)
        {
            // Only a switch from one tab to another regenerates; a first selection or a cleared
            // selection has no removed or no added item and is ignored.
            if (e.AddedItems.Count == 1 && e.RemovedItems.Count == 1 &&
                e.AddedItems[0] is FindToolTabItem && e.RemovedItems[0] is FindToolTabItem)
            {
                GenerateActiveTabReport();
            }
        }

        private void SetActiveCases()
        {
            switch (GraphicsViewport.ActiveViewType)
            {
                case CSGraphicMode.Model:
                {
                    var reportServiceCase = mTextReport.ServiceCaseNameFilter;
                    var vsc = ModelFilter.Filter.VisibleServiceCase?.Name;
                    // The service-case filter is rewritten only when it is not already exactly the
                    // visible case's name, so an unchanged view does not dirty the Loads tabs.
                    if (reportServiceCase is null || reportServiceCase.Count != 1 || reportServiceCase[0] != vsc)
                    {
                        mTextReport.SetSingleLoadCaseFilter(vsc);
                        foreach (var tb in mTabItems.Where(tb => tb.Table.Group == TableGroup.Loads))
                            DirtyFlag[tb] = true;
                    }
                    break;
                }
                case CSGraphicMode.Results:
                {
                    var reportResultCase = mTextReport.ResultCaseNameFilter;
                    var rc = ResultFilter.Filter.VisibleResultCase?.FullName;
                    // Same rule for results, matched on the visible result case's full name; only
                    // Results tables are dirtied when the filter changes.
                    if (reportResultCase is null || reportResultCase.Count != 1 || reportResultCase[0] != rc)
                    {
                        mTextReport.SetSingleResultCaseFilter(rc);
                        foreach (var tb in mTabItems.Where(tb => tb.Table.Group == TableGroup.Results))
                            DirtyFlag[tb] = true;
                    }
                    break;
                }
            }
        }

        private bool IsViewTypeVisible(IReportTable table)
        {
            // The Model view shows Core and Loads tables, the Results view shows Results tables,
            // and every other view shows none.
            switch (GraphicsViewport.ActiveViewType)
            {
                case CSGraphicMode.Model:
                    return (table.Group == TableGroup.Core) || (table.Group == TableGroup.Loads);
                case CSGraphicMode.Results:
                    return (table.Group == TableGroup.Results);
                default:
                    return false;
            }
        }

        #region Event Handling
        private void OnSelectionChange(System.Collections.Generic.IEnumerable<BaseData> modified)
        {
            if (mTextReport is null)
                return;

            // Refresh all available tables with rows that are the same typeas objects that changed
            if (modified.Any())
            {
                var changedTabs = new List<FindToolTabItem>();
                foreach (var obj in modified)
                {
                    // changedTabs stops a tab from being notified twice when several modified
                    // objects share a type; matching uses the exact runtime type, so an object of
                    // a derived type does not match a table of its base type.
                    foreach (var t in mTabItems.Where(tb => tb.Table.DataType == obj.GetType()).Where(t => !changedTabs.Contains(t)))
                    {
                        changedTabs.Add(t);
                        t.ExternalSelectionChange();
                        // A grid that is not loaded or not visible cannot show the selection now,
                        // so its tab is marked to regenerate when it is next shown.
                        if (!t.DataGrid.IsLoaded || t.DataGrid.Visibility != Visibility.Visible)
                            DirtyFlag[t] = true;
                    }
                }
            }
        }

        private void UpdateVisibleTabs()
        {
            foreach (var tb in mTabItems)
            {
                var table = tb.Table;
                // A tab is shown only if its group fits the current view and the report would give
                // it rows; in the Results view, for example, a Core table is collapsed even if it
                // has rows.
                tb.Visibility = IsViewTypeVisible(table) && table.WouldGenerateRows(mTextReport) ? Visibility.Visible : Visibility.Collapsed;
            }

            if (mCurrentViewType != GraphicsViewport.ActiveViewType)
            {
                // On a view switch, the tab left behind is saved under the old view type. The new
                // view's saved tab is restored if it still exists, is visible and would give rows;
                // otherwise the first visible tab is used, or null when none is visible.
                LastSelectedTab[mCurrentViewType] = mCurrentTab;
                var lastTab = LastSelectedTab.GetValueOrDefault(GraphicsViewport.ActiveViewType);
                if (!(lastTab is null) && mTabItems.Contains(lastTab) && lastTab.Visibility == Visibility.Visible && lastTab.Table.WouldGenerateRows(mTextReport)) 
                    mCurrentTab = lastTab;
                else
                    mCurrentTab = mTabItems.FirstOrDefault(tb => tb.Visibility == Visibility.Visible);
                mCurrentViewType = GraphicsViewport.ActiveViewType;
                mTabControl.SelectedItem = mCurrentTab;
            }
            else
            {
                // Within the same view, the selected tab is kept unless it was hidden or would now
                // give no rows, in which case the first visible tab replaces it.
                var tab = (FindToolTabItem)mTabControl.SelectedItem;
                if (tab is null || tab.Visibility != Visibility.Visible || !tab.Table.WouldGenerateRows(mTextReport))
                    mTabControl.SelectedItem = mTabItems.FirstOrDefault(tb => tb.Visibility == Visibility.Visible);
            }

            // Runs even when the selection did not change, so a dirty selected tab is still
            // refreshed.
            GenerateActiveTabReport();
        }

        private void GenerateActiveTabReport()
        {
            var tab = mTabControl.SelectedItem as FindToolTabItem;
            if (!(tab is null))
            {
                // Regenerates only when the selected tab differs from the last one generated or is
                // dirty, so repeated calls, including the one raised by setting SelectedItem, do
                // no extra work.
                if (mCurrentTab != tab || DirtyFlag[tab])
                {
                    // Rows are rebuilt when stale or never generated; a clean tab that is switched
                    // back to with, say, 5 rows is set as the report's single table without
                    // generating rows.
                    var genRows = DirtyFlag[tab] || tab.Table.GeneratedRowCount < 1;
                    mTextReport.SetSingleTable(tab.Table, genRows);
                    tab.ShowActive();
                }

                // The flag is cleared and the tab recorded even when nothing was regenerated.
                DirtyFlag[tab] = false;
                mCurrentTab = tab;
            }
        }
        #endregion

        private bool TableNeededForFindTool(IReportTable table)
        {
            if (!table.IsPrimary)
                return false;

            switch (table.Group)
            {
                case TableGroup.Core:
                case TableGroup.Loads:
                case TableGroup.Results:
                    return true;
                default:
                    return false;
            }
        }

        private void OnPreviewKeyDown(object s, KeyEventArgs e)
        {
            // Delete goes through the shared UI command, and only when that command can run in
            // this control's context.
            if (e.Key == Key.Delete)
                if (UICommands.Delete.CanExecute(null, this))
                    UICommands.Delete.Execute(null, this);
        }

        private void AddChangesToRecords(ref Change change)
        {
            // Only sets flags, so a tab the change does not affect keeps its current flag.
            foreach (var tabItem in mTabItems)
                if (ReportManager.IsDirty(change, tabItem.Table, false))
                    DirtyFlag[tabItem] = true;
        }

        private void NewReport(ref Change change)
        {
            mTextReport = new TextReport(Controller.Project, ReportStatus.SystemReport);
            mTextReport.Name = "FT Report " + (DateTime.Now.Second);
            // Each tab is pointed at the new report; OnChange then calls AddChangesToRecords to
            // update the dirty flags.
            foreach (var tabItem in mTabItems)
            {
                tabItem.SetReport(mTextReport);
            }
        }
    }
}
