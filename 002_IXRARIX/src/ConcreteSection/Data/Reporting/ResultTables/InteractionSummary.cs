/*
 * Shows the project's cracked-section results as a single text cell. The results object builds a
 * report category, which is rendered to a string and placed in the table's only column, with the
 * column headers hidden. IsAvailableForProject and GenerateTable rely on the same test: whether
 * the project has cracked results.
 */
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reporting;
using IXRARIX.Core.Units;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    /// <summary>
    /// Returns a table with a single row that holds the interaction
    /// summary of the cracked section results.
    /// </summary>
    public class InteractionSummary : BaseReportTable
    {
        public const string TitleString = "Interaction Summary";

        public InteractionSummary() : base(TitleString, TableGroup.Results, false)
        {
            // The one column carries the table title and holds the whole rendered summary text.
            AddTableColumn(TitleString, true, false);
            ResetTableDefaults();
            ShowColumnHeaders = false;
        }

        public override string Description
        {
            get
            {
                return "Displays axial force only and bending only capacities of this column.";
            }

        }

        public override ReportTable CloneDefault()
        {
            return new InteractionSummary();
        }

        public override System.Type DataType
        {
            get
            {
                return typeof(CrackedResults);
            }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.CrackedResults is not null;
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool hasData = false;
            // Reusing the availability check means rows are built only when cracked results exist.
            // In test mode the method returns true before the report category is built.
            if (IsAvailableForProject(report.Project))
            {
                hasData = true;
                if (testOnly)
                    return hasData;
                // The entire category becomes one cell instead of being split into separate rows.
                ReportCategory rep = report.Project.CrackedResults.Report();
                TableRow row = AddRow();
                row.AddCell(0, rep.ToString(false));
            } 
            return hasData;
        }
    }
}
