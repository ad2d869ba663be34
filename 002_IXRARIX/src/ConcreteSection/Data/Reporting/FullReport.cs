/*
 * Assembles the whole-project report by adding table types in a fixed order. Each type is looked
 * up in the shared TableFactory's registered tables, skipped when there is none or it does not
 * apply to the project, and otherwise added with its width and page-break settings.
 */
using System.Linq;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.ConcreteSection.Data.Reporting.LoadTables;
using IXRARIX.ConcreteSection.Data.Reporting.ModelTables;
using IXRARIX.ConcreteSection.Data.Reporting.ProjectTables;
using IXRARIX.ConcreteSection.Data.Reporting.ResultTables;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	/// <summary>
	/// The report of the whole project: every table the project has data for, input first, then
	/// results and their graphics, each starting a new page.
	/// </summary>
	public class FullReport : TextReport
	{
		public FullReport(IReadOnlyProject project) : base(project)
		{
			AddTable<ProjectSettingsTable>(project);
			AddTable<WarningsTable>(project);
			AddTable<ModelSummaryTable>(project);
			AddTable<ConcreteAreasReportTable>(project);
			AddTable<ReinforcementAreasReportTable>(project);
			AddTable<LocationReportTable>(project);
			AddTable<RCSectionView>(project);
			AddTable<ServiceCaseTable>(project);
			AddTable<PointLoadTable>(project);
			AddTable<FactoredCombinationTable>(project);
			// Result tables begin on a new page, after all the input tables.
			AddTable<ResultCaseTable>(project, breakBefore: true);
			AddTable<AnalysisLogTable>(project);
			AddTable<UncrackedResultsTable>(project);
			AddTable<InitialStiffnessTable>(project);
			AddTable<InteractionSummary>(project);
			AddTable<CrackedSectionResultsTable>(project);
			AddTable<ReinforcementResultTable>(project);
			AddTable<UnityCheckTable>(project);
			AddTable<MXDiagramTable>(project);
			AddTable<MYDiagramTable>(project);
			AddTable<BendingDiagramTable>(project);
			AddTable<InteractionSurfaceTable>(project);
			// The graphics begin on a new page; unlike in TableTypes, this graphic comes before
			// the moment unity diagrams.
			AddTable<CrackedSectionGraphic>(project, breakBefore: true);
			AddTable<MomentUnityDiagrams>(project);
			AddTable<MomentXInteraction>(project);
			AddTable<MomentYInteraction>(project);
			AddTable<BendingInteraction>(project);
			AddTable<SurfaceInteraction>(project);
		}

		/// <summary>
		/// Width defaults to Full and the page break to off, so most calls pass only the project.
		/// </summary>
		private void AddTable<T>(IReadOnlyProject project, TableWidthType width = TableWidthType.Full, bool breakBefore = false)
			where T : BaseReportTable
		{
			// OfType also matches subclasses of T, and the first registered match is the one used.
			var table = IXRARIX.Data.Report.TableFactory.Instance.Tables.OfType<T>().FirstOrDefault();
			if (table == null || !table.IsAvailableForProject(project)) return;

			// Layout settings go on the entry that AddTable returns.
			var t = this.AddTable(table);
			t.WidthType = width;
			t.PageBreakBefore = breakBefore;
		}
	}
}
