using System;
using System.Collections.Generic;
using System.Linq;
using Clipper2Lib;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    /// <summary>
    /// Merges the selected solid boundaries into one: the first of them takes the outline of their
    /// union, the others go, and every gap the union encloses becomes a hole.
    /// </summary>
    public static class Merger
    {
        public static void Merge(IEnumerable<Vertex> vertices, IEnumerable<Area> areas, double tolerance,
            Func<IPoint3D, Change, Vertex> findOrCreateVertex, Func<IPolygon3D, Change, bool> addHole, Change change)
        {
            var selected = areas.Where(a => a.IsSelected && !a.IsHole).ToList();
            if (selected.Count < 2)
            {
                change.ErrorMsg = "Select at least two boundaries to merge.";
                return;
            }

            // Coordinates are rounded to the decimals of the nodal tolerance (0.01 gives 2).
            int precision = (int)Math.Max(0, Math.Min(8, Math.Ceiling(-Math.Log10(Math.Max(tolerance, 1e-8)))));
            var outlines = new PathsD(selected.Select(a => new PathD(a.OutsideBoundary.CornerPoints.Select(p => new PointD(p.X, p.Y)))));
            var union = Clipper.Union(outlines, new PathsD(), FillRule.NonZero, precision);

            var outers = union.Where(Clipper.IsPositive).ToList();
            if (outers.Count != 1)
            {
                change.ErrorMsg = "The selected boundaries do not overlap or touch, so they can't be merged.";
                return;
            }

            var outline = Corners(outers[0], tolerance).Select(p => findOrCreateVertex(p, change)).ToList();
            var kept = selected[0];
            kept.PrivateProjectAssignment(new Area(kept.Name, outline, kept));
            change.Modify(kept);
            foreach (var other in selected.Skip(1))
                change.Remove(other);

            foreach (var hole in union.Where(p => !Clipper.IsPositive(p)))
                addHole(new Polygon3D(Corners(hole, tolerance)), change);
        }

        /// <summary>
        /// The path's points without those closer than tolerance to the one before.
        /// </summary>
        private static List<IPoint3D> Corners(PathD path, double tolerance)
        {
            var corners = new List<IPoint3D>();
            foreach (var p in path)
            {
                var pt = new Point3D(p.x, p.y);
                if (corners.Count == 0 || corners[corners.Count - 1].DistanceTo(pt) > tolerance)
                    corners.Add(pt);
            }
            if (corners.Count > 1 && corners[0].DistanceTo(corners[corners.Count - 1]) <= tolerance)
                corners.RemoveAt(corners.Count - 1);
            return corners;
        }
    }
}
