using System.Collections.Generic;
using System.Linq;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Filters.ResultFilter;
using IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Management.ViewModels.Results;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Inspectors.Results
{
    /// <summary>
    /// Shows the extreme concrete stress and strain of the visible result case when its concrete
    /// result is selected.
    /// </summary>
    public class ConcreteResultInspector : BaseInspector<UIConcreteResult>
    {
        public static ConcreteResultInspector TryConstruct()
        {
            var concreteResult = GetUIConcreteResults();
            return concreteResult != null ? new ConcreteResultInspector(concreteResult) : null;
        }

        private static UIConcreteResult GetUIConcreteResults()
        {
            ResultCase resultCase = Filter.VisibleResultCase;
            return Controller.IsProjectOpen && resultCase != null && resultCase.ConcreteResult.IsSelected
                ? new UIConcreteResult(resultCase.Extremes.ConcreteStress, resultCase.Extremes.ConcreteStrain)
                : null;
        }

        private ConcreteResultInspector(UIConcreteResult uiObject)
            : base(uiObject)
        {
        }

        protected override IEnumerable<UIConcreteResult> GetUIObjects()
        {
            // Wraps the single result as a sequence, giving an empty one when there is nothing to
            // show.
            return GetUIConcreteResults()?.SequenceOne() ?? Enumerable.Empty<UIConcreteResult>();
        }

        public override bool HandleChange(Change changeInfo)
        {
            // Any change rebuilds the objects, because results depend on the visible case and
            // selection, not on edits.
            return this.ResetObjects();
        }
    }
}
