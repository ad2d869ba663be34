/*
 * Adapts the generic report-table base to this program's report type, and leaves each subclass to
 * decide whether it applies to a given project.
 */
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public abstract class BaseReportTable : ReportTable
	{
		protected BaseReportTable(string title, TableGroup group, bool isPrimary = true)
			: base(title, group, isPrimary)
		{ }

		protected sealed override bool GenerateTable(ITextReport report, bool testOnly)
		{
			// The "as" cast passes null to the overload when the report is not an
			// IProgramTextReport.
			return GenerateTable(report as IProgramTextReport, testOnly);
		}

		protected abstract bool GenerateTable(IProgramTextReport report, bool testOnly);

		public abstract bool IsAvailableForProject(IReadOnlyProject project);
	}
}
