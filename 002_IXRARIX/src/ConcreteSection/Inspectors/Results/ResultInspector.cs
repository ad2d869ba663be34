using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Management.ViewModels.Results;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Inspectors.Results
{
    /// <summary>
    /// The Results tab of the Project Manager. A selected concrete or reinforcement result of the
    /// visible result case shows its extremes; with neither selected the visible case's summary
    /// (loads, neutral axis, errors) is shown; with no case, nothing.
    /// </summary>
    public class ResultInspector : ScrollingInspector
    {
        public void OnChange(Change change)
        {
            // A shown result inspector follows the change itself while it still has something to
            // show; otherwise the tab's content is chosen again.
            if (Inspector is BaseInspector current && current.HandleChange(change))
                return;

            ResultCase resultCase = Management.CS.Controller.IsProjectOpen ? Filters.ResultFilter.Filter.VisibleResultCase : null;
            Inspector = (Inspector)ConcreteResultInspector.TryConstruct()
                ?? (Inspector)ReinforcementResultInspector.TryConstruct()
                ?? (resultCase != null ? new SingleInspector(new UIResultCase(resultCase)) : null);
        }
    }
}
