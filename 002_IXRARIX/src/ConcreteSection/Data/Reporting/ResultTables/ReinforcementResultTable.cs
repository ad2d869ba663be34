/*
 * Builds a report table with one row per reinforcement result in each result case. Each row shows
 * axial force, average, maximum and minimum stress, and average, maximum and minimum strain.
 * GenerateTable walks the report's result cases and each case's reinforcement results. It keeps
 * only results whose name matches an item in the report's reinforcement collection and writes each
 * kept result through GenerateRow. The table is offered only when some result case in the project
 * has reinforcement results.
 */
using System;
using System.Linq;
using IXRARIX.Core;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.Core.Units;
using IXRARIX.Data.Report;

using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Data.Load;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    /// <summary>
    /// Summarize Reinforcement Results Table Class
    /// </summary>
    internal class ReinforcementResultTable : BaseReportTable
    {
        #region fields

        public const string TitleString = "Reinforcement Results";

        #endregion

        #region constructors

        public ReinforcementResultTable() :
            base(TitleString, TableGroup.Results, true)
        {
            AddTableColumn("Reinforcement", true, false);
            AddTableColumn("Result Case", true, false);
            // Numeric columns carry a unit kind: force for the axial value, stress units for
            // stresses, and unitless for strains.
            AddTableColumn("Axial", ETUnit.FORCE_UNIT, true, true);
            AddTableColumn("Average Stress", ETUnit.STRESS_UNIT, true, true);
            AddTableColumn("Max Stress", ETUnit.STRESS_UNIT, true, true);
            AddTableColumn("Min Stress", ETUnit.STRESS_UNIT, true, true);
            AddTableColumn("Average Strain", ETUnit.UNITLESS_UNIT, true, true);
            AddTableColumn("Max Strain", ETUnit.UNITLESS_UNIT, true, true);
            AddTableColumn("Min Strain", ETUnit.UNITLESS_UNIT, true, true);
            ResetTableDefaults();
        }

        #endregion

        #region overrides

        public override string Description
        {
            get
            {
                return "Displays one row per reinforcement per result case.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new ReinforcementResultTable();
        }

        public override Type DataType
        {
            get
            {
                return typeof(ReinforcementResult);
            }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.Results.Any(rc => rc.ReinforcementResults.Any());
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            var hasRow = false;
            // The report's reinforcement collection works as a filter, so results for
            // reinforcement it does not contain are skipped.
            var rebarCollection = report.Reinforcement;

            foreach (var rc in report.ResultCases)
            {
                foreach (var result in rc.ReinforcementResults)
                {
                    // Matching is by name, searched through the collection for each result. For
                    // example, a result named "B1" is written only if the collection holds an item
                    // named "B1".
                    if (rebarCollection.FirstOrDefault(x => x.Name == result.Name) == null)
                        continue;

                    // Test mode returns at the first result that passes the filter. If every
                    // result is filtered out, the loops finish and false is returned.
                    if (testOnly)
                        return true;

                    // The result case's full name is passed in so that it fills the second column
                    // of every row for that case.
                    GenerateRow(rc.FullName, result);
                    hasRow = true;
                }
            }

            return hasRow;
        }

        private void GenerateRow(string rcName, ReinforcementResult result)
        {
            // The row is keyed to the result's Reinforcement object, and that object's name fills
            // the first column. The filter above used result.Name instead.
            var row = AddRow(result.Reinforcement);

            var cell = 0;

            row.AddCell(cell++, result.Reinforcement.Name);
            row.AddCell(cell++, rcName);
            row.AddCell(cell++, result.AxialForce);
            row.AddCell(cell++, result.AverageStress);
            row.AddCell(cell++, result.MaxStress);
            row.AddCell(cell++, result.MinStress);
            row.AddCell(cell++, result.AverageStrain);
            row.AddCell(cell++, result.MaxStrain);
            row.AddCell(cell++, result.MinStrain);
        }

        #endregion
    }
}
