using System.Collections.Generic;
using System.Linq;
using System.Windows.Media.Media3D;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Conversions between the program's geometry and that of the 3D views.
    /// </summary>
    public static class GeometryUtility
    {
        public static Point3D ToMediaPoint3D(this IPoint3D point)
        {
            return new Point3D(point.X, point.Y, point.Z);
        }

        public static Core.Geometry.Point3D ToIXRARIXPoint3D(this Point3D point)
        {
            return new Core.Geometry.Point3D(point.X, point.Y, point.Z);
        }

        public static Vector3D ToMediaVector3D(this Core.Geometry.Vector3D vector)
        {
            return new Vector3D(vector.X, vector.Y, vector.Z);
        }

        /// <summary>
        /// The point nearest to, or the first of the nearest; null for none.
        /// </summary>
        public static T Closest<T>(this IEnumerable<T> points, IPoint3D to) where T : IPoint3D
        {
            return points.OrderBy(p => p.DistanceSquaredTo(to)).FirstOrDefault();
        }
    }
}
