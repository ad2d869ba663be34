/*
 * Builds a Point2D from two coordinates or by copying another point's X and Y into this point's
 * properties.
 */
namespace IXRARIX.Core.Geometry
{
    public partial class Point2D
    {
        /// <summary>
        /// A point at the origin.
        /// </summary>
        public Point2D()
        {
        }

        public Point2D(double _x, double _y)
        {
            X = _x;
            Y = _y;
        }

        /// <summary>
        /// A null _p throws when its X is read.
        /// </summary>
        public Point2D(Point2D _p)
        {
            X = _p.X;
            Y = _p.Y;
        }
    }
}
