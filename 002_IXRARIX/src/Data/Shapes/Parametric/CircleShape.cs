using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Geometry;

namespace IXRARIX.Data.Shapes.Parametric
{
    /// <summary>
    /// A solid circle. Its properties are the exact ones of the circle; its outline polygon has
    /// SEGMENTS sides with corners on the x and y axes.
    /// </summary>
    public class CircleShape : BaseParametricShape, ICircle
    {
        private const int SEGMENTS = 64;

        private readonly double mDiameter;

        public CircleShape(double diameter)
        {
            mDiameter = diameter;
        }

        public double Diameter => mDiameter;
        public double Radius => 0.5 * mDiameter;
        public override double Depth => mDiameter;
        public override double Width => mDiameter;
        public override bool HasValidDimensions => mDiameter > 0;
        public override string SectionName => "Circle d=" + Dimension(mDiameter);

        public override double Area => Math.PI * Radius * Radius;
        public override double Ix => Math.PI * Math.Pow(Radius, 4) / 4;
        public override double Iy => Ix;
        public override double Ixy => 0.0;
        public override double Zx => Math.Pow(mDiameter, 3) / 6;
        public override double Zy => Zx;
        public override double? J => 2 * Ix;

        protected override IReadOnlyList<Point3D> Corners => Enumerable.Range(0, SEGMENTS)
            .Select(i => new Point3D(Radius + Radius * Math.Cos(2 * Math.PI * i / SEGMENTS), Radius + Radius * Math.Sin(2 * Math.PI * i / SEGMENTS)))
            .ToList();

        /// <summary>
        /// Two half circles, counter-clockwise from the +x point, about the centre.
        /// </summary>
        public override IEnumerable<IArc2D> Outline(int partNumber)
        {
            var center = new Point3D();
            var right = new Point3D(Radius, 0);
            var left = new Point3D(-Radius, 0);
            return new IArc2D[] { new Arc2D(right, left, center, Sweep.CounterClockwise), new Arc2D(left, right, center, Sweep.CounterClockwise) };
        }
    }
}
