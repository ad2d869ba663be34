/*
 * Lists the load acting at the section centroid for each service case: its axial force and its two
 * moments. The constructor defines five columns in a fixed order. GenerateTable fills each row
 * using a running column index in that same order, so the two must change together. With testOnly
 * set, GenerateTable stops at the first load that would be shown and only reports whether any row
 * exists.
 */
using System;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Core.Units;
using IXRARIX.Data.Report;

using Reporting = IXRARIX.Core.Utility.Reporting;

namespace IXRARIX.ConcreteSection.Data.Reporting.LoadTables
{
    /// <summary>
    /// Report table showing all the user input for centroidal Load objects.
    /// </summary>
    public class PointLoadTable : BaseReportTable
    {
        public const string TitleString = "Loads";

        public PointLoadTable() :
            base(TitleString, TableGroup.Loads, true)
        {
            AddTableColumn("Location");
            AddTableColumn("Service Case");
            AddTableColumn("Axial", ETUnit.FORCE_UNIT);
            AddTableColumn("Moment X", ETUnit.MOMENT_UNIT);
            AddTableColumn("Moment Y", ETUnit.MOMENT_UNIT);

            ResetTableDefaults();
        }

        public override string Description =>
                "Displays one row per centroidal load in each reported load case, with input information.";

        // Used to create a copy of the table for report customization.
        public override ReportTable CloneDefault()
        {
            return new PointLoadTable();
        }

        public override Type DataType
        {
            get { return typeof(Load); }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            // The table is offered only when at least one service case is not empty, so a project
            // with no service cases gives false.
            return project.ServiceCases.Any(sc => !sc.IsEmpty);
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            var hasResult = false;

            foreach (var sc in report.ServiceCases)
            {
                // A null service case is skipped through the null-conditional, and so is a load
                // that the report's filters hide.
                var load = sc?.Load;

                if (load != null && report.Show(load))
                {
                    hasResult = true;
                    if (testOnly)
                    {
                        return hasResult;
                    }

                    var tableRow = AddRow(load);

                    int col = 0;

                    // The location cell holds the text Centroid on every row, because these loads
                    // carry no other position.
                    tableRow.AddCell(col++, "Centroid");
                    tableRow.AddCell(col++, sc.Name);
                    tableRow.AddCell(col++, load.Axial);
                    tableRow.AddCell(col++, load.Mx);
                    tableRow.AddCell(col++, load.My);
                }
            }

            return hasResult;
        }
    }
}
