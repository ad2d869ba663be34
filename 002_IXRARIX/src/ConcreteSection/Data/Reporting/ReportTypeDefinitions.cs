/*
 * Static lists used by reporting: the model object types that reports can filter on, and the table
 * types. TableTypes names the same 28 tables that FullReport adds, but here the moment unity
 * diagrams come before the cracked-section graphic. ClipboardGraphics appears in neither list.
 */
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Reporting.LoadTables;
using IXRARIX.ConcreteSection.Data.Reporting.ModelTables;
using IXRARIX.ConcreteSection.Data.Reporting.ProjectTables;
using IXRARIX.ConcreteSection.Data.Reporting.ResultTables;
using IXRARIX.ConcreteSection.Data.Structure;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public class ReportTypeDefinitions
	{
		/// <summary>
		/// The object types a report filters (all, the selected ones, or those named with a prefix).
		/// </summary>
		internal static System.Type[] FilterTypes =
		{
			typeof(Area),
			typeof(Reinforcement),
			typeof(Vertex),
			typeof(Load)
		};

		/// <summary>
		/// Entries are types, not instances, so adding a table here makes no object; the type still
		/// needs a matching instance registered with the table factory.
		/// </summary>
		public static System.Type[] TableTypes =
		{
			typeof(ProjectSettingsTable),
			typeof(WarningsTable),
			typeof(ModelSummaryTable),
			typeof(ConcreteAreasReportTable),
			typeof(ReinforcementAreasReportTable),
			typeof(LocationReportTable),
			typeof(RCSectionView),
			typeof(ServiceCaseTable),
			typeof(PointLoadTable),
			typeof(FactoredCombinationTable),
			typeof(ResultCaseTable),
			typeof(AnalysisLogTable),
			typeof(UncrackedResultsTable),
			typeof(InitialStiffnessTable),
			typeof(InteractionSummary),
			typeof(CrackedSectionResultsTable),
			typeof(ReinforcementResultTable),
			typeof(UnityCheckTable),
			typeof(MXDiagramTable),
			typeof(MYDiagramTable),
			typeof(BendingDiagramTable),
			typeof(InteractionSurfaceTable),
			typeof(MomentUnityDiagrams),
			typeof(CrackedSectionGraphic),
			typeof(MomentXInteraction),
			typeof(MomentYInteraction),
			typeof(BendingInteraction),
			typeof(SurfaceInteraction),

		};
	}
}
