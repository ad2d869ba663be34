/*
 * Holds a mutable 2D point, where NaN coordinates mark an undefined point, and provides distance,
 * polar, translation and rotation operations that change X and Y in place. rotate_about chains
 * move_by, rotate and move_by again, so it rotates about any centre.
 */
using System;
using System.Linq;

using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// 2D Point class
    /// </summary>
    public partial class Point2D
    {
        /// <summary>
        /// Point2D data members
        /// </summary>
        public double X; // m - horizontal position
        public double Y; // m - vertical position

        /// <summary>
        /// default return for undefined operations
        /// </summary>
        /// <returns></returns>
        public double undefined()
        {
            return Double.NaN;
        }

        /// <summary>
        /// readonly fixes only the reference; move_to, move_by and rotate can still change the
        /// coordinates of these shared instances.
        /// </summary>
        public static readonly Point2D undefined_point = new Point2D(Double.NaN, Double.NaN);
        public static readonly Point2D ORIGIN = new Point2D(0.0, 0.0);

        public bool Equals(Point2D _p)
        {
            if(DoubleUtility.Equals(X,_p.X) &&DoubleUtility.Equals(Y,_p.Y))
                return true;
            return false;
        }

        public bool exists()
        {
            // A point with either coordinate NaN, such as undefined_point, does not exist.
            return !Double.IsNaN(X) && !Double.IsNaN(Y);
        }

        public double distance_to(Point2D _p)
        {
            double dy = Y - _p.Y;
            double dx = X - _p.X;

            return Math.Sqrt( dx * dx + dy * dy );
        }

        public double polar_r()
        {
            return Math.Sqrt( X * X + Y * Y );
        }

        public double polar_theta()
        {
            // Atan2 returns radians in the range -pi to pi; for example, (0,1) gives pi/2 and
            // (-1,0) gives pi.
            return Math.Atan2( Y, X );
        }

        public void move_to(double _x, double _y)
        {
            X = _x;
            Y = _y;
        }

        public void move_by(Point2D _dp)
        {
            X += _dp.X;
            Y += _dp.Y;
        }

        public void move_by(double _dx, double _dy)
        {
            X += _dx;
            Y += _dy;
        }

        public void rotate(double _theta)
        {
            double r, theta;

            // At the origin r is 0 and the point stays unchanged. Example: (1,0) rotated by pi/2
            // gives r=1 and theta=pi/2, so the result is about (0,1) within rounding.
            if((r = Math.Sqrt( X * X + Y * Y)) > 0.0)
            {
                theta = Math.Atan2(Y,X) + _theta;

                X = r * Math.Cos(theta);
                Y = r * Math.Sin(theta);
            }
            return;
        }

        public void rotate_about(Point2D _rp, double _theta)
        {
            // translate to our rotation point
            move_by(-_rp.X,-_rp.Y);
            // rotate about the origin
            rotate(_theta);
            // translate away from the origin
            move_by(_rp.X,_rp.Y);
        }

        public bool is_close(Point2D _p, double _tol)
        {
            double dy = Y - _p.Y;
            double dx = X - _p.X;

            double dist = Math.Sqrt(dx*dx + dy*dy);

            // The tolerance is inclusive, so a point exactly _tol away counts as close.
            if(dist <= _tol)
                return true;

            return false;
        }

    }
}
