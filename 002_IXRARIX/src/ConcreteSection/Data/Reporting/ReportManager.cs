/*
 * Keeps one active text report for a project, plus a list of stored project reports, and decides
 * which tables of the active report must be rebuilt after a change. OnChange marks the report
 * dirty when the active report is a FullReport, when the change type affects the report, or when
 * analysis results are deleted while results or interaction tables are included. Most ActiveReport
 * methods edit the active report or its selected table and then call FinishChange. FinishChange
 * records the touched table in the change and hands the change's tables to SetTablesDirty. Write
 * and Read stream the stored reports and then the active report, between two copies of a version
 * marker.
 */
using System.Collections.Generic;
using System.IO;
using System.Collections.Immutable;
using System.Linq;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Properties;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
    public class ReportManager
    {
        /// <summary>
        /// The project every new report is built against; only the constructor sets it.
        /// </summary>
        private IReadOnlyProject mProject;
        /// <summary>
        /// The report that the ActiveReport methods edit. CreateEmptyReport and CreateReport
        /// replace it as a whole, and it can be a FullReport passed in as a style.
        /// </summary>
        private TextReport mActiveTextReport;
        /// <summary>
        /// Stored project reports: Read fills this list, Write saves it and ClearProjectReports
        /// empties it.
        /// </summary>
        private List<TextReport> mProjectReports;

        /// <summary>
        /// Starts with an empty unsaved active report and no stored project reports.
        /// </summary>
        public ReportManager(IReadOnlyProject project)
        {
            Debugging.AssertObject(project, "project must be defined");
            mProject = project;

            // create a sheet for the report table
            mActiveTextReport = new TextReport(project, ReportStatus.Unsaved);

            mProjectReports = new List<TextReport>();
        }

        public void OnChange(Change change)
        {
            // abandon early if no work to do
            if (mActiveTextReport.IncludedTables.Count == 0)
            {
                return;
            }

            // The checks short-circuit in this order, so a FullReport never reaches
            // CheckChangeType. SetTablesDirty gets null here rather than a list of tables.
            if (CheckFullReport() || CheckChangeType(change) || CheckDeletes(change))
            {
                mActiveTextReport.SetTablesDirty(null);
                return;
            }
            // if we made it this far, the report does not need to be updated;
        }

        private bool CheckFullReport()
        {
            return mActiveTextReport is FullReport;
        }

        /// <summary>
        /// Types that always affect the report return true, and housekeeping types such as Save or
        /// Window return false. For Data, Selection and AnalysisDone the result depends on what the
        /// report includes. A ChangeType with no case here throws ArgumentOutOfRangeException.
        /// </summary>
        private bool CheckChangeType(Change change)
        {
            switch (change.Type)
            {
                case ChangeType.Project:

                case ChangeType.Criteria:

                case ChangeType.Units:

                case ChangeType.ReportSettings:

                case ChangeType.ReportCreated:
                    return true;

                case ChangeType.Save:

                case ChangeType.Window:

                case ChangeType.MeshingDone:

                case ChangeType.AreaLoadsDone:

                case ChangeType.ReportTables:

                case ChangeType.ReportTableSelect:
                    return false;

                case ChangeType.Data:
                    // Tables of loads or of the whole project are treated as dirty on every data
                    // change, whatever changed.
                    return mActiveTextReport.IncludedTables.Any(tb =>
                        change.AddedModifiedOrRemoved.Any(d => tb.TableContains(d.GetType(), false))
                        || tb.TableContains(typeof(Loads.Load), true) || tb.TableContains(typeof(IReadOnlyProject), true));

                case ChangeType.Selection:
                    return mActiveTextReport.HasSelectionFilter;

                case ChangeType.AnalysisDone:
                    return HasResultsOrInteraction();

                default:
                    throw new System.ArgumentOutOfRangeException("Type",
                        string.Format(Resources.AddedANewEnumValue, "ChangeType"));
            }
        }

        /// <summary>
        /// Deleting analysis results matters only when the report shows results or moment
        /// interaction tables.
        /// </summary>
        private bool CheckDeletes(Change change)
        {
            return change.DeleteAnalysisResults && HasResultsOrInteraction();
        }

        /// <summary>
        /// True when any included table is in the Results group or contains MomentInteraction.
        /// </summary>
        private bool HasResultsOrInteraction()
        {
            return mActiveTextReport.IncludedTables.Any(t =>
                t.Group == TableGroup.Results || t.TableContains(typeof(MomentInteraction), true));
        }

        /// <summary>
        /// The change is returned unmodified, so the caller can pass it on.
        /// </summary>
        public Change CreateEmptyReport(Change change)
        {
            // set the active report to an empty report
            mActiveTextReport = new TextReport(mProject, ReportStatus.Unsaved);
            return change;
        }

        /// <summary>
        /// A FullReport style becomes the active report itself. Any other style is used as the
        /// template for a new unsaved TextReport.
        /// </summary>
        public Change CreateReport(ITextReport style, Change change)
        {
            Debugging.AssertObject(style, "style or report must exist");
            var fullSource = style as FullReport;
            mActiveTextReport = fullSource ?? new TextReport(mProject, ReportStatus.Unsaved, style);
            return change;
        }

        /// <summary>
        /// Wraps the single table in a one-element list and applies the list rule.
        /// </summary>
        public static bool IsDirty(Change change, IReportTable table, bool hasSelectionFilter)
        {
            return IsDirty(change, new[] { table }.ToList(), hasSelectionFilter);
        }

        /// <summary>
        /// Static counterpart of CheckChangeType for any list of tables and selection-filter flag,
        /// so no manager is needed. It has no throwing default: types without a case, such as Save
        /// or Window, leave dirty false.
        /// </summary>
        public static bool IsDirty(Change change, IReadOnlyList<IReportTable> includedTables, bool hasSelectionFilter)
        {
            if (includedTables.Count == 0)
            {
                return false;
            }

            var dirty = false;

            switch (change.Type)
            {
                case ChangeType.Selection:
                    dirty = hasSelectionFilter;
                    break;

                case ChangeType.Data:
                    dirty = includedTables.Any(tb =>
                        change.AddedModifiedOrRemoved.Any(d => tb.TableContains(d.GetType(), false))
                        || tb.TableContains(typeof(Loads.Load), true) || tb.TableContains(typeof(IReadOnlyProject), true));
                    break;

                case ChangeType.ReportSettings:

                case ChangeType.ReportCreated:
                    dirty = true;
                    break;

                case ChangeType.AnalysisDone:
                    dirty = includedTables.Any(tb => tb.TableContains(typeof(MomentInteraction), true)) 
                            || includedTables.Any(tb => tb.Group == TableGroup.Results);
                    break;

                case ChangeType.Project:

                case ChangeType.Criteria:

                case ChangeType.Units:
                    dirty = true;
                    break;
            }

            // Applied after the switch, so a delete can mark the tables dirty whatever the change
            // type. Here only tables containing MomentInteraction count, not Results-group tables.
            dirty |= change.DeleteAnalysisResults && includedTables.Any(tb => tb.TableContains(typeof(MomentInteraction), true));

            return dirty;
        }

        public IProgramTextReport ActiveTextReport => mActiveTextReport;

        /// <summary>
        /// Replaces the table order, records every given table in the change, and then marks the
        /// change's tables dirty.
        /// </summary>
        public void ActiveReportRearrangeTables(IReadOnlyList<IReportTable> includedTables, Change change)
        {
            Debugging.AssertObject(includedTables, "includedTables must be defined");
            Debugging.AssertObject(mActiveTextReport, "must have an active report");
            mActiveTextReport.RearrangeTables(includedTables);
            change.AddTables(includedTables);
            FinishChange(change);
        }

        /// <summary>
        /// This records the table in the change but does not call FinishChange, so nothing is
        /// marked dirty here.
        /// </summary>
        public void ActiveReportAddTable(IReportTable table, int beforeTable, Change change)
        {
            Debugging.AssertObject(table, "table must be defined");
            Debugging.AssertObject(mActiveTextReport, "must have an active report");
            mActiveTextReport.AddTable(table, beforeTable);
            change.AddTable(table);
        }

        /// <summary>
        /// The removed table is not added to the change, so SetTablesDirty receives only the tables
        /// already recorded.
        /// </summary>
        public void ActiveReportRemoveTable(IReportTable table, Change change)
        {
            Debugging.AssertObject(table, "table must be defined");
            Debugging.AssertObject(mActiveTextReport, "must have an active report");
            mActiveTextReport.RemoveTable(table);
            FinishChange(change);
        }

        public void ActiveReportChangeFilter<T>(ModelObjectFilter filter, Change change)
        {
            Debugging.AssertObject(mActiveTextReport, "must have an active report");
            mActiveTextReport.SetFilter<T>(filter);
            FinishChange(change);
        }

        public void ActiveReportChangePrefix<T>(string prefix, Change change)
        {
            Debugging.AssertObject(mActiveTextReport, "must have an active report");
            mActiveTextReport.SetNameFilter<T>(prefix);
            FinishChange(change);
        }

        public void ActiveReportClearFilters(Change change)
        {
            // Both case-name filters are emptied and SetAllFilters is called with ShowAll before
            // the tables are marked dirty.
            mActiveTextReport.ServiceCaseNameFilter = ImmutableList<string>.Empty;
            mActiveTextReport.ResultCaseNameFilter = ImmutableList<string>.Empty;
            mActiveTextReport.SetAllFilters(ModelObjectFilter.ShowAll);
            FinishChange(change);
        }

        public void ActiveReportSelectTable(string tableName, Change change)
        {
            mActiveTextReport.SetSelectedTable(tableName);
            // Tables are marked dirty only if a table is selected after the call; otherwise the
            // change is left untouched.
            if (mActiveTextReport.SelectedTable != null)
            {
                FinishChange(change, ActiveTable);
            }
        }

        public void ActiveReportRenameSelectedTable(string tableName, Change change)
        {
            // Whatever RenameActiveTable returns is stored as ErrorMsg, and FinishChange runs in
            // every case.
            change.ErrorMsg = mActiveTextReport.RenameActiveTable(tableName);
            FinishChange(change, ActiveTable);
        }

        /// <summary>
        /// Sorts on the index of the first included column whose header equals value or appears
        /// inside it. For example, if value is "Axial Force (kN)" and the column headed "Axial
        /// Force" is at index 2, SortColumn becomes 2. With no match nothing changes and
        /// FinishChange is not called. Because string.Contains returns true for an empty string, a
        /// column with an empty header matches any value.
        /// </summary>
        public void ActiveReportSortTableColumn(string value, Change change)
        {
            var i = 0;
            foreach (var c in ActiveTable.IncludedColumns)
            {
                if (c.Header == value || value.Contains(c.Header))
                {
                    ActiveTable.SortColumn = i;
                    FinishChange(change, ActiveTable);
                    break;
                }
                i++;
            }
        }

        public void ActiveReportSortOrder(ColumnSortOrder value, Change change)
        {
            ActiveTable.SortOrder = value;
            FinishChange(change, ActiveTable);
        }

        public void ActiveReportWidthType(TableWidthType value, Change change)
        {
            ActiveTable.WidthType = value;
            FinishChange(change, ActiveTable);
        }

        public void ActiveReportShowExtremes(ExtremeFilter value, Change change)
        {
            Debugging.AssertObject(mActiveTextReport, "must have an active report");
            ActiveTable.ExtremeFilter = value;
            FinishChange(change, ActiveTable);
        }

        /// <summary>
        /// Values outside 2 to 201 inclusive are ignored, but FinishChange still runs. For example,
        /// 1 leaves MemberResultLocations as it was.
        /// </summary>
        public void ActiveReportMemberResultLocations(int locs, Change change)
        {
            if (locs >= 2 && locs <= 201)
            {
                ActiveTable.MemberResultLocations = locs;
            }

            FinishChange(change, ActiveTable);
        }

        public void ActiveReportColumnsChanged(IReadOnlyList<ITableColumn> newCols, Change change)
        {
            ActiveTable.IncludedColumns = newCols;
            FinishChange(change, ActiveTable);
        }

        public void ActiveReportServiceCaseFilter(IReadOnlyList<string> caseNames, Change change)
        {
            Debugging.AssertObject(mActiveTextReport, "must have an active report");
            mActiveTextReport.ServiceCaseNameFilter = caseNames;
            FinishChange(change);
        }

        public void ActiveReportResultCaseFilter(IReadOnlyList<string> caseNames, Change change)
        {
            Debugging.AssertObject(mActiveTextReport, "must have an active report");
            mActiveTextReport.ResultCaseNameFilter = caseNames;
            FinishChange(change);
        }

        public void ActiveReportSortTableOnColumn(string tableName, int columnIndex, Change change)
        {
            // If the name finds nothing, or finds something that is not a ReportTable, nothing
            // happens and no change is finished.
            var t = mActiveTextReport.FindTableOrSubTable(tableName) as ReportTable;
            if (t != null)
            {
                // A repeat call with the same index only toggles the order. A new index moves the
                // sort to that column and also toggles the order.
                if (columnIndex != t.SortColumn)
                {
                    t.SortColumn = columnIndex;
                }
                t.ToggleSortOrder();
                FinishChange(change, t);
            }
        }

        public void ActiveReportSetColumnJustification(ITableColumn column, Justification j, Change change)
        {
            ActiveTable.SetJustification(column, j);
            FinishChange(change, ActiveTable);
        }

        public void ActiveReportMoveTableColumn(string tableName, int iColumnFrom, int iColumnTo, Change change)
        {
            // Tables found by name can be sub-tables, and FinishChange records them through their
            // parent.
            var t = mActiveTextReport.FindTableOrSubTable(tableName) as ReportTable;
            if (t != null)
            {
                t.MoveColumn(iColumnFrom, iColumnTo);
                FinishChange(change, t);
            }
        }

        public void ActiveReportChangeColumnWidths(string tableName, double[] fractions, Change change)
        {
            var t = mActiveTextReport.FindTableOrSubTable(tableName) as ReportTable;
            if (t != null)
            {
                t.ChangeColumnWidths(fractions);
                FinishChange(change, t);
            }
        }

        /// <summary>
        /// A sub-table is recorded through its parent table. A sub-table without a parent is
        /// recorded itself. Then every table the change has collected, including tables added by
        /// earlier calls on the same change, goes to SetTablesDirty.
        /// </summary>
        private void FinishChange(Change change, ReportTable t = null)
        {
            if (t != null)
            {
                if (t.IsSubTable && t.ParentTable != null)
                {
                    change.AddTable(t.ParentTable);
                }
                else
                {
                    change.AddTable(t);
                }
            }

            mActiveTextReport.SetTablesDirty(change.Tables);
        }

        /// <summary>
        /// This is null when no table is selected or the selected table is not a ReportTable. The
        /// column and sort methods that dereference it would then throw NullReferenceException.
        /// </summary>
        private ReportTable ActiveTable => mActiveTextReport.SelectedTable as ReportTable;

        public void ClearProjectReports()
        {
            mProjectReports.Clear();
        }

        /// <summary>
        /// Layout: version marker, count of project reports, each report in turn, the active
        /// report, and then the same marker again as a trailer that Read checks.
        /// </summary>
        public void Write(BinaryWriter stream)
        {
            stream.Write(20170622);
            stream.Write(mProjectReports.Count);
            foreach (var pr in mProjectReports)
            {
                pr.Write(stream);
            }
            mActiveTextReport.Write(stream);
            stream.Write(20170622);
        }

        public void Read(BinaryReader stream)
        {
            // Read must consume the fields in the same order Write produced them, and the version
            // found drives the optional parts below.
            var version = ReadFile.CheckVersion(stream, "ReportManager", 20170622);
            mProjectReports.Clear();
            var size = stream.ReadInt32();
            // Each stored report is read into a new TextReport with ProjectReport status,
            // replacing the previous list.
            for (var i = 1; i <= size; ++i)
            {
                var report = new TextReport(mProject, ReportStatus.ProjectReport);
                report.Read(stream);
                mProjectReports.Add(report);
            }
            // Streams with an older version carry no active report, so the current active report
            // is kept as it was.
            if (version >= 20151202)
            {
                mActiveTextReport.Read(stream);
            }
            // Hands the version read at the start to DoubleCheckVersion, which reads the trailing
            // copy that Write appends.
            ReadFile.DoubleCheckVersion(stream, version);
        }
    }
}
