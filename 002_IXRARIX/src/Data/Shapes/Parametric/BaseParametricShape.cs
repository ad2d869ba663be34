using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Shapes.Parametric
{
    /// <summary>
    /// A solid shape fixed by a few dimensions. Its outline is a polygon drawn from the lower left
    /// corner of its bounding box; the properties follow from that polygon, and OutlinePolygon
    /// places it with its centroid at the origin. Shapes don't change once made.
    /// </summary>
    public abstract class BaseParametricShape : IParametricBase, ICrossSectionProperties
    {
        /// <summary>
        /// A, x̄, ȳ (from the left and bottom), Ix, Iy, Ixy about the centroid.
        /// </summary>
        private double[] mProperties;

        #region Shape
        public abstract double Depth { get; }
        public abstract double Width { get; }
        public abstract bool HasValidDimensions { get; }
        public abstract string SectionName { get; }

        /// <summary>
        /// The outline, counter-clockwise, in the frame of the lower left corner of the bounding box.
        /// </summary>
        protected abstract IReadOnlyList<Point3D> Corners { get; }

        protected static string Dimension(double value) => value.ToString("0.###", CultureInfo.InvariantCulture);

        public ShapeSource Source => ShapeSource.StandardParametric;
        public IShapeGeometry DrawingGeometry => this;

        public bool IsSameShape(ISection shape)
        {
            return shape is BaseParametricShape other && other.GetType() == GetType()
                && other.Corners.Count == Corners.Count
                && other.Corners.Zip(Corners, (a, b) => DoubleUtility.Equals(a.X, b.X) && DoubleUtility.Equals(a.Y, b.Y)).All(same => same);
        }

        public ISection CloneIfMutable() => this;
        public BaseParametricShape CloneAsParametric() => this;
        #endregion

        #region Outline
        public int Outlines => 1;
        public int Holes => 0;

        /// <summary>
        /// Straight edges are not arcs, so only a curved shape lists any.
        /// </summary>
        public virtual IEnumerable<IArc2D> Outline(int partNumber) => Enumerable.Empty<IArc2D>();
        public IEnumerable<IArc2D> Hole(int partNumber) => throw new IXRARIXException("A parametric shape has no holes.");

        public IPolygon3D OutlinePolygon(int partNumber)
        {
            Debugging.AssertCondition(partNumber == 0, "a parametric shape has one outline");
            return new Polygon3D(Corners.Select(p => new Point3D(p.X - CentroidX, p.Y - CentroidY)));
        }

        public IPolygon3D HolePolygon(int partNumber) => throw new IXRARIXException("A parametric shape has no holes.");
        #endregion

        #region Properties
        private double[] Properties => mProperties ??= PolygonProperties(Corners);

        /// <summary>
        /// Area, first and second moments of a polygon by the shoelace sums.
        /// </summary>
        private static double[] PolygonProperties(IReadOnlyList<Point3D> pts)
        {
            double a = 0, qx = 0, qy = 0, ixx = 0, iyy = 0, ixy = 0;
            for (int i = 0; i < pts.Count; i++)
            {
                Point3D p = pts[i], q = pts[(i + 1) % pts.Count];
                double c = p.X * q.Y - q.X * p.Y;
                a += c / 2;
                qy += (p.X + q.X) * c / 6;
                qx += (p.Y + q.Y) * c / 6;
                iyy += (p.X * p.X + p.X * q.X + q.X * q.X) * c / 12;
                ixx += (p.Y * p.Y + p.Y * q.Y + q.Y * q.Y) * c / 12;
                ixy += (p.X * q.Y + 2 * p.X * p.Y + 2 * q.X * q.Y + q.X * p.Y) * c / 24;
            }
            double cx = qy / a, cy = qx / a;
            return new[] { a, cx, cy, ixx - a * cy * cy, iyy - a * cx * cx, ixy - a * cx * cy };
        }

        public virtual double Area => Properties[0];
        public double CentroidX => Properties[1];
        public double CentroidY => Properties[2];
        public virtual double Ix => Properties[3];
        public virtual double Iy => Properties[4];
        public virtual double Ixy => Properties[5];
        public double Ip => Ix + Iy;

        public double SxPlus => Ix / (Depth - CentroidY);
        public double SxMinus => Ix / CentroidY;
        public double SyPlus => Iy / (Width - CentroidX);
        public double SyMinus => Iy / CentroidX;

        public double Rx => Math.Sqrt(Ix / Area);
        public double Ry => Math.Sqrt(Iy / Area);

        /// <summary>
        /// Major principal axis, counter-clockwise from x, in radians.
        /// </summary>
        public double PrincipalAngle => 0.5 * Math.Atan2(-2 * Ixy, Ix - Iy);
        private double PrincipalRadius => Math.Sqrt(0.25 * (Ix - Iy) * (Ix - Iy) + Ixy * Ixy);
        public double I1 => 0.5 * (Ix + Iy) + PrincipalRadius;
        public double I2 => 0.5 * (Ix + Iy) - PrincipalRadius;
        public double R1 => Math.Sqrt(I1 / Area);
        public double R2 => Math.Sqrt(I2 / Area);

        /// <summary>
        /// Distances of the corners from the centroid across the major (v) and minor (u) axes.
        /// </summary>
        private IEnumerable<double> V => Corners.Select(p => -(p.X - CentroidX) * Math.Sin(PrincipalAngle) + (p.Y - CentroidY) * Math.Cos(PrincipalAngle));
        private IEnumerable<double> U => Corners.Select(p => (p.X - CentroidX) * Math.Cos(PrincipalAngle) + (p.Y - CentroidY) * Math.Sin(PrincipalAngle));
        public double S1Plus => I1 / V.Max();
        public double S1Minus => -I1 / V.Min();
        public double S2Plus => I2 / U.Max();
        public double S2Minus => -I2 / U.Min();

        /// <summary>
        /// Plastic moduli about the axes that halve the area.
        /// </summary>
        public virtual double Zx => PlasticModulus(p => p.Y);
        public virtual double Zy => PlasticModulus(p => p.X);

        private double PlasticModulus(Func<Point3D, double> coordinate)
        {
            double low = Corners.Min(coordinate), high = Corners.Max(coordinate);
            double total = Area;
            double cut = 0.5 * (low + high);
            for (int i = 0; i < 60; i++)
            {
                cut = 0.5 * (low + high);
                if (Below(coordinate, cut).Area < 0.5 * total) low = cut; else high = cut;
            }
            var (areaBelow, momentBelow) = Below(coordinate, cut);
            double momentAll = Corners.Zip(Corners.Skip(1).Append(Corners[0]), (p, q) => (p.X * q.Y - q.X * p.Y) * (coordinate(p) + coordinate(q)) / 6).Sum();
            return (momentAll - momentBelow - cut * (total - areaBelow)) + (cut * areaBelow - momentBelow);
        }

        /// <summary>
        /// Area and first moment of the part of the outline at or below the cut.
        /// </summary>
        private (double Area, double Moment) Below(Func<Point3D, double> coordinate, double cut)
        {
            var clipped = new List<Point3D>();
            for (int i = 0; i < Corners.Count; i++)
            {
                Point3D p = Corners[i], q = Corners[(i + 1) % Corners.Count];
                double cp = coordinate(p) - cut, cq = coordinate(q) - cut;
                if (cp <= 0) clipped.Add(p);
                if (cp * cq < 0)
                {
                    double t = cp / (cp - cq);
                    clipped.Add(new Point3D(p.X + t * (q.X - p.X), p.Y + t * (q.Y - p.Y)));
                }
            }
            double area = 0, moment = 0;
            for (int i = 0; i < clipped.Count; i++)
            {
                Point3D p = clipped[i], q = clipped[(i + 1) % clipped.Count];
                double c = p.X * q.Y - q.X * p.Y;
                area += c / 2;
                moment += (coordinate(p) + coordinate(q)) * c / 6;
            }
            return (area, moment);
        }

        /// <summary>
        /// Shear deformation is ignored.
        /// </summary>
        public double ShearArea1 => 0.0;
        public double ShearArea2 => 0.0;

        // Torsion, warping and the shear centre are not worked out for parametric shapes.
        public virtual double? J => null;
        public double? Cw => null;
        public double? ShearCenterX => null;
        public double? ShearCenterY => null;
        public IPoint3D PrincipalShearCenter => null;
        public double? Ro => null;
        public double? H => null;
        #endregion
    }
}
