using System;
using System.Collections.Generic;
using System.Linq;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// A closed outline through its corners in order. The polygon keeps its own Point3D copies of
    /// the corners, and CornerPoints hands out those copies. Section outlines lie in the XY plane:
    /// area, centroid, containment and crossings are taken in plan.
    /// </summary>
    public class Polygon3D : IPolygon3D
    {
        private readonly List<Point3D> mCorners;

        public Polygon3D()
        {
            mCorners = new List<Point3D>();
        }

        public Polygon3D(IEnumerable<IPoint3D> corners)
        {
            mCorners = corners.Select(pt => new Point3D(pt)).ToList();
        }

        public Polygon3D(params IPoint3D[] corners)
            : this((IEnumerable<IPoint3D>)corners)
        {
        }

        /// <summary>
        /// A regular polygon of count corners on a circle of the given radius about center,
        /// counter-clockwise, with the first corner on the +X side of the centre.
        /// </summary>
        public Polygon3D(double radius, int count, IPoint3D center)
            : this()
        {
            for (int i = 0; i < count; i++)
            {
                double angle = 2.0 * Math.PI * i / count;
                mCorners.Add(new Point3D(center.X + radius * Math.Cos(angle), center.Y + radius * Math.Sin(angle), center.Z));
            }
        }

        /// <summary>
        /// A polygon of the given corners, or null when they do not enclose an area (fewer than
        /// three corners, or all on one line).
        /// </summary>
        public static Polygon3D TryConstructPolygon3D(IEnumerable<IPoint3D> corners)
        {
            var polygon = new Polygon3D(corners);
            if (polygon.CornerCount < 3 || DoubleUtility.IsZero(polygon.Area))
            {
                return null;
            }
            return polygon;
        }

        #region Corners

        public IReadOnlyList<IPoint3D> CornerPoints => mCorners;

        public int CornerCount => mCorners.Count;

        /// <summary>
        /// Null for an index outside the corners.
        /// </summary>
        public IPoint3D Corner(int index)
        {
            return index >= 0 && index < mCorners.Count ? mCorners[index] : null;
        }

        /// <summary>
        /// Appends a corner. When it is the last one and repeats the first (a closing point), it is
        /// dropped, since the outline closes by itself.
        /// </summary>
        public void AddCorner(IPoint3D pt, bool isLastCorner)
        {
            if (isLastCorner && mCorners.Count > 0 && mCorners[0].IsSameLocation(pt))
            {
                return;
            }
            mCorners.Add(new Point3D(pt));
        }

        public void ReverseCorners()
        {
            mCorners.Reverse();
        }

        /// <summary>
        /// Moves the whole outline so its centroid lands on pt.
        /// </summary>
        public void MoveCentroidTo(IPoint3D pt)
        {
            IPoint3D centroid = Centroid;
            foreach (Point3D corner in mCorners)
            {
                corner.MoveBy(pt.X - centroid.X, pt.Y - centroid.Y, pt.Z - centroid.Z);
            }
        }

        public IPolygon3D Shrink(double fraction)
        {
            IPoint3D c = Centroid;
            double keep = 1.0 - fraction;
            return new Polygon3D(mCorners.Select(p => new Point3D(c.X + keep * (p.X - c.X), c.Y + keep * (p.Y - c.Y), c.Z + keep * (p.Z - c.Z))));
        }

        public Box3D GetBounds()
        {
            if (mCorners.Count == 0)
            {
                return new Box3D();
            }
            return new Box3D(new Point3D(mCorners.Min(p => p.X), mCorners.Min(p => p.Y), mCorners.Min(p => p.Z)),
                             new Point3D(mCorners.Max(p => p.X), mCorners.Max(p => p.Y), mCorners.Max(p => p.Z)));
        }

        #endregion

        #region Sides

        public IEnumerable<ILine3D> Sides => SideLines;

        public double LongestSide => SideLines.Select(s => s.Length).DefaultIfEmpty(0.0).Max();

        private IEnumerable<Line3D> SideLines
        {
            get
            {
                for (int i = 0; i < mCorners.Count; i++)
                {
                    yield return new Line3D(mCorners[i], mCorners[(i + 1) % mCorners.Count]);
                }
            }
        }

        #endregion

        #region Area and centroid

        /// <summary>
        /// Shoelace area in plan: positive when the corners run counter-clockwise.
        /// </summary>
        private double SignedArea
        {
            get
            {
                double sum = 0.0;
                for (int i = 0; i < mCorners.Count; i++)
                {
                    Point3D p = mCorners[i];
                    Point3D q = mCorners[(i + 1) % mCorners.Count];
                    sum += p.X * q.Y - q.X * p.Y;
                }
                return 0.5 * sum;
            }
        }

        public double Area => Math.Abs(SignedArea);

        public bool HasClockwiseOrdering => SignedArea < 0.0;

        /// <summary>
        /// The area centroid. An outline without area gives the mean of its corners; Z is the
        /// mean corner Z.
        /// </summary>
        public IPoint3D Centroid
        {
            get
            {
                if (mCorners.Count == 0)
                {
                    return null;
                }
                double z = mCorners.Average(p => p.Z);
                double area = SignedArea;
                if (DoubleUtility.IsZero(area))
                {
                    return new Point3D(mCorners.Average(p => p.X), mCorners.Average(p => p.Y), z);
                }
                double sx = 0.0;
                double sy = 0.0;
                for (int i = 0; i < mCorners.Count; i++)
                {
                    Point3D p = mCorners[i];
                    Point3D q = mCorners[(i + 1) % mCorners.Count];
                    double cross = p.X * q.Y - q.X * p.Y;
                    sx += (p.X + q.X) * cross;
                    sy += (p.Y + q.Y) * cross;
                }
                return new Point3D(sx / (6.0 * area), sy / (6.0 * area), z);
            }
        }

        #endregion

        #region Containment and crossings

        public bool IsPointInArea(IPoint3D pt, bool includeOnBoundary, double tolerance, out HitDetails details)
        {
            details = new HitDetails();
            if (OnBoundary(pt, tolerance, details))
            {
                return includeOnBoundary;
            }

            // Even-odd rule: a ray from pt toward +X crosses the outline an odd number of times
            // when pt is inside. Each side counts for the half-open range of Y it spans, so a ray
            // through a corner is counted once.
            bool inside = false;
            for (int i = 0, j = mCorners.Count - 1; i < mCorners.Count; j = i++)
            {
                Point3D a = mCorners[i];
                Point3D b = mCorners[j];
                if ((a.Y > pt.Y) != (b.Y > pt.Y))
                {
                    double x = a.X + (pt.Y - a.Y) * (b.X - a.X) / (b.Y - a.Y);
                    if (x > pt.X)
                    {
                        inside = !inside;
                    }
                }
            }
            return inside;
        }

        public bool IsPointOnBoundary(IPoint3D pt, HitDetails details = null)
        {
            return OnBoundary(pt, DoubleUtility.Tolerance, details ?? new HitDetails());
        }

        public bool IsPolygonContained(IPolygon3D other, bool includeOnBoundary)
        {
            HitDetails details;
            foreach (ILine3D side in other.Sides)
            {
                // A side may leave and re-enter a concave outline between two inside corners, so
                // its midpoint is tested as well, and no side may cross this outline's sides
                // between their ends.
                if (!IsPointInArea(side.StartPoint, includeOnBoundary, DoubleUtility.Tolerance, out details) ||
                    !IsPointInArea(side.MidPoint(), includeOnBoundary, DoubleUtility.Tolerance, out details))
                {
                    return false;
                }
                var line = new Line3D(side.StartPoint, side.EndPoint);
                foreach (Line3D mine in SideLines)
                {
                    Point3D crossing = line.SegmentIntersection(mine);
                    if (crossing != null && !IsEnd(crossing, line) && !IsEnd(crossing, mine))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        public List<Point3D> GetAllBoundaryCrossings(ILine3D line, bool includeEnds)
        {
            var segment = new Line3D(line.StartPoint, line.EndPoint);
            var crossings = new List<Point3D>();
            foreach (Line3D side in SideLines)
            {
                Point3D crossing = segment.SegmentIntersection(side);
                // A crossing through a corner is found on both sides that meet there; it is kept
                // once.
                if (crossing != null && (includeEnds || !IsEnd(crossing, segment)) && !crossings.Any(c => c.IsSameLocation(crossing)))
                {
                    crossings.Add(crossing);
                }
            }
            return crossings.OrderBy(c => c.DistanceSquaredTo(segment.StartPoint)).ToList();
        }

        private bool OnBoundary(IPoint3D pt, double tolerance, HitDetails details)
        {
            int index = 0;
            foreach (Line3D side in SideLines)
            {
                if (side.ShortestDistanceToSegment(pt) <= tolerance)
                {
                    details.SideIndex = index;
                    return true;
                }
                index++;
            }
            details.SideIndex = -1;
            return false;
        }

        private static bool IsEnd(IPoint3D pt, Line3D line)
        {
            return pt.IsSameLocation(line.StartPoint) || pt.IsSameLocation(line.EndPoint);
        }

        #endregion
    }
}
