/*
 * Builds the model report table that lists each concrete area the report lets through, with its
 * vertex count and net area. The constructor declares three columns, and GenerateTable fills cells
 * in that same order. IsAvailableForProject decides whether the table is offered at all.
 * GenerateTable either only tests whether a first row exists or fills every row.
 */
using System;
using System.Linq;
using IXRARIX.Core.Units;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ModelTables
{
    /// <summary>
    /// Concrete Areas Table Class: one row per area of the boundary, with its outline's vertex
    /// count and its net area.
    /// </summary>
    internal class ConcreteAreasReportTable : BaseReportTable
    {
        #region fields

        public const string TitleString = "Concrete Areas";

        #endregion

        #region constructors

        public ConcreteAreasReportTable() :
            base(TitleString, TableGroup.Model, true)
        {
            // Cells are filled by position in GenerateTable, so the column order here must match
            // the cell order there.
            AddTableColumn("Area", true, false);
            AddTableColumn("Vertices", ETUnit.UNITLESS_UNIT, true, false);
            AddTableColumn("Net Area", ETUnit.AREA_SMALL_UNIT);

            ResetTableDefaults();
        }

        #endregion

        #region overrides

        public override string Description
        {
            get
            {
                return "Displays one row per concrete area, with its vertex count and net area (negative for a hole).";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new ConcreteAreasReportTable();
        }

        public override Type DataType
        {
            get
            {
                return typeof(Area);
            }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.Areas.Any();
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool hasRow = false;

            foreach (var area in report.Areas)
            {
                // In a test run, the first area already proves the table would have a row, so no
                // row is added.
                if (testOnly)
                    return true;

                TableRow row = AddRow(area);

                int column = 0;

                row.AddCell(column++, area.Name);
                row.AddCell(column++, area.Vertices.Count);
                // A hole shows as negative; for example, a hole whose outline encloses 0.02 is
                // listed as -0.02.
                row.AddCell(column++, area.NetArea);

                hasRow = true;
            }

            return hasRow;
        }

        #endregion
    }
}
