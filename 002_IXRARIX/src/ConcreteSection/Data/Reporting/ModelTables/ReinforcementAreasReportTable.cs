using System;
using System.Linq;
using IXRARIX.Core.Units;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ModelTables
{
    /// <summary>
    /// Reinforcement Table Class: one row per bar, with its position, size and area.
    /// </summary>
    internal class ReinforcementAreasReportTable : BaseReportTable
    {
        #region fields

        public const string TitleString = "Reinforcement";

        #endregion

        #region constructors

        public ReinforcementAreasReportTable() :
            base(TitleString, TableGroup.Model, true)
        {
            // Columns are added in the same order GenerateTable fills cells, so inserting or
            // moving a column means changing both places.
            AddTableColumn("Reinforcement", true, false);
            AddTableColumn("X", ETUnit.LENGTH_SMALL_UNIT);
            AddTableColumn("Y", ETUnit.LENGTH_SMALL_UNIT);
            AddTableColumn("Size", true, false);
            AddTableColumn("Area", ETUnit.AREA_SMALL_UNIT);

            ResetTableDefaults();
        }

        #endregion

        #region overrides

        public override string Description
        {
            get
            {
                return "Displays one row per reinforcing bar, with its position, size and area.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new ReinforcementAreasReportTable();
        }

        public override Type DataType
        {
            get
            {
                return typeof(Reinforcement);
            }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.Reinforcement.Any();
        }

        /// <summary>
        /// The report's bars are those its reinforcement filter lets through (all of them, or the
        /// selected ones in a Report Selected).
        /// </summary>
        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool hasRow = false;

            foreach (var bar in report.Reinforcement)
            {
                if (testOnly)
                    return true;

                TableRow row = AddRow(bar);

                int column = 0;

                row.AddCell(column++, bar.Name);
                row.AddCell(column++, bar.X);
                row.AddCell(column++, bar.Y);
                row.AddCell(column++, bar.Section.SectionName);
                row.AddCell(column++, bar.Section.Area);

                hasRow = true;
            }

            return hasRow;
        }

        #endregion
    }
}
