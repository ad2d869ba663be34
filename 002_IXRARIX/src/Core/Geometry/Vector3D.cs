using System;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// A direction whose components can be changed in place.
    /// </summary>
    public class Vector3D : IVector3D
    {
        /// <summary>
        /// The unit axes; each call gives a new vector, so changing one leaves the axis intact.
        /// </summary>
        public static Vector3D GlobalX => new Vector3D(1.0, 0.0, 0.0);
        public static Vector3D GlobalY => new Vector3D(0.0, 1.0, 0.0);
        public static Vector3D GlobalZ => new Vector3D(0.0, 0.0, 1.0);

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public Vector3D(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        /// <summary>
        /// With normalize set the vector is scaled to unit length.
        /// </summary>
        public Vector3D(double x, double y, double z, bool normalize)
            : this(x, y, z)
        {
            if (normalize)
            {
                Normalize();
            }
        }

        public Vector3D(IVector3D v)
            : this(v.X, v.Y, v.Z)
        {
        }

        /// <summary>
        /// The direction from point from to point to.
        /// </summary>
        public Vector3D(IPoint3D to, IPoint3D from, bool normalize)
            : this(to.X - from.X, to.Y - from.Y, to.Z - from.Z, normalize)
        {
        }

        public double Length => Math.Sqrt(X * X + Y * Y + Z * Z);

        /// <summary>
        /// Scales this vector to unit length and returns it; a zero vector is left as it is.
        /// </summary>
        public Vector3D Normalize()
        {
            double length = Length;
            if (!DoubleUtility.IsZero(length))
            {
                X /= length;
                Y /= length;
                Z /= length;
            }
            return this;
        }

        public Vector3D Cross(IVector3D v)
        {
            return new Vector3D(Y * v.Z - Z * v.Y, Z * v.X - X * v.Z, X * v.Y - Y * v.X);
        }

        /// <summary>
        /// Takes the components of v.
        /// </summary>
        public void MoveTo(IVector3D v)
        {
            X = v.X;
            Y = v.Y;
            Z = v.Z;
        }

        /// <summary>
        /// Becomes the unit vector along the given axis direction. Skewed names no single
        /// direction and throws.
        /// </summary>
        public void MoveTo(VectorDirection direction)
        {
            switch (direction)
            {
                case VectorDirection.PlusX: MoveTo(GlobalX); break;
                case VectorDirection.MinusX: MoveTo(new Vector3D(-1.0, 0.0, 0.0)); break;
                case VectorDirection.PlusY: MoveTo(GlobalY); break;
                case VectorDirection.MinusY: MoveTo(new Vector3D(0.0, -1.0, 0.0)); break;
                case VectorDirection.PlusZ: MoveTo(GlobalZ); break;
                case VectorDirection.MinusZ: MoveTo(new Vector3D(0.0, 0.0, -1.0)); break;
                default: throw new ArgumentException("A skewed direction has no single vector.", nameof(direction));
            }
        }

        /// <summary>
        /// The global axis this vector runs along, when the other two components are zero within
        /// DoubleUtility's tolerance; otherwise (and for a zero vector) Skewed.
        /// </summary>
        public VectorDirection Direction()
        {
            bool zeroX = DoubleUtility.IsZero(X);
            bool zeroY = DoubleUtility.IsZero(Y);
            bool zeroZ = DoubleUtility.IsZero(Z);
            if (zeroY && zeroZ && !zeroX)
            {
                return X > 0 ? VectorDirection.PlusX : VectorDirection.MinusX;
            }
            if (zeroX && zeroZ && !zeroY)
            {
                return Y > 0 ? VectorDirection.PlusY : VectorDirection.MinusY;
            }
            if (zeroX && zeroY && !zeroZ)
            {
                return Z > 0 ? VectorDirection.PlusZ : VectorDirection.MinusZ;
            }
            return VectorDirection.Skewed;
        }
    }
}
