using System;
using System.Collections.Generic;
using System.Linq;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;

namespace IXRARIX.Core.ShapeCalculator
{
    /// <summary>
    /// Section properties of a set of areas, each transformed to the base modulus: an area counts
    /// its weight times its material's modulus over the base modulus (the modular ratio), holes
    /// counting nothing. Moments of inertia are taken about the axes set by setNewOrigin; the first
    /// moments and the area are taken about the global axes.
    /// </summary>
    public class SCalculator
    {
        private readonly List<IMeshArea> mAreas;
        private readonly double mBaseE;

        private double mAngle;
        private double mOriginX;
        private double mOriginY;

        public SCalculator(List<IMeshArea> areas, double baseE)
        {
            mAreas = areas;
            mBaseE = baseE;
        }

        /// <summary>
        /// Transformed area.
        /// </summary>
        public double area() => Sum(Global, (x0, y0, x1, y1, c) => c / 2);

        /// <summary>
        /// Transformed first moment of area that gives the centroid's X: the sum of x dA.
        /// </summary>
        public double area_x() => Sum(Global, (x0, y0, x1, y1, c) => (x0 + x1) * c / 6);

        /// <summary>
        /// Transformed first moment of area that gives the centroid's Y: the sum of y dA.
        /// </summary>
        public double area_y() => Sum(Global, (x0, y0, x1, y1, c) => (y0 + y1) * c / 6);

        /// <summary>
        /// Moves the axes of the moments of inertia to (x, y), turned by angle (radians,
        /// counter-clockwise) from the global axes.
        /// </summary>
        public void setNewOrigin(double angle, double x, double y)
        {
            mAngle = angle;
            mOriginX = x;
            mOriginY = y;
        }

        /// <summary>
        /// Transformed second moment of area about the X axis: the sum of y² dA.
        /// </summary>
        public double Ix() => Sum(Local, (x0, y0, x1, y1, c) => (y0 * y0 + y0 * y1 + y1 * y1) * c / 12);

        /// <summary>
        /// Transformed second moment of area about the Y axis: the sum of x² dA.
        /// </summary>
        public double Iy() => Sum(Local, (x0, y0, x1, y1, c) => (x0 * x0 + x0 * x1 + x1 * x1) * c / 12);

        /// <summary>
        /// Transformed product of inertia: the sum of x y dA.
        /// </summary>
        public double Ixy() => Sum(Local, (x0, y0, x1, y1, c) => (x0 * y1 + 2 * x0 * y0 + 2 * x1 * y1 + x1 * y0) * c / 24);

        /// <summary>
        /// The farthest any corner lies to the left of the line through (x, y) that runs at angle
        /// (radians, counter-clockwise from +X). So angle 0 gives the distance to the top fibre, pi
        /// to the bottom, -pi/2 to the right and pi/2 to the left.
        /// </summary>
        public double locateMaxDistance(double angle, double x, double y)
        {
            double nx = -Math.Sin(angle);
            double ny = Math.Cos(angle);
            return mAreas.SelectMany(a => a.Boundary.CornerPoints).Max(p => (p.X - x) * nx + (p.Y - y) * ny);
        }

        private static (double X, double Y) Global(IPoint3D p) => (p.X, p.Y);

        private (double X, double Y) Local(IPoint3D p)
        {
            double dx = p.X - mOriginX;
            double dy = p.Y - mOriginY;
            double cos = Math.Cos(mAngle);
            double sin = Math.Sin(mAngle);
            return (dx * cos + dy * sin, -dx * sin + dy * cos);
        }

        /// <summary>
        /// Sums a boundary integral (Green's theorem: a term per side, with c the cross product of
        /// its ends) over every area, outline positive and holes negative whatever their corner
        /// order, each area times its weight and modular ratio.
        /// </summary>
        private double Sum(Func<IPoint3D, (double X, double Y)> place, Func<double, double, double, double, double, double> term)
        {
            double total = 0;
            foreach (var area in mAreas)
            {
                double ratio = area.Weight * area.Material.E / mBaseE;
                double net = Integral(area.Boundary, place, term) - area.Holes.Sum(h => Integral(h, place, term));
                total += ratio * net;
            }
            return total;
        }

        private static double Integral(IPolygon3D polygon, Func<IPoint3D, (double X, double Y)> place, Func<double, double, double, double, double, double> term)
        {
            var corners = polygon.CornerPoints.Select(place).ToList();
            double sum = 0;
            for (int i = 0; i < corners.Count; i++)
            {
                var (x0, y0) = corners[i];
                var (x1, y1) = corners[(i + 1) % corners.Count];
                sum += term(x0, y0, x1, y1, x0 * y1 - x1 * y0);
            }
            return polygon.HasClockwiseOrdering ? -sum : sum;
        }
    }
}
