/*
 * Builds the model report table of vertex coordinates, with one row per vertex the report lets
 * through. The constructor declares the columns in the order GenerateTable fills them. The table
 * is offered only when the project has vertices. A test run stops at the first vertex without
 * adding rows.
 */
using System;
using System.Linq;
using IXRARIX.Core.Units;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ModelTables
{
    /// <summary>
    /// Vertex Locations Table Class: one row per vertex, with its coordinates.
    /// </summary>
    internal class LocationReportTable : BaseReportTable
    {
        #region fields

        public const string TitleString = "Vertex Locations";

        #endregion

        #region constructors

        public LocationReportTable() :
            base(TitleString, TableGroup.Model, true)
        {
            AddTableColumn("Vertex", true, false);
            AddTableColumn("X", ETUnit.LENGTH_SMALL_UNIT);
            AddTableColumn("Y", ETUnit.LENGTH_SMALL_UNIT);

            ResetTableDefaults();
        }

        #endregion

        #region overrides

        public override string Description
        {
            get
            {
                return "Displays one row per vertex, with its coordinates.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new LocationReportTable();
        }

        public override Type DataType
        {
            get
            {
                return typeof(Vertex);
            }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            // This checks the whole project rather than the report's filtered vertices, so a
            // filtered report can still produce no rows.
            return project.Vertices.Any();
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool hasRow = false;

            foreach (var vertex in report.Vertices)
            {
                if (testOnly)
                    return true;

                TableRow row = AddRow(vertex);

                int column = 0;

                row.AddCell(column++, vertex.Name);
                row.AddCell(column++, vertex.X);
                row.AddCell(column++, vertex.Y);

                hasRow = true;
            }

            // False when the report lets no vertex through, so nothing was added to the table.
            return hasRow;
        }

        #endregion
    }
}
