/*
 * Builds a report table with one row per result case that has a concrete result. Each row pairs
 * the case's axial and moment demand with the concrete point of greatest strain, plus that
 * result's neutral-axis angle and offset, curvature, tangent stiffness and convergence error. The
 * constructor fixes the column order, and GenerateTable fills cells by a running index in that
 * same order, so the two must be changed together. Availability is judged from the project's
 * result cases, while the rows come from the report's result cases.
 */
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;
using IXRARIX.Data.Report;
using System.Linq;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    public class CrackedSectionResultsTable : BaseReportTable
    {
        public const string TitleString = "Cracked Section Results";

        public CrackedSectionResultsTable() : base(TitleString, TableGroup.Results)
        {
            AddTableColumn("Result Case");
            AddTableColumn("P", ETUnit.FORCE_UNIT);
            AddTableColumn("MX", ETUnit.MOMENT_UNIT);
            AddTableColumn("MY", ETUnit.MOMENT_UNIT);
            AddTableColumn("Max Conc σ", ETUnit.STRESS_UNIT);
            AddTableColumn("Max Conc ε", ETUnit.UNITLESS_UNIT);
            // This column receives a text cell, the printed coordinates of the chosen point, so it
            // is declared without a unit.
            AddTableColumn("Location", false, false);
            AddTableColumn("NA Angle", ETUnit.ANGLE_UNIT);
            AddTableColumn("NA Offset", ETUnit.LENGTH_SMALL_UNIT);
            AddTableColumn("Curvature", ETUnit.CURVATURE_UNIT);
            AddTableColumn("Tangent Stiffness", ETUnit.BENDING_STIFFNESS_UNIT);
            AddTableColumn("Convergence Error", false, false);
            ResetTableDefaults();
            ExtremeFilter = ExtremeFilter.ShowAllDefault;
        }

        public override string Description
        {
            get
            {
                return "Displays one row per result case showing the resulting concrete stresses and strains.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new CrackedSectionResultsTable();
        }

        public override System.Type DataType { get => typeof(ConcreteResult); }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.Results.Any(rc => rc.ConcreteResult != null);
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool hasData = false;
            foreach (var resultCase in report.ResultCases)
            {
                // Cases without a concrete result add no row and do not count as data, so a report
                // where every case lacks one returns false.
                if (resultCase.ConcreteResult is null)
                    continue;
                hasData = true;
                // In test mode the method returns true at the first case with a concrete result,
                // before any row is added.
                if (testOnly)
                    return hasData;
                var concreteResult = resultCase.ConcreteResult;

                // The row is tied to the concrete result, the same type that DataType reports.
                var row = AddRow(concreteResult);
                int i = 0;
                row.AddCell(i++, resultCase.FullName);
                row.AddCell(i++, resultCase.Demand.P);
                row.AddCell(i++, resultCase.Demand.MX);
                row.AddCell(i++, resultCase.Demand.MY);
                // All points of every stress-strain entry are flattened and the one with the
                // numerically largest Strain is kept. For example, strains of -0.002, 0.0005 and
                // 0.001 pick the 0.001 point.
                var stressStrain = concreteResult.StressStrain
                    .SelectMany(c => c.Points)
                    .MaxBy(p => p.Strain);
                // The stress, strain and location cells all come from that one point, so they
                // always describe the same spot.
                row.AddCell(i++, stressStrain.Stress);
                row.AddCell(i++, stressStrain.Strain);
                row.AddCell(i++, stressStrain.PrintXY());
                // Alpha fills the NA Angle column and D fills NA Offset, matched by position to
                // the constructor's column list.
                row.AddCell(i++, concreteResult.Alpha);
                row.AddCell(i++, concreteResult.D);
                row.AddCell(i++, concreteResult.Curvature);
                row.AddCell(i++, concreteResult.TangentK);
                row.AddCell(i++, concreteResult.ErrorVector);

            }

            return hasData;
        }
    }
}
