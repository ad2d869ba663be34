using System.Collections.Generic;
using System.Linq;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Filters.ResultFilter;
using IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Management.ViewModels.Results;
using IXRARIX.Data;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Inspectors.Results
{
    /// <summary>
    /// Read-only view of the selected reinforcement results in the visible result case.
    /// </summary>
    public class ReinforcementResultInspector : BaseInspector<UIReinforcementResult>
    {
        public static ReinforcementResultInspector TryConstruct()
        {
            var reinforcementResults = GetUIReinforcementResults();
            return !reinforcementResults.Any() ? null : new ReinforcementResultInspector(reinforcementResults);
        }

        private static IEnumerable<UIReinforcementResult> GetUIReinforcementResults()
        {
            var resultCase = Filter.VisibleResultCase;
            // This query is lazy, so each enumeration reads the current selection again.
            return Controller.IsProjectOpen && resultCase != null
                    ? resultCase
                        .ReinforcementResults
                        .Where(r => r.IsSelected)
                        .Select(d => new UIReinforcementResult(d))
                    : Enumerable.Empty<UIReinforcementResult>();
        }

        private ReinforcementResultInspector(IEnumerable<UIReinforcementResult> uiObjects)
            : base(uiObjects)
        {
        }

        protected override IEnumerable<UIReinforcementResult> GetUIObjects()
        {
            return GetUIReinforcementResults();
        }

        public override bool HandleChange(Change changeInfo)
        {
            return this.ResetObjects();
        }

        protected override List<IXRARIXPropertyInfo> InspectorItems()
        {
            var items = new List<IXRARIXPropertyInfo>();
            // Filter is checked again because the visible case may have been cleared since the
            // objects were collected.
            if (this.mObjects.Count > 0 && Filter.VisibleResultCase != null)
            {
                // Passes the category-invalidation callback to each result so that changes inside
                // a result can rebuild the panel.
                this.mObjects.ForEach(o => o.CategoriesInvalid = this.OnCategoriesInvalid);
                var report = new ReadOnlyPropertyInfo("ReinforcementResults",
                                                      "Reinforcement",
                                                      "The results for the selected items.",
                                                      "Selected",
                                                      string.Join(", ", this.mObjects.Select(o => o.Name)));
                items.Add(report);

                // A combined wrapper over all the selected results supplies the shared rows; the
                // false flag is passed as shown.
                var allBrowsable = new UIReinforcementResult(this.mObjects, false);
                items.AddRange(allBrowsable.BrowsableProperties().Where(prop => prop.ID != nameof(UIReinforcementResult.Name)));
            }
            return items;
        }
    }
}
