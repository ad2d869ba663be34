/*
 * Produces the moment unity plots as one sub-table per report result case, and is offered only
 * when the project has results. Cases are built from the report's result tags and matched by tag
 * inside UpdateSubTables.
 */
using System.Linq;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public class MomentUnityDiagrams : GraphicTable
	{
		public MomentUnityDiagrams() : base("Moment Unity Diagrams")
		{
		}

		public override ReportTable CloneDefault()
		{
			return new MomentUnityDiagrams();
		}

		public override string Description => "The moment unity plot for each result case.";

		public override bool IsAvailableForProject(IReadOnlyProject project)
		{
			return project.Results.Any();
		}

		protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
		{
			var cases = report.ResultCases.Select(r => new Case(r.Tag));
			var success = UpdateSubTables(report, testOnly, cases, (aa, bb) =>
			{
				var a = aa as Case;
				var b = bb as Case;
				if (a == b) return true;
				if (a == null || b == null) return false;

				// Tags decide identity: cases tagged 3 and 3 match, while 3 and 4 do not.
				return a.Result == b.Result;
			});
			return success;
		}

		public class Case : GraphicTable
		{
			private readonly int mResult;
			public int Result => mResult;

			/// <summary>
			/// Cases use the singular title, while the parent uses the plural one.
			/// </summary>
			public Case(int tag) : base("Moment Unity Diagram")
			{
				mResult = tag;
			}

			public override ReportTable CloneDefault()
			{
				return new Case(Result);
			}

			public override string Description =>
				"The moment unity plot for a particular result case.";

			public override bool IsAvailableForProject(IReadOnlyProject project)
			{
				return true;
			}
		}
	}
}
