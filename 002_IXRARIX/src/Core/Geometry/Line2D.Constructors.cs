namespace IXRARIX.Core.Geometry
{
    public partial class Line2D
    {
        /// <summary>
        /// Holds the given point instances themselves, not copies, and caches the length.
        /// </summary>
        public Line2D(Point2D _p1, Point2D _p2)
        {
            _point1 = _p1;
            _point2 = _p2;
            _length = _p1.distance_to(_p2);
        }
    }
}
