using System.Diagnostics;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// The plane of points p with Normal · p = D; Normal has unit length.
    /// </summary>
    public class Plane3D
    {
        private readonly Vector3D mNormal;
        private readonly double mD;

        /// <summary>
        /// The plane through three points; the normal follows the right-hand rule from p1 to p2
        /// to p3. Points on one line give a zero normal.
        /// </summary>
        public Plane3D(IPoint3D p1, IPoint3D p2, IPoint3D p3)
        {
            mNormal = new Vector3D(p2, p1, false).Cross(new Vector3D(p3, p1, false)).Normalize();
            mD = Dot(mNormal, p1);
        }

        /// <summary>
        /// The plane through point with the given normal. inPlane is a direction lying in the plane
        /// (its first axis); it must be perpendicular to the normal.
        /// </summary>
        public Plane3D(IVector3D normal, IVector3D inPlane, IPoint3D point)
        {
            mNormal = new Vector3D(normal.X, normal.Y, normal.Z, true);
            Debug.Assert(DoubleUtility.IsZero(mNormal.X * inPlane.X + mNormal.Y * inPlane.Y + mNormal.Z * inPlane.Z), "Plane3D: the in-plane direction is not perpendicular to the normal");
            mD = Dot(mNormal, point);
        }

        public Vector3D Normal => mNormal;

        public double D => mD;

        /// <summary>
        /// The plane's offset from the origin along its normal; for the plane z = 5 with normal +Z
        /// this is 5.
        /// </summary>
        public double DistanceToOrigin => mD;

        /// <summary>
        /// Signed distance, positive on the side the normal points to.
        /// </summary>
        public double DistanceTo(IPoint3D pt)
        {
            return Dot(mNormal, pt) - mD;
        }

        /// <summary>
        /// The mirror image of pt across the plane.
        /// </summary>
        public Point3D Mirror(IPoint3D pt)
        {
            double twice = 2.0 * DistanceTo(pt);
            return new Point3D(pt.X - twice * mNormal.X, pt.Y - twice * mNormal.Y, pt.Z - twice * mNormal.Z);
        }

        /// <summary>
        /// Where the segment crosses or touches the plane; null when both ends lie on the same
        /// side, or the segment lies in the plane.
        /// </summary>
        public Point3D LineSegmentIntersection(Line3D line)
        {
            double d0 = DistanceTo(line.StartPoint);
            double d1 = DistanceTo(line.EndPoint);
            bool onPlane0 = DoubleUtility.IsZero(d0);
            bool onPlane1 = DoubleUtility.IsZero(d1);
            if (onPlane0 && onPlane1)
            {
                return null;
            }
            if (onPlane0)
            {
                return new Point3D(line.StartPoint);
            }
            if (onPlane1)
            {
                return new Point3D(line.EndPoint);
            }
            if ((d0 > 0) == (d1 > 0))
            {
                return null;
            }
            return line.PointAtRatio(d0 / (d0 - d1));
        }

        private static double Dot(IVector3D v, IPoint3D pt)
        {
            return v.X * pt.X + v.Y * pt.Y + v.Z * pt.Z;
        }
    }
}
