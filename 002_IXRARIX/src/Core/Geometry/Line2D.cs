/*
 * Models a 2D line segment as two endpoint points plus a cached length, and answers distance,
 * angle, parallel, orthogonal, crossing and intersection queries about it, along with in-place
 * edits (move, resize, extend, replace an endpoint). Most queries rebuild the direction vector
 * from the endpoints on every call. The cached _length is read by is_on_segment, is_between_ends
 * and cosines, but only length(), copy, is_zero and extend refresh it, so after other edits call
 * length() before using those methods. lines_cross, both intersection overloads and
 * distance_to(Line2D) share one parametric setup: dot products of the two direction vectors and of
 * the offset between the start points, solved through a 2x2 determinant.
 */
using System;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    public partial class Line2D
    {
        /// <summary>
        /// point(1) returns _point1, and point() with any other index returns _point2.
        /// </summary>
        private Point2D _point1;
        private Point2D _point2;
        /// <summary>
        /// Cached segment length.
        /// </summary>
        private double _length;

        public Line2D copy(Line2D _l)
        {
            // Copying onto itself returns at once. Otherwise both endpoints are taken from _l, and
            // calling _l.length() also refreshes _l's own cache.
            if (this == _l)
                return this;
            _point1 = _l.point(1);
            _point2 = _l.point(2);
            _length = _l.length();
            return this;
        }
        
        /// <summary>
        /// Compares two 2D lines for equality.
        /// </summary>
        public bool Equals(Line2D _l)
        {
            // Compares the endpoint objects with ReferenceEquals, not by coordinates. lines_equal
            // compares coordinates within a tolerance.
            return ReferenceEquals(_point1, _l.point(1)) && ReferenceEquals(_point2, _l.point(2));
        }

        /// <summary>
        /// Length.
        /// </summary>
        public double length()
        {
            // Recomputes the length from the endpoints and stores it, so calling this refreshes
            // the cache used by other methods.
            _length = _point1.distance_to(_point2);
            return _length;
        }

        public Point2D point(int _index)
        {
            if (_index == 1)
                return _point1;
            return _point2;
        }
    
        public double distance_to(Point2D _p, double tol)
        {
          // The cross product of the offset from _point1 with the unit direction gives the
          // perpendicular distance to the infinite line. For example, with line (0,0)-(2,0) and
          // point (1,3), the offset is (1,3), the unit direction is (1,0), and the cross product
          // has length 3.
          Vector2D vector2D1 = new Vector2D(_p.X - _point1.X, _p.Y - _point1.Y);
          Vector2D _v = new Vector2D(_point2.X - _point1.X, _point2.Y - _point1.Y);
          _v.Normalize(tol);
          return vector2D1.Cross(_v).Length;
        }
    
        public double parallel_distance_to(Line2D _l)
        {
            // Returns 0 when the lines are not parallel. Otherwise it returns the distance from
            // this infinite line to _l's first point.
            return !is_parallel(_l, DoubleUtility.Tolerance) ? 0.0 : distance_to(_l.point(1), DoubleUtility.Tolerance);
        }

        public Line2D perpendicular_line(Line2D _line, Point2D _p, double len)
        {
          // Uses _line's angle rather than this line's, turned by 90 degrees. It builds a segment
          // of length 2*len centred on _p. For example, a horizontal _line with _p=(0,0) and len=1
          // gives (0,-1)-(0,1).
          double angle = _line.Slope() + Math.PI / 2.0;
          Point2D _pt1 = new Point2D(_p.X - len * Math.Cos(angle), _p.Y - len * Math.Sin(angle));
          Point2D _pt2 = new Point2D(_p.X + len * Math.Cos(angle), _p.Y + len * Math.Sin(angle));
          return new Line2D(_pt1, _pt2);
        }
    
        public double Slope()
        {
          Vector2D vector2D = new Vector2D(_point2.X - _point1.X, _point2.Y - _point1.Y);
          vector2D.Normalize(DoubleUtility.Tolerance);
          // Atan2 returns the direction angle in radians, in the range (-pi, pi].
          return Math.Atan2(vector2D.Y, vector2D.X);
        }
    
        public double perpendicular_distance_to(Line2D _line, Point2D _p)
        {
            // Builds a perpendicular through _p reaching 100000 units each way and intersects it
            // with this segment. The result is NaN when the foot of that perpendicular falls
            // outside this segment's parameter range.
            Line2D _l = perpendicular_line(_line, _p, 100000.0);
            Point2D _foot = new Point2D();
            if (intersection(_l, ref _foot))
                return _p.distance_to(_foot);
            return double.NaN;
        }
    
        public bool is_orthogonal(Line2D _l, double tol)
        {
          Vector2D vector2D1 = new Vector2D(_point2.X - _point1.X, _point2.Y - _point1.Y);
          Vector2D vector2D2 = new Vector2D(_l.point(2).X - _l.point(1).X, _l.point(2).Y - _l.point(1).Y);
          // Uses the raw vectors rather than unit vectors. The dot product therefore grows with
          // both lengths, and tol is compared against that unscaled value.
          return DoubleUtility.EqualsWithTolerance(vector2D1.Dot(vector2D2), 0.0, tol);
        }
    
        public bool is_parallel(Line2D _l, double tol)
        {
          Vector2D vector2D1 = new Vector2D(_point2.X - _point1.X, _point2.Y - _point1.Y);
          Vector2D vector2D2 = new Vector2D(_l.point(2).X - _l.point(1).X, _l.point(2).Y - _l.point(1).Y);
          // The cross product of the unnormalized direction vectors is zero for parallel or
          // anti-parallel lines. As with is_orthogonal, tol is compared against a value that
          // scales with both lengths.
          return DoubleUtility.EqualsWithTolerance(vector2D1.Cross(vector2D2).Length, 0.0, tol);
        }
    
        public bool is_on_line(Point2D _p, double tol)
        {
            return DoubleUtility.EqualsWithTolerance(distance_to(_p, tol), 0.0, tol);
        }
    
        public bool is_on_segment(Point2D _p, double tol)
        {
          // For a point on the line (distance 0), each bound reduces to "distance to either end is
          // at most the length", which holds only between the ends. For example, with segment
          // (0,0)-(4,0) and p=(5,0), the distance to _point1 is 5, which exceeds 4, so the result
          // is false. The bound uses the cached _length.
          return !(_point2.distance_to(_p) > Math.Sqrt(_length * _length + distance_to(_p, tol) * distance_to(_p, tol))) && !(_point1.distance_to(_p) > Math.Sqrt(_length * _length + distance_to(_p, tol) * distance_to(_p, tol))) && is_on_line(_p, tol);
        }

        public bool is_between_ends(Point2D _p, double tol)
        {
          // Same test as is_on_segment with strict comparisons. For example, on (0,0)-(4,0) the
          // end point (4,0) is 4 from _point1, and 4 >= 4, so the end points themselves return
          // false.
          return !(_point2.distance_to(_p) >= Math.Sqrt(_length * _length + distance_to(_p, tol) * distance_to(_p, tol))) && !(_point1.distance_to(_p) >= Math.Sqrt(_length * _length + distance_to(_p, tol) * distance_to(_p, tol))) && is_on_line(_p, tol);
        }
    
        public bool is_coplanar(Line2D _l, double _tol)
        {
            // Returns true for any input, since every 2D line lies in one plane.
            return true;
        }

        public bool is_zero(double tol)
        {
            // Goes through length(), so this also refreshes the cached _length.
            if (DoubleUtility.EqualsWithTolerance(length(), 0d, tol))
                return true;
            return false;
        }

        public Point2D intersection(Line2D _l, double tol)
        {
            return Point2D.undefined_point;
        }


        public bool lines_cross(Line2D _l, bool bAllowTouching)
        {
          Vector2D _diff1 = new Vector2D(_point2, _point1);
          Vector2D _diff2 = new Vector2D(_l.point(2), _l.point(1));
          Vector2D _diff3 = new Vector2D(_point1, _l.point(1));
          double _dot11 = _diff1.Dot(_diff1);
          double _dot12 = _diff1.Dot(_diff2);
          double _dot22 = _diff2.Dot(_diff2);
          double _dot13 = _diff1.Dot(_diff3);
          double _dot23 = _diff2.Dot(_diff3);
          // Gram determinant |d1|²|d2|² - (d1·d2)². It is zero for parallel or zero-length
          // directions. For example, d1=(1,0) and d2=(0,1) give 1.
          double _denom = _dot11 * _dot22 - _dot12 * _dot12;
          double _s;
          double _t;
          // In the near-parallel case, s is fixed at 0 and t comes from projecting onto whichever
          // direction gives the larger dot value, which avoids dividing by the near-zero
          // determinant.
          if (_denom < DoubleUtility.Tolerance * 10.0)
          {
            _s = 0.0;
            _t = _dot12 > _dot22 ? _dot13 / _dot12 : _dot23 / _dot22;
          }
          else
          {
            _s = (_dot12 * _dot23 - _dot22 * _dot13) / _denom;
            _t = (_dot11 * _dot23 - _dot12 * _dot13) / _denom;
          }

          Vector2D _xs = new Vector2D(_diff3 + _diff1 * _s - _diff2 * _t);
          // A nonzero residual means the closest points on the two lines do not coincide, so they
          // do not meet.
          if (!DoubleUtility.IsZeroWithTolerance(_xs.Length(), DoubleUtility.Tolerance))
          {
            return false;
          }

          // With bAllowTouching true, both parameters must lie strictly inside (0,1) by Tolerance,
          // so contact at an end returns false. With false, the closed range [0,1] is accepted.
          if (bAllowTouching)
            return _s > 0.0 + DoubleUtility.Tolerance && _t > 0.0 + DoubleUtility.Tolerance && _s < 1.0 - DoubleUtility.Tolerance && _t < 1.0 - DoubleUtility.Tolerance;
          return _s >= 0.0 && _t >= 0.0 && _s <= 1.0 && _t <= 1.0;
        }
    
        public bool intersection(Line2D _l, ref Point2D intersectinoPt)
        {
          Vector2D _diff1 = new Vector2D(_point2, _point1);
          Vector2D _diff2 = new Vector2D(_l.point(2), _l.point(1));
          Vector2D _diff3 = new Vector2D(_point1, _l.point(1));
          double _dot11 = _diff1.Dot(_diff1);
          double _dot12 = _diff1.Dot(_diff2);
          double _dot22 = _diff2.Dot(_diff2);
          double _dot13 = _diff1.Dot(_diff3);
          double _dot23 = _diff2.Dot(_diff3);
          double _denom = _dot11 * _dot22 - _dot12 * _dot12;
          double _t;
          double _s;
          if (_denom < DoubleUtility.Tolerance * 10.0)
          {
            _t = 0.0;
            // Same degenerate handling as lines_cross, with the roles of s and t swapped.
            _s = _dot12 > _dot22 ? _dot13 / _dot12 : _dot23 / _dot22;
          }
          else
          {
            _t = (_dot12 * _dot23 - _dot22 * _dot13) / _denom;
            _s = (_dot11 * _dot23 - _dot12 * _dot13) / _denom;
          }

          Vector2D _xs = new Vector2D(_diff3 + _diff1 * _t - _diff2 * _s);
          double num = _xs.Length();
          bool result = DoubleUtility.IsZeroWithTolerance(num, DoubleUtility.Tolerance)
            && _t > -DoubleUtility.Tolerance && _s > -DoubleUtility.Tolerance
            && _t <= 1.0 + DoubleUtility.Tolerance && _s <= 1.0 + DoubleUtility.Tolerance;
          // The output point is set even when result is false. It is the point at parameter _t
          // along this line. For example, a crossing at this segment's middle gives _t=0.5, and
          // offset returns the midpoint.
          intersectinoPt = offset(_t);
          return result;
        }
    
        /// <summary>
        /// Returns the minimum distance between the two segments. Parameters sN/sD (this line) and
        /// tN/tD (other line) are clamped to [0,1], and when one is clamped the other is re-solved
        /// against that end.
        /// </summary>
        public double distance_to(Line2D _l)
        {
          Vector2D _diff1 = new Vector2D(_point2, _point1);
          Vector2D _diff2 = new Vector2D(_l.point(2), _l.point(1));
          Vector2D _diff3 = new Vector2D(_point1, _l.point(1));
          double _dot11 = _diff1.Dot(_diff1);
          double _dot12 = _diff1.Dot(_diff2);
          double _dot22 = _diff2.Dot(_diff2);
          double _dot13 = _diff1.Dot(_diff3);
          double _dot23 = _diff2.Dot(_diff3);
          double _denom = _dot11 * _dot22 - _dot12 * _dot12;
          double _sN;
          double _sD = _denom;
          double _tN;
          double _tD = _denom;
          // For parallel segments, this segment's start (s=0) is used and t comes from projecting
          // onto the other line.
          if (_denom < DoubleUtility.Tolerance)
          {
            _sN = 0.0;
            _sD = 1.0;
            _tN = _dot23;
            _tD = _dot22;
          }
          else
          {
            _sN = _dot12 * _dot23 - _dot22 * _dot13;
            _tN = _dot11 * _dot23 - _dot12 * _dot13;
            if (_sN < 0.0)
            {
              _sN = 0.0;
              _tN = _dot23;
              _tD = _dot22;
            }
            else if (_sN > _sD)
            {
              _sN = _sD;
              _tN = _dot23 + _dot12;
              _tD = _dot22;
            }
          }

          // When t is clamped to an end of the other segment, s is recomputed as the projection of
          // that end onto this segment and clamped to [0,1].
          if (_tN < 0.0)
          {
            _tN = 0.0;
            if (-_dot13 < 0.0)
            {
              _sN = 0.0;
            }
            else if (-_dot13 > _dot11)
            {
              _sN = _sD;
            }
            else
            {
              _sN = -_dot13;
              _sD = _dot11;
            }
          }
          else if (_tN > _tD)
          {
            _tN = _tD;
            if (-_dot13 + _dot12 < 0.0)
            {
              _sN = 0.0;
            }
            else if (-_dot13 + _dot12 > _dot11)
            {
              _sN = _sD;
            }
            else
            {
              _sN = -_dot13 + _dot12;
              _sD = _dot11;
            }
          }
          // Numerators within Tolerance snap to 0, which also avoids dividing by a zero
          // denominator in that case.
          double _sc = Math.Abs(_sN) < DoubleUtility.Tolerance ? 0.0 : _sN / _sD;
          double _tc = Math.Abs(_tN) < DoubleUtility.Tolerance ? 0.0 : _tN / _tD;
          Vector2D vector2D = new Vector2D(_diff3 + _diff1 * _sc - _diff2 * _tc);
          return vector2D.Length();
        }
    
        public double intersection_coordinate(double l1c1e1, double l1c1e2, double l1c2e1, double l1c2e2, double l2c1e1, double l2c1e2, double l2c2e1, double l2c2e2, ref bool zeroDenominator)
        {
            // Closed-form coordinate of the intersection of two infinite lines, each given by two
            // points.
            double _l1 = -l2c1e2 * l1c2e1 * l1c1e2 - l1c1e1 * l2c2e1 * l2c1e2 + l1c1e2 * l2c2e1 * l2c1e2 + l2c1e2 * l1c1e1 * l1c2e2 + l2c1e1 * l1c2e1 * l1c1e2 - l1c1e2 * l2c1e1 * l2c2e2 - l2c1e1 * l1c1e1 * l1c2e2 + l1c1e1 * l2c1e1 * l2c2e2;
            // Factors as (l2c1e2-l2c1e1)(l1c2e2-l1c2e1) - (l1c1e2-l1c1e1)(l2c2e2-l2c2e1), the
            // cross product of the two directions. It vanishes for parallel or degenerate input.
            double _l2 = l2c1e2 * l1c2e2 - l2c1e2 * l1c2e1 - l2c1e1 * l1c2e2 + l2c1e1 * l1c2e1 + l1c1e2 * l2c2e1 - l1c1e2 * l2c2e2 - l1c1e1 * l2c2e1 + l1c1e1 * l2c2e2;
            if (DoubleUtility.IsZero(_l2))
            {
                zeroDenominator = true;
                return 0.0;
            }
            zeroDenominator = false;
            return _l1 / _l2;
        }

        public Point2D nearest_point(Line2D _l, double tol)
        {
          Point2D first = new Point2D(point(1));
          Point2D second = new Point2D(point(2));
          Point2D third = new Point2D(_l.point(1));
          Point2D fourth = new Point2D(_l.point(2));
          Point2D _i = new Point2D();
          Point2D _u = new Point2D();
          Point2D _w = new Point2D();
          Point2D _v = new Point2D();

          _u.X = first.X - third.X;
          _u.Y = first.Y - third.Y;
          _w.X = fourth.X - third.X;
          _w.Y = fourth.Y - third.Y;
          // The other line is treated as degenerate when both components of its direction are
          // below tol.
          if (Math.Abs(_w.X) < tol && Math.Abs(_w.Y) < tol)
            return Point2D.undefined_point;

          _v.X = second.X - first.X;
          _v.Y = second.Y - first.Y;
          if (Math.Abs(_v.X) < tol && Math.Abs(_v.Y) < tol)
            return Point2D.undefined_point;

          double num1 = _u.X * _w.X + _u.Y * _w.Y;
          double num2 = _w.X * _v.X + _w.Y * _v.Y;
          double num3 = _u.X * _v.X + _u.Y * _v.Y;
          double num4 = _w.X * _w.X + _w.Y * _w.Y;
          // Gram determinant of the two directions. Below tol means the lines are parallel and no
          // single nearest point exists.
          double _d = (_v.X * _v.X + _v.Y * _v.Y) * num4 - num2 * num2;
          if (Math.Abs(_d) < tol)
            return Point2D.undefined_point;

          // Unclamped parameter along this infinite line. For example, with this=(0,0)-(2,0) and
          // other=(1,-1)-(1,1), _d=16 and _ratio=8/16=0.5, giving (1,0).
          double _ratio = (num1 * num2 - num3 * num4) / _d;
          _i.X = first.X + _ratio * _v.X;
          _i.Y = first.Y + _ratio * _v.Y;
          return _i;
        }

        public Point2D midpoint()
        {
            return new Point2D((_point1.X + _point2.X) / 2.0, (_point1.Y + _point2.Y) / 2.0);
        }

        public Point2D offset(double _ratio)
        {
            // A ratio of 0 gives _point1 and 1 gives _point2. Values outside [0,1] extrapolate
            // along the line.
            return new Point2D((_point2.X - _point1.X) * _ratio + _point1.X, (_point2.Y - _point1.Y) * _ratio + _point1.Y);
        }

        /// <summary>
        /// Uses the cached _length, which is only refreshed by length(), copy or extend. A zero cached
        /// length returns the raw difference vector.
        /// </summary>
        public Vector2D cosines()
        {
            Vector2D _v = new Vector2D(_point2.X - _point1.X, _point2.Y - _point1.Y);
            if (DoubleUtility.IsZero(_length))
                return _v;
            // Dividing by the length gives the unit direction (cos, sin) of the segment.
            double _scale = 1.0 / _length;
            _v.Scale(_scale);
            return _v;
        }

        public double angle_between(Line2D _l)
        {
            Vector2D _v = new Vector2D(_l.cosines());
            Vector2D _w = new Vector2D(cosines());
            double _cosine = _w.Dot(_v);
            // Snaps values near ±1 so that rounding just outside [-1,1] does not make Math.Acos
            // return NaN. The result lies in [0, pi] and depends on direction: reversed lines give
            // pi.
            if (DoubleUtility.EqualsWithTolerance(_cosine, 1.0, 0.00001))
                _cosine = 1.0;
            if (DoubleUtility.EqualsWithTolerance(_cosine, -1.0, 0.00001))
                _cosine = -1.0;
            return Math.Acos(_cosine);
        }

        public bool lines_equal(Line2D _l, double tolerance)
        {
            // Endpoint order matters, so a reversed copy of the same segment compares unequal.
            return _point1.is_close(_l.point(1), tolerance) && _point2.is_close(_l.point(2), tolerance);
        }

        public Line2D move(Vector2D _v)
        {
            // Both endpoints shift by the same vector, so the length and its cache stay the same.
            _point1.move_by(_v.X, _v.Y);
            _point2.move_by(_v.X, _v.Y);
            return this;
        }

        public Line2D length(double _len, double d)
        {
            // Keeps _point1 and places _point2 at distance _len along the current direction. The
            // cached _length is not refreshed here.
            Vector2D _v = new Vector2D(_point2.X - _point1.X, _point2.Y - _point1.Y);
            _v.Normalize();
            _point2.X = _point1.X + _len * _v.X;
            _point2.Y = _point1.Y + _len * _v.Y;
            return this;
        }

        public void extend(double _extendEndsAmount)
        {
            // Each end moves outward by the amount, so the length grows by twice that. For
            // example, (0,0)-(4,0) extended by 1 becomes (-1,0)-(5,0) with length 6. A negative
            // amount shrinks the segment from both ends.
            Vector2D _v = new Vector2D(_point2.X - _point1.X, _point2.Y - _point1.Y);
            _v.Normalize();
            _point2.X = _point2.X + _extendEndsAmount * _v.X;
            _point2.Y = _point2.Y + _extendEndsAmount * _v.Y;
            _point1.X = _point1.X - _extendEndsAmount * _v.X;
            _point1.Y = _point1.Y - _extendEndsAmount * _v.Y;
            length();
        }

        public Line2D point(Point2D _p, int _index)
        {
            // Index 1 replaces _point1, and any other index replaces _point2. The cached _length
            // is not refreshed.
            if (_index == 1)
                _point1 = _p;
            else
                _point2 = _p;
            return this;
        }
    }
}
