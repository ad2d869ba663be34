/*
 * Builds a report table with one row per service load case supplied by the report. Each row shows
 * the case name, load source, load pattern and whether the case is included in building codes. The
 * table is offered only when the project has at least one service case. In test mode it returns
 * true at the first case without adding any rows.
 */
using System;
using System.Linq;
using IXRARIX.Core.Utility;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ProjectTables
{
    /// <summary>
    /// Displays one row per service load case, with input information.
    /// </summary>
    public class ServiceCaseTable : BaseReportTable
    {
        #region fields

        public new const string TitleString = "Service Load Cases";

        #endregion

        #region constructors

        public ServiceCaseTable() :
            base(TitleString, TableGroup.Project, false)
        {
            AddTableColumn("Name", true, false);
            AddTableColumn("Source", true, false);
            AddTableColumn("Pattern", false, true);
            AddTableColumn("In Codes", true, false);

            ResetTableDefaults();
        }

        #endregion

        #region overrides

        public override string Description
        {
            get
            {
                return "Displays one row per service load case, with input information.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new ServiceCaseTable();
        }

        public override Type DataType
        {
            get
            {
                return typeof(ServiceCase);
            }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.ServiceCases.Any();
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool hasRow = false;

            // Rows come from the report's service cases, not the project's list that is checked
            // for availability. If the report has none, hasRow stays false and the table is empty.
            foreach (ServiceCase sc in report.ServiceCases)
            {
                if (testOnly)
                    return true;

                TableRow row = AddRow(sc);

                int column = 0;

                row.AddCell(column++, sc.Name);
                // The load source enum value is converted to its name and passed through
                // SplitCamelCase before it is displayed.
                row.AddCell(column++, sc.LoadSource.ToString().SplitCamelCase());
                row.AddCell(column++, sc.LoadPattern);
                // The building-code flag is shown as "Yes" or "No" text rather than as a boolean.
                row.AddCell(column++, sc.IncludeInBuildingCodes ? "Yes" : "No");

                hasRow = true;
            }

            return hasRow;
        }
        #endregion
    }
}
