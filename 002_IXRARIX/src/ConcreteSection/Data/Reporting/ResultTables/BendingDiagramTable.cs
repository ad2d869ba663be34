/*
 * Lists the project's bending (MX-MY) interaction diagram with one row per diagram point.
 * GenerateTable takes the first diagram of bending type and reads its parallel lists at the same
 * index i. XValues sets the row count, so every other list must be at least that long. The seven
 * columns added in the constructor match the cell indexes 0 to 6 written for each row.
 */
using IXRARIX.Core.Units;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Data.Report;
using System;
using System.Linq;
using Reporting = IXRARIX.Core.Utility.Reporting;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
	public class BendingDiagramTable : BaseReportTable
	{
		public const string TitleString = "MX-MY Diagram Table";

		public BendingDiagramTable() : base(TitleString, TableGroup.Results, true)
		{
			AddTableColumn("MX", ETUnit.MOMENT_UNIT, useUnits: true);
			AddTableColumn("MY", ETUnit.MOMENT_UNIT, useUnits: true);
			AddTableColumn("εt", ETUnit.UNITLESS_UNIT, useUnits: true);
			AddTableColumn("ϕ", ETUnit.UNITLESS_UNIT, useUnits: true);
			AddTableColumn("N.A. α", ETUnit.ANGLE_UNIT, useUnits: true);
			AddTableColumn("N.A. Δ", ETUnit.LENGTH_SMALL_UNIT, useUnits: true);

			AddTableColumn("Point", isAdvanced: false, useUnits: true);

			// The extreme filter is set to its show-all default before the table defaults are
			// reset.
			ExtremeFilter = ExtremeFilter.ShowAllDefault;

			ResetTableDefaults();
		}

		// Used to show description in title bar of ConcreteSection reporting dialog.
		public override string Description => "Tabular form of the MX-MY interaction diagram.";

		public override ReportTable CloneDefault()
		{
			return new BendingDiagramTable();
		}


		public override Type DataType
		{
			get { return typeof(InteractionDiagram); }
		}

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.InteractionDiagrams.Any(d => d.Type == DiagramType.Bending);
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
		{
			var hasResult = false;

			// Only the first bending diagram is used; if there is none, no rows are added and
			// false is returned.
			InteractionDiagram bendingDiagram = report.Project.InteractionDiagrams.Where(d => d.Type == DiagramType.Bending).FirstOrDefault() as InteractionDiagram;
			if (bendingDiagram != null)
			{
				int i;
				for (i = 0; i < bendingDiagram.XValues.Count; i++)
				{

					hasResult = true;
					if (testOnly)
					{
						return hasResult;
					}

					var row = AddRow(null);

					row.AddCell(0, bendingDiagram.XValues[i]);
					row.AddCell(1, bendingDiagram.YValues[i]);
					row.AddCell(2, bendingDiagram.Strains[i]);
					// ϕ is written only under ACI strength reduction; otherwise NaN goes in that
					// cell.
					row.AddCell(3, report.Project.Criteria.StrengthReduction == StrengthReduction.ACI ? bendingDiagram.Phi[i] : Double.NaN);
					row.AddCell(4, bendingDiagram.Alpha[i]);
					row.AddCell(5, bendingDiagram.Delta[i]);

					// Point is the zero-based index, so the first diagram point reads 0.
					row.AddCell(6, i);
				}
			}

			return hasResult;
		}

	}
}
