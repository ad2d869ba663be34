namespace IXRARIX.Core.Geometry
{
    public partial class Vector2D
    {
        public Vector2D(double x, double y)
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// The vector from _from to _to, that is _to minus _from.
        /// </summary>
        public Vector2D(Point2D _to, Point2D _from)
        {
            X = _to.X - _from.X;
            Y = _to.Y - _from.Y;
        }

        public Vector2D(Vector2D v)
        {
            X = v.X;
            Y = v.Y;
        }
    }
}
