using System.Collections.Generic;

using IXRARIX.Core.Geometry;

namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// A closed outline given by its corners in order; the last corner joins the first. Section
    /// outlines lie in the XY plane, and areas, containment and crossings are taken in plan.
    /// </summary>
    public interface IPolygon3D
    {
        IReadOnlyList<IPoint3D> CornerPoints { get; }
        int CornerCount { get; }
        IPoint3D Corner(int index);

        /// <summary>
        /// Side i runs from corner i to corner i + 1; the last side closes the outline.
        /// </summary>
        IEnumerable<ILine3D> Sides { get; }
        double LongestSide { get; }

        /// <summary>
        /// Enclosed area, positive for either corner order.
        /// </summary>
        double Area { get; }
        IPoint3D Centroid { get; }
        bool HasClockwiseOrdering { get; }
        Box3D GetBounds();

        /// <summary>
        /// True when pt lies inside, or on the boundary within tolerance when includeOnBoundary is
        /// set. details tells which side a boundary point lies on.
        /// </summary>
        bool IsPointInArea(IPoint3D pt, bool includeOnBoundary, double tolerance, out HitDetails details);
        bool IsPointOnBoundary(IPoint3D pt, HitDetails details = null);

        /// <summary>
        /// True when every corner of other lies inside this outline (or on it, when
        /// includeOnBoundary is set) and no side of other crosses a side of this one.
        /// </summary>
        bool IsPolygonContained(IPolygon3D other, bool includeOnBoundary);

        /// <summary>
        /// The points where line crosses the sides of this outline, in order from the line's start.
        /// Crossings at the line's own end points count only when includeEnds is set.
        /// </summary>
        List<Point3D> GetAllBoundaryCrossings(ILine3D line, bool includeEnds);

        /// <summary>
        /// A copy pulled toward the centroid: every corner moves the given fraction of its
        /// distance to the centroid.
        /// </summary>
        IPolygon3D Shrink(double fraction);
    }
}
