/*
 * A graphic table of the reinforced concrete section; it is offered once the project has at least
 * one area.
 */
using IXRARIX.Core.Utility;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public class RCSectionView : GraphicTable
	{
		public RCSectionView() : base("R/C Section View")
		{
		}

		public override ReportTable CloneDefault()
		{
			return new RCSectionView();
		}

		public override string Description =>
			"A graphic view of the reinforced concrete section.";

		public override bool IsAvailableForProject(IReadOnlyProject project)
		{
			return project.Areas.Count > 0;
		}
	}
}
