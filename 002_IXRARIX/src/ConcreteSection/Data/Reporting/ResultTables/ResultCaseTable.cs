/*
 * Builds a report table with one row per result case supplied by the report. Each row shows the
 * case's full name, the ID assigned by the report, the design-check type, a result type, the
 * seismic type and the effective equation. The last three values come from the case's parent
 * factored combination. A case with no parent shows "N.A." for seismic type and equation, and the
 * NoDesign type name for design checks.
 */
using System;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Data.Report;
using IXRARIX.Data.Load;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    /// <summary>
    /// Displays one row per result case.
    /// </summary>
    public class ResultCaseTable : BaseReportTable
    {
        #region fields

        public const string TitleString = "Result Cases";

        #endregion

        #region constructors

        public ResultCaseTable() :
            base(TitleString, TableGroup.Results, false)
        {
            AddTableColumn("Name", true, false);
            AddTableColumn("ID", true, false);
            AddTableColumn("Design Checks", true, false);
            AddTableColumn("Result Type", true, false);
            AddTableColumn("Seismic Type", true, false);
            AddTableColumn("Effective Equation", false, false);
            ResetTableDefaults();
        }

        #endregion

        #region overrides

        public override string Description
        {
            get
            {
                return "Displays one row per result case.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new ResultCaseTable();
        }

        public override Type DataType
        {
            get
            {
                return typeof(ResultCase);
            }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.Results.Any();
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            var hasRow = false;

            foreach (var rc in report.ResultCases)
            {
                // Test mode returns true at the first result case, so an empty case list is the
                // only way to get false.
                if (testOnly)
                    return true;

                var row = AddRow();

                int column = 0;

                row.AddCell(column++, rc.FullName);
                // The ID is looked up through the report rather than read from the result case
                // itself.
                row.AddCell(column++, report.GetResultCaseID(rc));
                row.AddCell(column++, DesignChecks(rc));
                // The result type column always holds "Static" in this table.
                row.AddCell(column++, "Static");
                row.AddCell(column++, SeismicType(rc));
                row.AddCell(column++, EffectiveEquation(rc));

                hasRow = true;
            }

            return hasRow;
        }

        private static string SeismicType(ResultCase rc)
        {
            var factoredCombination = rc.Parent;
            // There are three outcomes. No parent, or a parent without seismic loads, gives
            // "N.A.". A seismic parent gives "Over-Strength" when IsSeismicOS is set and "Normal"
            // otherwise.
            if (factoredCombination != null && factoredCombination.ContainsSeismic)
            {
                if (!factoredCombination.IsSeismicOS)
                    return "Normal";

                return "Over-Strength";
            }

            return "N.A.";
        }

        private static string DesignChecks(ResultCase rc)
        {
            // When the case has no parent, the null-conditional access and ?? fall back to
            // CombinationType.NoDesign, so the name lookup always receives a value.
            return LoadUtilities.CombinationTypeName(rc.Parent?.CombinationType ?? CombinationType.NoDesign);
        }

        private static string EffectiveEquation(ResultCase rc)
        {
            var factoredCombination = rc.Parent;
            // Without a parent combination the equation column shows "N.A."; otherwise it shows
            // the parent's effective equation text.
            return factoredCombination == null ? "N.A." : factoredCombination.EffectiveEquation;
        }

        #endregion
    }
}
