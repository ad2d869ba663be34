using System;
using System.Collections.Generic;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Interfaces
{
    public static class ILine3DExtensions
    {
        public static Point3D MidPoint(this ILine3D line)
        {
            return PointAt(line, 0.5);
        }

        /// <summary>
        /// The points that split the line into the given number of equal parts. With includeEnds
        /// there are divisions + 1 points from start to end; without, the divisions - 1 inner points.
        /// </summary>
        public static IEnumerable<Point3D> DivisionPoints(this ILine3D line, int divisions, bool includeEnds)
        {
            var points = new List<Point3D>();
            int first = includeEnds ? 0 : 1;
            int last = includeEnds ? divisions : divisions - 1;
            for (int i = first; i <= last; i++)
            {
                points.Add(PointAt(line, (double)i / divisions));
            }
            return points;
        }

        /// <summary>
        /// Parallel (or anti-parallel) directions within DoubleUtility's tolerance on the sine of
        /// the angle between them.
        /// </summary>
        public static bool IsParallel(this ILine3D line, ILine3D other)
        {
            Vector3D a = new Vector3D(line.EndPoint, line.StartPoint, true);
            Vector3D b = new Vector3D(other.EndPoint, other.StartPoint, true);
            return DoubleUtility.IsZero(a.Cross(b).Length);
        }

        /// <summary>
        /// Distance from pt to the nearest point of the segment, end points included.
        /// </summary>
        public static double ShortestDistanceToSegment(this ILine3D line, IPoint3D pt)
        {
            Vector3D d = new Vector3D(line.EndPoint, line.StartPoint, false);
            Vector3D w = new Vector3D(pt, line.StartPoint, false);
            double lengthSquared = d.X * d.X + d.Y * d.Y + d.Z * d.Z;
            double t = DoubleUtility.IsZero(lengthSquared) ? 0.0 : DoubleUtility.Bound((w.X * d.X + w.Y * d.Y + w.Z * d.Z) / lengthSquared, 0.0, 1.0);
            return pt.DistanceTo(PointAt(line, t));
        }

        private static Point3D PointAt(ILine3D line, double ratio)
        {
            IPoint3D s = line.StartPoint;
            IPoint3D e = line.EndPoint;
            return new Point3D(s.X + ratio * (e.X - s.X), s.Y + ratio * (e.Y - s.Y), s.Z + ratio * (e.Z - s.Z));
        }
    }
}
