using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// The Report Settings tab: the active report's filters, cases and the selected table's
    /// settings in an inspector. The filter reads the active report, so it is made on the first
    /// change, once a report exists.
    /// </summary>
    public class ReportFilterInspector : ScrollingInspector
    {
        private ReportFilter mFilter;

        public void OnChange(Change change)
        {
            if (!Management.CS.Controller.IsProjectOpen || Management.CS.Controller.ActiveTextReport == null)
                return;
            if (mFilter == null)
            {
                mFilter = new ReportFilter();
                Inspector = new SingleInspector(mFilter);
                return;
            }
            mFilter.OnChange(change);
            Inspector.Refresh();
        }
    }
}
