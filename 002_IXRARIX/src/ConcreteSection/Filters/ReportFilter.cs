/*
 * Backs a property grid for the active text report and its selected table. Getters read straight
 * from CS.Controller.ActiveTextReport and its SelectedTable, and setters hand new values to
 * CS.Controller methods rather than storing them, so the grid shows whatever the controller
 * applied. OnChange, called by the constructor and on later changes, refreshes the cached
 * case-name lists and can rebuild the extremes builder. Visible, EnumConverter,
 * StringDropDownOptions, ShowDialog and IsPropertyReadOnly tell the grid which properties to show,
 * how to label enum values, what to offer for the sort column and which dialogs to open.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Data.Reporting;

using IXRARIX.Core.Utility.Reflection;
using System.ComponentModel;
using System.Printing;
using IXRARIX.ConcreteSection.Data.Reporting.ProjectTables;
using IXRARIX.ConcreteSection.Data.Reporting.ResultTables;
using IXRARIX.ConcreteSection.Dialogs;
using IXRARIX.Data;
using IXRARIX.Data.Report;
using IXRARIX.ConcreteSection.Data.Reporting.LoadTables;


namespace IXRARIX.ConcreteSection.Filters
{
    public class ReportFilter : UIObject
    {
        #region Private Data

        /// <summary>
        /// Local copies of the report's case-name filters: the summary text is built from them, and
        /// the same lists are handed to the selection dialogs and then to the controller.
        /// </summary>
        private List<string> mServiceCaseList;
        private List<string> mResultCaseList;

        /// <summary>
        /// Null when no table is selected or the selected table has no extreme filter.
        /// </summary>
        private ExtremeFilterBuilder mExtremes;

        /// <summary>
        /// Labels for the model-object filter values, shared by the area, reinforcement and vertex
        /// filter properties.
        /// </summary>
        static readonly Dictionary<string, Enum> mDataFilterMap = new Dictionary<string, Enum>()
        {
            { "All",             ModelObjectFilter.ShowAll },
            { "Selected",        ModelObjectFilter.ShowSelected },
            { "Named",           ModelObjectFilter.ShowNameMatch }
        };

        static readonly Dictionary<string, Enum> mSortOrderMap = new Dictionary<string, Enum>()
        {
            { "Ascending",      ColumnSortOrder.Ascending },
            { "Descending",     ColumnSortOrder.Descending }
        };

        /// <summary>
        /// Display labels for table widths; the keys are the text the grid shows.
        /// </summary>
        static readonly Dictionary<string, Enum> mWidthTypeMap = new Dictionary<string, Enum>()
        {
            { "Full",           TableWidthType.Full },
            { "One-Third",      TableWidthType.Third },
            { "Half",           TableWidthType.Half },
            { "Two-Thirds",     TableWidthType.TwoThirds }
        };


        #endregion

        #region Constructors

        /// <summary>
        /// New in-program window filter
        /// </summary>
        public ReportFilter()
        {
            // Passing null takes the full-refresh branch in OnChange, so the case lists and the
            // extremes builder are set before any getter runs.
            OnChange(null);
        }

        #endregion

        #region Properties


        public void OnChange(Change change)
        {
            // Copied with ToList so this object holds its own lists, which ShowDialog passes to
            // the dialogs.
            mServiceCaseList = Report.ServiceCaseNameFilter.ToList();
            mResultCaseList = Report.ResultCaseNameFilter.ToList();


            // Only a null change, the default ChangeType or these table and report change kinds
            // rebuild the builder; any other change refreshes just the case lists and keeps the
            // existing builder.
            if (change == null ||
                change.Type == ChangeType.ReportTableSelect ||
                change.Type == default(ChangeType) ||
                change.Type == ChangeType.ReportCreated ||
                change.Type == ChangeType.ReportTables)
            {
                // A new builder is made from the selected table's current filter, so edits start
                // from what the table already uses.
                Extremes = Table?.ExtremeFilter != null ? new ExtremeFilterBuilder(Table.ExtremeFilter) : null;
                // The panel edits the builder; each edit becomes the selected table's filter.
                if (Extremes != null)
                    Extremes.PropertyChanged += (s, e) => CS.Controller.ActiveReportShowExtremes(((ExtremeFilterBuilder)s).Build());
                // Called only after a rebuild in this branch.
                InvalidateCategories();
            }
        }


        /// <summary>
        /// Evaluated on every access, so it always refers to the report active at that moment;
        /// Table likewise follows the current selection.
        /// </summary>
        private ConcreteSection.Data.Reporting.IProgramTextReport Report => 
            IXRARIX.ConcreteSection.Management.CS.Controller.ActiveTextReport;
        private IReportTable Table =>
            Report.SelectedTable;

        #region Control Selection

        [Category("Report Settings")]
        [Description("Which non-empty service cases should be included? Affects load tables. Select none to insure 'All' are reported.")]
        [DisplayName("Service Cases")]
        [DialogControl]
        public string ServiceCaseList
        {
            get
            {

                // An empty list gives "All Cases", since no selection means every case is
                // reported; one name is shown as is, and three names give "3 cases.".
                switch (mServiceCaseList.Count)
                {
                    case 0:
                        return "All Cases";
                    case 1:
                        return mServiceCaseList[0];
                    default:
                        return $"{mServiceCaseList.Count} cases.";
                }
            }
        }

        [Category("Report Settings")]
        [Description("Which result cases should be included? Sort to help with selection in dialog. Select none to insure that 'All' are reported.")]
        [DialogControl]
        [DisplayName("Result Cases")]
        public string ResultCaseList
        {
            get
            {
                switch (mResultCaseList.Count)
                {
                    case 0:
                        return "All Cases";
                    case 1:
                        return mResultCaseList[0];
                    default:
                        return $"{mResultCaseList.Count} cases.";
                }
            }
        }

        #endregion

        #region Extreme Filters


        [Category("Model Filters")]
        [DisplayName("Boundary Filter")]
        [Description("Choose whether to show all or selected boundaries in the report.")]
        public ModelObjectFilter AreaFilter
        {
            // The value is read from the report; the setter calls the controller only when it
            // differs, and the getter then shows whatever the report holds afterwards.
            get => Report.Filter<Data.Structure.Area>();
            set
            {
                if (AreaFilter != value)
                {
                    CS.Controller.ActiveReportChangeFilter<ConcreteSection.Data.Structure.Area>(value);
                }
            }
        }

        [Category("Model Filters")]
        [Description("Name filter is case-sensitive.")]
        [DisplayName("Boundary Prefix")]
        public string AreaPrefix
        {
            // The prefix text goes to the controller the same way; Visible shows it only while the
            // boundary filter is ShowNameMatch.
            get => Report.NameFilterString<ConcreteSection.Data.Structure.Area>();
            set
            {
                if (AreaPrefix != value)
                {
                    CS.Controller.ActiveReportChangePrefix<ConcreteSection.Data.Structure.Area>(value);
                }
            }
        }

        [Category("Model Filters")]
        [DisplayName("Reinforcement")]
        [Description("Choose whether to show all or selected reinforcement in the report.")]
        public ModelObjectFilter ReinforcementFilter
        {
            get => Report.Filter<Data.Structure.Reinforcement>();
            set
            {
                if (ReinforcementFilter != value)
                {
                    CS.Controller.ActiveReportChangeFilter<ConcreteSection.Data.Structure.Reinforcement>(value);
                }
            }
        }

        [Category("Model Filters")]
        [DisplayName("Plate Prefix")]
        [Description("Name filter is case-sensitive.")]
        public string ReinforcementPrefix
        {
            get => Report.NameFilterString<ConcreteSection.Data.Structure.Reinforcement>();
            set
            {
                if (ReinforcementPrefix != value)
                {
                    CS.Controller.ActiveReportChangePrefix<ConcreteSection.Data.Structure.Reinforcement>(value);
                }
            }
        }

        [Category("Model Filters")]
        [DisplayName("Vertex Filter")]
        [Description("Choose whether to show all or selected vertices in the report.")]

        public ModelObjectFilter VertexFilter
        {
            get => Report.Filter<ConcreteSection.Data.Structure.Vertex>();
            set
            {
                if (VertexFilter != value)
                {
                    CS.Controller.ActiveReportChangeFilter<ConcreteSection.Data.Structure.Vertex>(value);
                }
            }
        }

        [Category("Model Filters")]
        [DisplayName("Vertex Prefix")]
        [Description("Name filter is case-sensitive.")]
        public string VertexPrefix
        {
            get => Report.NameFilterString<ConcreteSection.Data.Structure.Vertex>();
            set
            {
                if (VertexPrefix != value)
                {
                    CS.Controller.ActiveReportChangePrefix<ConcreteSection.Data.Structure.Vertex>(value);
                }
            }
        }

        #endregion
        #region Selected Table Filters

        [Category("Selected Table")]
        [Description("The title to use at the top of the table in the report")]
        [DisplayName("Title")]
        public string Title
        {
            // With no selected table the placeholder is shown, and IsPropertyReadOnly compares
            // against this exact text.
            get => Table?.Title ?? "(Click inside a table)";
            set
            {
				// Blank or whitespace titles are ignored, so the table keeps its current title.
				if(string.IsNullOrWhiteSpace(value) == false)
		            CS.Controller.ActiveReportRenameSelectedTable(value);
            }
        }

        [Category("Selected Table")]
        [StringComboBox]
        [Description("Select which column to use when sorting the table data.\r\n" +
                     "The remaining columns will be sorted in ascending order\r\n" +
                     "from left to right.")]
        [DisplayName("Sort Column")]
        public String SortColumn
        {
            get
            {
                var reportTable = Report.SelectedTable;

                // An empty string is returned when there is no selected table or it has no
                // included columns.
                if (reportTable == null)
                    return "";

                if (reportTable.IncludedColumns.Any() == false)
                    return "";


                if (reportTable.IncludedColumns.Count == 1)
                    return reportTable.IncludedColumns[0].Header; //Take First

                // else - multiple columns
                var sortIndex = reportTable.SortColumn;
                // SortColumn is used as an index into the included columns: for columns A, B, C
                // and an index of 2, Skip passes A and B and "C" is returned. The setter sends a
                // header name, not an index, to the controller.
                return reportTable.IncludedColumns.Skip(sortIndex).First().Header;
            }
            set =>
                CS.Controller.ActiveReportSortColumn(value);
        }

        [Category("Selected Table")]
        [Description("Ascending = A>Z and Smallest>Largest.\r\nDecending = Z>A and Largest>Smallest")]
        [DisplayName("Sort Order")]
        public ColumnSortOrder SortOrder
        {
            // Ascending and Full are the values shown when no table is selected.
            get => Table?.SortOrder ?? ColumnSortOrder.Ascending;

            set =>
                CS.Controller.ActiveReportSortOrder(value);
        }

        [Category("Selected Table")]
        [Description("How much of the page width should the table occupy? Combine with Allow Side-by-Side to make shorter reports.")]
        [DisplayName("Page Width")]
        public TableWidthType WidthType
        {
            get => Table?.WidthType ?? TableWidthType.Full;
            set =>
                CS.Controller.ActiveReportWidthType(value);
        }

        /// <summary>
        /// Replaced in OnChange; Visible shows it only for a selected table whose
        /// CouldShowExtremesOnly is true.
        /// </summary>
        public ExtremeFilterBuilder Extremes { get => mExtremes; private set => mExtremes = value; }

        #endregion

        #endregion

        #region Base Functions

        public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
        {

            // The header list is offered only when a report exists, it has included tables and a
            // table is selected; otherwise the base options are used.
            if (propertyName == "SortColumn" &&
                Report != null && Report.IncludedTables.Any() && Report.SelectedTable != null)
                return
                Report.SelectedTable.IncludedColumns
                  .Select(col => col.Header)
                  .ToList();

            return base.StringDropDownOptions(propertyName);

        }

        /// <summary>
        /// The three model-object filter properties share one map.
        /// </summary>
        public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
        {
            switch (propertyName)
            {
                case nameof(SortOrder):
                    return mSortOrderMap;
                case nameof(WidthType):
                    return mWidthTypeMap;
                case nameof(AreaFilter):
                case nameof(ReinforcementFilter):
                case nameof(VertexFilter):
                    return mDataFilterMap;

                default:
                    return base.EnumConverter(propertyName);
            }
        }

        public override bool Visible(string propertyName, string categoryName)
        {
            // While no project is open, every property is hidden.
            if (IXRARIX.ConcreteSection.Management.CS.Controller.IsProjectOpen)
            {
                var isTableSelected = Table != null;

                switch (propertyName)
                {
                    case nameof(Title):
                        return true;

                    case nameof(SortColumn):
                    case nameof(SortOrder):
                    case nameof(WidthType):
                        return isTableSelected;

                    case nameof(Extremes):
                        return isTableSelected && Table.CouldShowExtremesOnly;

                    // Each filter is shown only when the project has at least one object of that
                    // kind; each prefix also needs its filter set to ShowNameMatch, so choosing
                    // "Named" reveals the prefix field.
                    case nameof(AreaFilter):
                        return IXRARIX.ConcreteSection.Management.CS.Controller.Project.Areas.Any();
                    case nameof(ReinforcementFilter):
                        return IXRARIX.ConcreteSection.Management.CS.Controller.Project.Reinforcement.Any();
                    case nameof(VertexFilter):
                        return IXRARIX.ConcreteSection.Management.CS.Controller.Project.Vertices.Any();
                    case nameof(AreaPrefix):
                        return IXRARIX.ConcreteSection.Management.CS.Controller.Project.Areas.Any() &&
                            ModelObjectFilter.ShowNameMatch == Report.Filter<ConcreteSection.Data.Structure.Area>();
                    case nameof(ReinforcementPrefix):
                        return IXRARIX.ConcreteSection.Management.CS.Controller.Project.Reinforcement.Any() &&
                            ModelObjectFilter.ShowNameMatch == Report.Filter<ConcreteSection.Data.Structure.Reinforcement>();
                    case nameof(VertexPrefix):
                        return IXRARIX.ConcreteSection.Management.CS.Controller.Project.Vertices.Any() &&
                            ModelObjectFilter.ShowNameMatch == Report.Filter<ConcreteSection.Data.Structure.Vertex>();

                }

                // Properties not listed, such as the case lists, are always shown while a project
                // is open.
                return true;
            }

            return false;
        }


        public override void ShowDialog(string propertyName)
        {
            if (propertyName == nameof(ServiceCaseList))
            {
                if (Report == null)
                    return;

                // The cached list itself is handed to the dialog, and only an accepted result
                // sends that list to the controller.
                MultipleSelectionTableDialog dlg = new MultipleSelectionTableDialog("Select Load Cases",
                                                                                    "Select load cases to report:",
																					new ServiceCaseTable(),
                                                                                    mServiceCaseList
                 );

                // A false or null result is not accepted, so the report's case filter is left
                // unchanged.
                if (dlg.ShowDialog() is true)
                {
                    CS.Controller.ActiveReportServiceCaseFilter(mServiceCaseList);
                }
            }
            else if (propertyName == nameof(ResultCaseList))
            {
                if (Report == null)
                    return;


                MultipleSelectionTableDialog dlg = new MultipleSelectionTableDialog("Select Result Cases",
                                                                                    "Select result cases to report:",
                                                                                    new ResultCaseTable(),
                                                                                    mResultCaseList
                 );

                if (dlg.ShowDialog() is true)
                {
                    CS.Controller.ActiveReportResultCaseFilter(mResultCaseList);
                }
            }
        }

        public override bool IsPropertyReadOnly(string propertyName)
        {
            if (propertyName == nameof(Title))
            {
                // The title is read-only while it shows the placeholder, which is the case when no
                // table is selected.
                return Title == "(Click inside a table)";
            }
             
            return base.IsPropertyReadOnly(propertyName);
        }
        #endregion
    }
}
