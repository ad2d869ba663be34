using System;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// An axis-aligned box between a minimum and a maximum corner.
    /// </summary>
    public class Box3D
    {
        private Point3D mMin;
        private Point3D mMax;

        /// <summary>
        /// An empty box: both corners at the origin.
        /// </summary>
        public Box3D()
            : this(new Point3D(), new Point3D())
        {
        }

        public Box3D(IPoint3D min, IPoint3D max)
        {
            mMin = new Point3D(min);
            mMax = new Point3D(max);
        }

        /// <summary>
        /// A box of the given sizes centred on the origin.
        /// </summary>
        public Box3D(double sizeX, double sizeY, double sizeZ)
            : this(new Point3D(-0.5 * sizeX, -0.5 * sizeY, -0.5 * sizeZ), new Point3D(0.5 * sizeX, 0.5 * sizeY, 0.5 * sizeZ))
        {
        }

        public IPoint3D MinimumPoint => mMin;
        public IPoint3D MaximumPoint => mMax;

        /// <summary>
        /// The extents along X, Y and Z.
        /// </summary>
        public IPoint3D Sizes()
        {
            return new Point3D(mMax.X - mMin.X, mMax.Y - mMin.Y, mMax.Z - mMin.Z);
        }

        public double Width()
        {
            return mMax.X - mMin.X;
        }

        public double Height()
        {
            return mMax.Y - mMin.Y;
        }

        /// <summary>
        /// True when the box has no extent in any direction.
        /// </summary>
        public bool IsZero()
        {
            IPoint3D sizes = Sizes();
            return DoubleUtility.IsZero(sizes.X) && DoubleUtility.IsZero(sizes.Y) && DoubleUtility.IsZero(sizes.Z);
        }

        /// <summary>
        /// Grows (factor above 1) or shrinks the box about its centre.
        /// </summary>
        public void Scale(double factor)
        {
            Point3D center = new Point3D(0.5 * (mMin.X + mMax.X), 0.5 * (mMin.Y + mMax.Y), 0.5 * (mMin.Z + mMax.Z));
            mMin = new Point3D(center.X + factor * (mMin.X - center.X), center.Y + factor * (mMin.Y - center.Y), center.Z + factor * (mMin.Z - center.Z));
            mMax = new Point3D(center.X + factor * (mMax.X - center.X), center.Y + factor * (mMax.Y - center.Y), center.Z + factor * (mMax.Z - center.Z));
        }
    }
}
