/*
 * Shows the project's uncracked-section properties as a single text cell. The results object
 * builds a report category, which is rendered to a string and placed in the table's only column,
 * with the column headers hidden. Availability and generation share one test: whether the project
 * has uncracked results.
 */
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reporting;
using IXRARIX.Core.Units;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    /// <summary>
    /// Returns a table with a single row that corresponds to the uncracked
    /// section analysis of the project.
    /// </summary>
    internal class UncrackedResultsTable : BaseReportTable
    {
        public const string TitleString = "Uncracked Section Properties";

        public UncrackedResultsTable() : base(TitleString, TableGroup.Results, false)
        {
            // The single column is titled like the table and holds the complete rendered property
            // text.
            AddTableColumn(TitleString, true, false);
            ResetTableDefaults();
            ShowColumnHeaders = false;
        }

        public override string Description
        {
            get
            {
                return "Properties of the concrete uncracked section analysis.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new UncrackedResultsTable();
        }

        public override System.Type DataType { get => typeof(UncrackedResults); }
        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            // The null-conditional access makes a null project count as unavailable instead of
            // throwing.
            return project?.UncrackedResults is not null;
        }

        /// <summary>
        /// The footnote explains the asterisk that marks properties expressed in terms of the
        /// concrete.
        /// </summary>
        public override string Footnote => "* applicable properties transformed to concrete";

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool hasData = false;
            // Generation reuses the availability check, so nothing is built without uncracked
            // results. In test mode the method returns true before any report text is produced.
            if (IsAvailableForProject(report.Project))
            {
                hasData = true;
                if (testOnly)
                    return hasData;
                ReportCategory rep = report.Project.UncrackedResults.Report();
                TableRow row = AddRow();
                row.AddCell(0, rep.ToString(false));
            } 
            return hasData;
        }

    }
}
