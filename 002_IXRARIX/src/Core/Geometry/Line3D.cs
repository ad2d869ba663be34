using System;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// A segment from StartPoint to EndPoint. The line keeps its own copies of the points it is
    /// built from.
    /// </summary>
    public class Line3D : ILine3D
    {
        private readonly Point3D mStart;
        private readonly Point3D mEnd;

        public Line3D(IPoint3D start, IPoint3D end)
        {
            mStart = new Point3D(start);
            mEnd = new Point3D(end);
        }

        /// <summary>
        /// A segment in the XY plane.
        /// </summary>
        public Line3D(double x1, double y1, double x2, double y2)
            : this(new Point3D(x1, y1), new Point3D(x2, y2))
        {
        }

        public Line3D(double x1, double y1, double z1, double x2, double y2, double z2)
            : this(new Point3D(x1, y1, z1), new Point3D(x2, y2, z2))
        {
        }

        public Point3D StartPoint => mStart;
        public Point3D EndPoint => mEnd;
        IPoint3D ILine3D.StartPoint => mStart;
        IPoint3D ILine3D.EndPoint => mEnd;

        public double Length => mStart.DistanceTo(mEnd);

        /// <summary>
        /// X component of the run from start to end.
        /// </summary>
        public double X => mEnd.X - mStart.X;

        /// <summary>
        /// Y component of the run from start to end.
        /// </summary>
        public double Y => mEnd.Y - mStart.Y;

        public Point3D PointAtRatio(double ratio)
        {
            return new Point3D(mStart.X + ratio * X, mStart.Y + ratio * Y, mStart.Z + ratio * (mEnd.Z - mStart.Z));
        }

        /// <summary>
        /// Where the projection of pt falls along the line: 0 at the start, 1 at the end. With
        /// bounded set the ratio is clamped to [0, 1]. A zero-length line gives 0.
        /// </summary>
        public double RatioFromStart(IPoint3D pt, bool bounded)
        {
            Vector3D d = new Vector3D(mEnd, mStart, false);
            Vector3D w = new Vector3D(pt, mStart, false);
            double lengthSquared = d.X * d.X + d.Y * d.Y + d.Z * d.Z;
            if (DoubleUtility.IsZero(lengthSquared))
            {
                return 0.0;
            }
            double ratio = (w.X * d.X + w.Y * d.Y + w.Z * d.Z) / lengthSquared;
            return bounded ? DoubleUtility.Bound(ratio, 0.0, 1.0) : ratio;
        }

        /// <summary>
        /// A copy moved distance along direction (only its direction counts, not its length).
        /// </summary>
        public Line3D WithOffset(double distance, IVector3D direction)
        {
            Vector3D unit = new Vector3D(direction.X, direction.Y, direction.Z, true);
            Point3D start = new Point3D(mStart);
            Point3D end = new Point3D(mEnd);
            start.MoveBy(unit.X * distance, unit.Y * distance, unit.Z * distance);
            end.MoveBy(unit.X * distance, unit.Y * distance, unit.Z * distance);
            return new Line3D(start, end);
        }

        /// <summary>
        /// The point where the two segments meet, ends included, or null when they do not meet.
        /// Parallel segments give null, even when they overlap.
        /// </summary>
        public Point3D SegmentIntersection(Line3D other)
        {
            double s, t;
            if (!ClosestApproach(other, out s, out t))
            {
                return null;
            }
            Point3D p = PointAtRatio(s);
            Point3D q = other.PointAtRatio(t);
            // Rounding grows with the size of the coordinates, so the tolerance is scaled by them.
            // It is a distance: a ratio tolerance would let a very long segment (a ray) reach far
            // past its ends.
            double tol = DoubleUtility.Tolerance * Math.Max(1.0, Math.Max(Math.Abs(p.X), Math.Max(Math.Abs(p.Y), Math.Abs(p.Z))));
            if (!WithinEnds(s, Length, tol) || !WithinEnds(t, other.Length, tol))
            {
                return null;
            }
            return p.DistanceTo(q) <= tol ? p : null;
        }

        private static bool WithinEnds(double ratio, double length, double tol)
        {
            return Math.Max(-ratio, ratio - 1.0) * length <= tol;
        }

        /// <summary>
        /// Overlap when the segments are collinear and share a piece longer than the tolerance,
        /// Intersect when they share a single point, Apart otherwise.
        /// </summary>
        public SegmentRelation SegmentCompare(Line3D other)
        {
            if (this.IsParallel(other))
            {
                // Collinear when the other segment's start lies on this (infinite) line.
                Point3D foot = PointAtRatio(RatioFromStart(other.StartPoint, false));
                if (!DoubleUtility.IsZero(foot.DistanceTo(other.StartPoint)))
                {
                    return SegmentRelation.Apart;
                }
                double t0 = RatioFromStart(other.StartPoint, false);
                double t1 = RatioFromStart(other.EndPoint, false);
                double shared = (Math.Min(1.0, Math.Max(t0, t1)) - Math.Max(0.0, Math.Min(t0, t1))) * Length;
                if (shared > DoubleUtility.Tolerance)
                {
                    return SegmentRelation.Overlap;
                }
                return shared < -DoubleUtility.Tolerance ? SegmentRelation.Apart : SegmentRelation.Intersect;
            }
            return SegmentIntersection(other) != null ? SegmentRelation.Intersect : SegmentRelation.Apart;
        }

        /// <summary>
        /// Ratios s along this line and t along other of the closest points of the two infinite
        /// lines; false for parallel or zero-length lines.
        /// </summary>
        private bool ClosestApproach(Line3D other, out double s, out double t)
        {
            s = t = 0.0;
            Vector3D d1 = new Vector3D(mEnd, mStart, false);
            Vector3D d2 = new Vector3D(other.mEnd, other.mStart, false);
            Vector3D r = new Vector3D(mStart, other.mStart, false);
            double a = Dot(d1, d1);
            double b = Dot(d1, d2);
            double c = Dot(d2, d2);
            double d = Dot(d1, r);
            double e = Dot(d2, r);
            double denom = a * c - b * b;
            // denom / (a c) is the squared sine of the angle between the lines.
            if (DoubleUtility.IsZero(a) || DoubleUtility.IsZero(c) || DoubleUtility.IsZero(denom / (a * c)))
            {
                return false;
            }
            s = (b * e - c * d) / denom;
            t = (a * e - b * d) / denom;
            return true;
        }

        private static double Dot(Vector3D u, Vector3D v)
        {
            return u.X * v.X + u.Y * v.Y + u.Z * v.Z;
        }
    }
}
