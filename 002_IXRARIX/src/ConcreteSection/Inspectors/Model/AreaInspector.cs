/*
 * Shows the open project's selected areas in an inspector and writes edits made there back to the
 * project through the controller. Edits arrive as templates on the UIArea wrappers.
 * OnObjectsModified first looks for whole-area templates. Only when there are none does it fall
 * back to each wrapper's center-vertex or mesh-settings template. Afterwards the templates are
 * cleared and the selection is reset, by ID, to the areas that were touched. With two or more
 * areas selected, a read-only total net area row is listed and recomputed on every refresh.
 */
using System.Collections.Generic;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Structure;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.Data;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Inspectors.Model
{
    using global::Inspectors;

    public class AreaInspector : BaseInspector<UIArea>
    {
        /// <summary>
        /// Summary row that lists only for two or more areas, though SetTotalArea keeps its value
        /// current whatever the count.
        /// </summary>
        private readonly IXRARIX.Data.ReadOnlyPropertyInfo mTotalArea;

        /// <summary>
        /// Returns null when no project is open or no area is selected, so callers must null-check.
        /// </summary>
        public static AreaInspector TryConstruct()
        {
            var areas = GetUIAreas();
            return areas.Any() ? new AreaInspector(areas) : null;
        }

        private static IEnumerable<UIArea> GetUIAreas()
        {
            // ToList materialises the wrappers once, so Any() in TryConstruct and the base
            // constructor see the same UIArea objects instead of rerunning Select and creating new
            // ones.
            return Controller.IsProjectOpen
                ? Controller.Project.Areas
                    .Where(d => d.IsSelected)
                    .Select(d => new UIArea(d))
                    .ToList()
                : Enumerable.Empty<UIArea>();
        }

        public AreaInspector(IEnumerable<UIArea> uiAreas)
            : base(uiAreas)
        {
            // The final argument is the text shown until SetTotalArea calls UpdateValue.
            this.mTotalArea = new IXRARIX.Data.ReadOnlyPropertyInfo(
                                "TotalArea",
                                "Total Net Area",
                                "Cumulative net-area of all the selected area elements",
                                "Information",
                                "error");
        }

        /// <summary>
        /// Re-queries the current selection each time the base asks, so the wrappers reflect
        /// selection changes.
        /// </summary>
        protected override IEnumerable<UIArea> GetUIObjects()
        {
            return GetUIAreas();
        }

        public override void OnObjectsModified()
        {
            // IDs of every area touched, used at the end to restore the selection.
            var areaIDs = new List<int>();
            // GetPair yields null for wrappers that have no whole-area template.
            var modified = InspectorUtilites.CollectModifiedObjects(this.mObjects, this.GetPair);
            if (modified.Count > 0)
            {
                // Whole-area edits take precedence, so center and mesh templates are not looked at
                // in this branch.
                Controller.ModifyAreas(modified);
                foreach (var pair in modified)
                {
                    areaIDs.Add(pair.Original.ID);
                }
            }
            else
            {
                // You may have edited a non-editable property related to the Vertex (think coordinates).
                var verticesModified = new ModificationSet<Vertex>();
                // Each wrapper contributes at most one change, and a center-vertex template wins
                // over a mesh-settings template.
                var areasModified = new ModificationSet<Area>();
                foreach (var area in this.mObjects)
                {
                    if (area.TemplateCenter != null)
                    {
                        // Pairs the area's current center with its edited copy, so the vertex
                        // itself changes rather than the area.
                        verticesModified.Add(new ModificationPair<Vertex>(area.WrappedArea.Center, area.TemplateCenter));
                    }
                    else if (area.MeshSettings.Template != null)
                    {
                        var newSettings = area.MeshSettings.Template;
                        var oldArea = area.WrappedArea;
                        // Copies the existing area and swaps in only the new mesh settings. The
                        // original stays in the pair as the "before" state.
                        var newArea = new Area(oldArea) { Mesh = newSettings };
                        areasModified.Add(new ModificationPair<Area>(oldArea, newArea));
                    }
                    // Every inspected area's ID is recorded even when it had no template, so the
                    // whole inspected set stays selected.
                    areaIDs.Add(area.WrappedArea.ID);
                }

                // Only calls the controller when there is something to change.
                if (verticesModified.Any())
                {
                    Controller.ModifyVertices(verticesModified);
                }

                if (areasModified.Any())
                {
                    Controller.ModifyAreas(areasModified);
                    foreach (var area in areasModified)
                    {
                        // These IDs were already added above, so duplicates appear; Contains below
                        // is unaffected by them.
                        areaIDs.Add(area.Original.ID);
                    }
                }
            }
            // Clears the templates after they are applied, so the next edit starts from an empty
            // state and does not resubmit old changes.
            this.mObjects.ForEach(o => o.ClearTemplates());
            // Looks areas up by ID in the project's current list instead of reusing the wrapped
            // objects, which are the "original" sides of the modification pairs.
            Controller.ChangeSelection(Controller.Project.Areas.Where(a => areaIDs.Contains(a.ID)).ToList());
            base.OnObjectsModified();
        }

        /// <summary>
        /// Null when there is no wrapper or it has no Area template, meaning "no change".
        /// </summary>
        private ModificationPair<Area> GetPair(UIArea area)
        {
            return area != null && area.Template != null
                    ? new ModificationPair<Area>(area.WrappedArea, area.Template)
                    : null;
        }

        protected override List<IXRARIX.Data.IXRARIXPropertyInfo> InspectorItems()
        {
            var items = base.InspectorItems();
            // Add the next level down items.
            if (this.mObjects.Count > 1)
            {
                // For example, three areas with net areas 2, 3 and 5 give a total of 10, formatted
                // in the small area unit.
                this.SetTotalArea();
                items.Add(this.mTotalArea);
            }
            return items;
        }

        protected override void RefreshInspectorLevelItems()
        {
            // Recomputes even for a single area, when the row isn't listed, so the value is
            // correct if it is listed later.
            this.SetTotalArea();
            base.RefreshInspectorLevelItems();
        }

        private void SetTotalArea()
        {
            // Starts at 0, so an empty selection formats a zero total.
            double area = 0;
            foreach (var a in this.mObjects)
            {
                area += a.WrappedArea.NetArea;
            }
            var areaValue = IXRARIX.Core.Units.Unit.show(IXRARIX.Core.Units.ETUnit.AREA_SMALL_UNIT,
                                                      area,
                                                      IXRARIX.Core.Units.ETUnitFormat.NICE_UNIT,
                                                      -1,
                                                      IXRARIX.Core.Units.ETShowUnit.SHOW_UNIT);
            this.mTotalArea.UpdateValue(areaValue);
        }
    }
}
