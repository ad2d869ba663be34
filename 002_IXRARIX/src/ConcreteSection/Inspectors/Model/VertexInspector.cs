/*
 * Shows the open project's selected vertices as UIVertex wrappers and sends template edits back to
 * the project as vertex modifications. The property list always includes a coordinate-system row.
 * When exactly two vertices are selected, it also includes a read-only row with the distance
 * between them, which is recomputed on refresh.
 */
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Data;
using IXRARIX.Core.Interfaces;
using IXRARIX.ConcreteSection.Data.Structure;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Inspectors.Model
{
    using global::Inspectors;

    public class VertexInspector : BaseInspector<UIVertex>
    {
        private readonly IXRARIX.Data.ReadOnlyPropertyInfo mVertexDistance;
        /// <summary>
        /// Coordinate-system row added to every property list that InspectorItems builds.
        /// </summary>
        private readonly CoordinateProperty mSystem;

        /// <summary>
        /// Returns null when no project is open or no vertex is selected.
        /// </summary>
        public static VertexInspector TryConstruct()
        {
            var verts = GetUIVerts();
            return verts.Any() ? new VertexInspector(verts) : null;
        }

        private static IEnumerable<UIVertex> GetUIVerts()
        {
            // ToList fixes the wrapper set so Any() and the base constructor see the same objects.
            return Controller.IsProjectOpen
                ? Controller.Project.Vertices
                    .Where(d => d.IsSelected)
                    .Select(d => new UIVertex(d))
                    .ToList()
                : Enumerable.Empty<UIVertex>();
        }

        public VertexInspector(IEnumerable<UIVertex> uiVerts)
            : base(uiVerts)
        {
            this.mVertexDistance = new IXRARIX.Data.ReadOnlyPropertyInfo(
                                "VertexDistance",
                                "Distance",
                                "Distance between the selected vertices",
                                "Location",
                                "error");
            this.mSystem = new CoordinateProperty();
        }

        protected override IEnumerable<UIVertex> GetUIObjects()
        {
            return GetUIVerts();
        }

        public override void OnObjectsModified()
        {
            // Only wrappers whose Template is set produce a pair; the rest yield null from
            // GetPair.
            var modified = InspectorUtilites.CollectModifiedObjects(this.mObjects, this.GetPair);
            if (modified.Count > 0)
            {
                Controller.ModifyVertices(modified);
            }
            // Clearing after the controller call stops applied templates from being resubmitted on
            // the next edit.
            this.mObjects.ForEach(o => o.ClearTemplates());
            base.OnObjectsModified();
        }

        private ModificationPair<Vertex> GetPair(UIVertex vert)
        {
            return vert != null && vert.Template != null
                    ? new ModificationPair<Vertex>(vert.WrappedVertex, vert.Template)
                    : null;
        }

        protected override List<IXRARIX.Data.IXRARIXPropertyInfo> InspectorItems()
        {
            var items = base.InspectorItems();
            // Add the next level down items.
            if (this.CalcDistance())
            {
                items.Add(this.mVertexDistance);
            }

            if (items.Count > 0)
            {
                // Places the coordinate row second, after the first base item. Insert(1) on an
                // empty list would throw ArgumentOutOfRangeException, hence the Add branch.
                items.Insert(1, this.mSystem);
            }
            else
            {
                items.Add(this.mSystem);
            }

            return items;
        }

        protected override void RefreshInspectorLevelItems()
        {
            // The return value is ignored here; with any count other than two, the distance value
            // is left unchanged.
            this.CalcDistance();
            base.RefreshInspectorLevelItems();
        }

        private bool CalcDistance()
        {
            // Exactly two vertices. One vertex, or three or more, have no single distance to show.
            if (this.mObjects.Count == 2)
            {
                var vertOne = this.mObjects[0].WrappedVertex;
                var vertTwo = this.mObjects[1].WrappedVertex;
                var distance = IXRARIX.Core.Units.Unit.show(IXRARIX.Core.Units.ETUnit.LENGTH_SMALL_UNIT,
                                                         vertOne.DistanceTo(vertTwo),
                                                         IXRARIX.Core.Units.ETUnitFormat.NICE_UNIT,
                                                         -1,
                                                         IXRARIX.Core.Units.ETShowUnit.SHOW_UNIT);
                this.mVertexDistance.UpdateValue(distance);
                return true;
            }
            return false;
        }
    }
}
