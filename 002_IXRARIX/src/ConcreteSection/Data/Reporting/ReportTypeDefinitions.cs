namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public class ReportTypeDefinitions
	{
		/// <summary>
		/// Table types that hold per-case sub-tables, which the filters apply to.
		/// </summary>
		internal static System.Type[] FilterTypes =
		{
			typeof(MomentUnityDiagrams),
			typeof(CrackedSectionGraphic),
			typeof(InteractionDiagram)
		};

		/// <summary>
		/// Every table type the report can offer; both lists are static and public, so callers can
		/// change their contents.
		/// </summary>
		public static System.Type[] TableTypes =
		{
			typeof(IncludeExcludeReportFilter),
			typeof(SortOrderReportTable),
			typeof(HeaderReportTable),
			typeof(SectionReportTable),
			typeof(LocationReportTable),
			typeof(ConcreteParametersReportTable),
			typeof(ConcreteAreasReportTable),
			typeof(ReinforcementParametersReportTable),
			typeof(ReinforcementAreasReportTable),
			typeof(EmbeddedAreaReportTable),
			typeof(CoverReportTable),
			typeof(ChainReportTable),
			typeof(UniforRebarReportTable),
			typeof(BundleReportTable),
			typeof(GroupReportTable),
			typeof(InteractionDiagramSetReportTable),
			typeof(BarsCurveReportTable),
			typeof(MaterialCurveReportTable),
			typeof(InteractionDiagramReportTable),
			typeof(PointPointReportTable),
			typeof(PointChainReportTable),
			typeof(StressStrainPointReportTable),
			typeof(StressStrainChainReportTable),
			typeof(StressStrainBarReportTable),
			typeof(StressStrainGroupReportTable),
			typeof(InteractionDiagramsReportTable),
			typeof(MomentUnityDiagrams),
			typeof(CrackedSectionGraphic),
			typeof(RCSectionView),
			typeof(MomentXInteraction),
			typeof(MomentYInteraction),
			typeof(BendingInteraction),
			typeof(SurfaceInteraction),

		};
	}
}
