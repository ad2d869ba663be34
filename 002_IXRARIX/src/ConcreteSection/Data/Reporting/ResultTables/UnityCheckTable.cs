/*
 * Lists the project's moment unity checks whose demand case is one of the report's factored
 * combinations. Each matching check gives a row with the case name, moment unity, resultant moment
 * demand, and the X and Y of the nearest interaction point. Rows are tied to the matching
 * combination object.
 */
using System.Linq;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Units;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    /// <summary>
    /// Returns a table each row for each factored combination result that
    /// contains a corresponding Unity to determine moment capacity checks.
    /// </summary>
    public class UnityCheckTable : BaseReportTable
    {
        public const string TitleString = "Moment Unity Checks";

        public UnityCheckTable() : base(TitleString, TableGroup.Results)
        {
            AddTableColumn("Factored Combination");
            AddTableColumn("Moment Unity", ETUnit.UNITLESS_UNIT);
            AddTableColumn("Moment Demand", ETUnit.MOMENT_UNIT, true, false);
            AddTableColumn("Interaction ϕMnx", ETUnit.MOMENT_UNIT, true, false);
            AddTableColumn("Interaction ϕMny", ETUnit.MOMENT_UNIT, true, false);
            ResetTableDefaults();
            ExtremeFilter = ExtremeFilter.ShowAllDefault;
        }

        public override string Description
        {
            get
            {
                return "Displays one row per factored combination case showing the unity information based on the moment interaction diagram drawn at the axial load demand.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new UnityCheckTable();
        }

        public override System.Type DataType { get => typeof(Unity); }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            // This counts every unity check, including those whose case is absent from a given
            // report's combinations. In that situation the table is offered but GenerateTable adds
            // no rows.
            return project.UnityChecks.Any();
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            // The query is deferred, so the filter runs again at the test, in the loop and at the
            // return. For example, checks for case IDs 1, 2 and 5 against combinations 1 and 2
            // yield two rows.
            var checks = report.Project.UnityChecks
                .Where(u => report.FactoredCombinations.Any(c => c.ID == u.Demand.CaseID));

            if (testOnly) return checks.Any();

            foreach (var check in checks)
            {
                // The filter already ensures a combination with this ID exists; the lookup fetches
                // that object so the row can be tied to it.
                var combo = report.FactoredCombinations.FirstOrDefault(fc => fc.ID == check.Demand.CaseID);
                var row = AddRow(combo);

                int i = 0;
                row.AddCell(i++, check.Demand.CaseName);
                row.AddCell(i++, check.MomentUnity);
                row.AddCell(i++, check.Demand.ResultantMoment);
                // A missing nearest interaction point writes 0 into both capacity columns rather
                // than leaving them empty.
                row.AddCell(i++, check.NearestInteractionPoint?.X ?? 0);
                row.AddCell(i++, check.NearestInteractionPoint?.Y ?? 0);
            }


            // Returns true only when at least one check matched a combination in the report.
            return checks.Any();
        }
    }
}
