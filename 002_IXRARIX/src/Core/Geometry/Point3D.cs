using System.IO;

using IXRARIX.Core.Interfaces;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// A point whose coordinates can be changed in place. Distances, rotation and the other
    /// read-only operations are the IPoint3D extensions.
    /// </summary>
    public class Point3D : IPoint3D
    {
        /// <summary>
        /// A new point at the origin on every call, so a caller that moves it changes no one else's.
        /// </summary>
        public static Point3D Origin => new Point3D();

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public Point3D()
        {
        }

        public Point3D(double x, double y, double z = 0.0)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public Point3D(IPoint3D pt)
            : this(pt.X, pt.Y, pt.Z)
        {
        }

        public void MoveBy(double dx, double dy, double dz)
        {
            X += dx;
            Y += dy;
            Z += dz;
        }

        /// <summary>
        /// X, Y and Z as three doubles; Read takes them back in the same order.
        /// </summary>
        public void Write(BinaryWriter stream)
        {
            stream.Write(X);
            stream.Write(Y);
            stream.Write(Z);
        }

        public void Read(BinaryReader stream)
        {
            X = stream.ReadDouble();
            Y = stream.ReadDouble();
            Z = stream.ReadDouble();
        }

        public override string ToString()
        {
            return string.Format("({0}, {1}, {2})", X, Y, Z);
        }
    }
}
