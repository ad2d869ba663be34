/*
 * Builds the stress-strain graphics as one sub-table per result case in the report, and is offered
 * only when the project has results. GenerateTable wraps each report case's tag in a nested Case
 * and hands the set to UpdateSubTables, with a comparer that matches cases by tag.
 */
using System.Linq;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public class CrackedSectionGraphic : GraphicTable
	{
		public CrackedSectionGraphic() : base("Stress-Strain Graphics")
		{
		}

		public override ReportTable CloneDefault()
		{
			return new CrackedSectionGraphic();
		}

		public override string Description =>
			"A graphic view of the cracked section for each result case.";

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
					// The same reference, including both null, counts as a match; a single null or
					// a non-Case never matches.
					if (a == b) return true;
					if (a == null || b == null) return false;

					return a.Result == b.Result;
				});
			return success;
		}

		public class Case : GraphicTable
		{
			private readonly int mResult;

			public int Result => mResult;

			/// <summary>
			/// Every case shares this title, so the tag held in Result is what tells cases apart.
			/// </summary>
			public Case(int tag) : base("Stress-Strain Graphics")
			{
				mResult = tag;
			}

			public override ReportTable CloneDefault()
			{
				return new Case(Result);
			}

			public override string Description =>
				"A graphic view of the cracked section for a particular result case.";

			public override bool IsAvailableForProject(IReadOnlyProject project)
			{
				// The parent table already checks for results, so each case is always offered.
				return true;
			}
		}
	}
}
