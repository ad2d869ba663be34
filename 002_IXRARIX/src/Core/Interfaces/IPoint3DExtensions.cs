using System;
using System.Collections.Generic;
using System.Linq;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Interfaces
{
    public static class IPoint3DExtensions
    {
        /// <summary>
        /// The coordinate along the given axis.
        /// </summary>
        public static double XYZ(this IPoint3D pt, Cartesian axis)
        {
            switch (axis)
            {
                case Cartesian.X: return pt.X;
                case Cartesian.Y: return pt.Y;
                case Cartesian.Z: return pt.Z;
                default: throw new ArgumentOutOfRangeException(nameof(axis));
            }
        }

        public static double DistanceSquaredTo(this IPoint3D pt, IPoint3D other)
        {
            double dx = other.X - pt.X;
            double dy = other.Y - pt.Y;
            double dz = other.Z - pt.Z;
            return dx * dx + dy * dy + dz * dz;
        }

        public static double DistanceTo(this IPoint3D pt, IPoint3D other)
        {
            return Math.Sqrt(pt.DistanceSquaredTo(other));
        }

        /// <summary>
        /// Within the given distance of the other point.
        /// </summary>
        public static bool IsClose(this IPoint3D pt, IPoint3D other, double tolerance)
        {
            return pt.DistanceSquaredTo(other) <= tolerance * tolerance;
        }

        /// <summary>
        /// The first point within the given distance of a location, or null.
        /// </summary>
        public static T FirstAt<T>(this IEnumerable<T> points, IPoint3D location, double tolerance) where T : class, IPoint3D
        {
            return points.FirstOrDefault(p => p.IsClose(location, tolerance));
        }

        /// <summary>
        /// Each coordinate equal within DoubleUtility's tolerance.
        /// </summary>
        public static bool IsSameLocation(this IPoint3D pt, IPoint3D other)
        {
            return DoubleUtility.Equals(pt.X, other.X) && DoubleUtility.Equals(pt.Y, other.Y) && DoubleUtility.Equals(pt.Z, other.Z);
        }

        /// <summary>
        /// X and Y in the current small length unit, as "(3 in, 4.5 in)".
        /// </summary>
        public static string PrintXY(this IPoint3D pt)
        {
            return "(" + Unit.ShowWithUnit(pt.X, ETUnit.LENGTH_SMALL_UNIT) + ", " + Unit.ShowWithUnit(pt.Y, ETUnit.LENGTH_SMALL_UNIT) + ")";
        }

        /// <summary>
        /// A point is undefined when any coordinate is not a number.
        /// </summary>
        public static bool IsUndefined(this IPoint3D pt)
        {
            return double.IsNaN(pt.X) || double.IsNaN(pt.Y) || double.IsNaN(pt.Z);
        }

        /// <summary>
        /// A copy of the location that later changes to pt do not reach.
        /// </summary>
        public static IPoint3D ToImmutable(this IPoint3D pt)
        {
            return new Point3D(pt);
        }

        /// <summary>
        /// A new point: pt turned by angle (radians, counter-clockwise looking down the axis) about
        /// the line through center along axis.
        /// </summary>
        public static Point3D WithRotateAbout(this IPoint3D pt, IPoint3D center, double angle, IVector3D axis)
        {
            Vector3D k = new Vector3D(axis.X, axis.Y, axis.Z, true);
            Vector3D v = new Vector3D(pt, center, false);
            double cos = Math.Cos(angle);
            double sin = Math.Sin(angle);
            Vector3D kxv = k.Cross(v);
            double kv = k.X * v.X + k.Y * v.Y + k.Z * v.Z;

            // Rodrigues' rotation formula: v cos + (k x v) sin + k (k . v)(1 - cos).
            return new Point3D(
                center.X + v.X * cos + kxv.X * sin + k.X * kv * (1.0 - cos),
                center.Y + v.Y * cos + kxv.Y * sin + k.Y * kv * (1.0 - cos),
                center.Z + v.Z * cos + kxv.Z * sin + k.Z * kv * (1.0 - cos));
        }

        /// <summary>
        /// A new point: pt moved distance along direction (only its direction counts, not its length).
        /// </summary>
        public static Point3D WithOffset(this IPoint3D pt, double distance, IVector3D direction)
        {
            Vector3D unit = new Vector3D(direction.X, direction.Y, direction.Z, true);
            return new Point3D(pt.X + unit.X * distance, pt.Y + unit.Y * distance, pt.Z + unit.Z * distance);
        }

        /// <summary>
        /// Keeps the first of every group of points that lie within tolerance of each other, in the
        /// original order.
        /// </summary>
        public static IEnumerable<T> DistinctByLocation<T>(this IEnumerable<T> points, double tolerance) where T : IPoint3D
        {
            var kept = new List<T>();
            double toleranceSquared = tolerance * tolerance;
            foreach (T pt in points)
            {
                if (!kept.Any(k => k.DistanceSquaredTo(pt) <= toleranceSquared))
                {
                    kept.Add(pt);
                }
            }
            return kept;
        }
    }
}
