using System.Linq;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.Data.Filters;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
	public class FullReport : TextReport
	{
		private void AddTable<T>(IReadOnlyProject project, TableWidthType width = TableWidthType.Full, bool breakBefore = false)
			where T : BaseReportTable
		{
			// Uses the first registered table of type T; when none is registered or it is
			// unavailable for the project, nothing is added.
			var table = IXRARIX.Data.Report.TableFactory.Instance.Tables.OfType<T>().FirstOrDefault();
			if (table == null || !table.IsAvailableForProject(project)) return;

			var t = this.AddTable(table);
			t.WidthType = width;
			t.PageBreakBefore = breakBefore;
		}
	}
}
