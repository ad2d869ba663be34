/*
 * Builds a rectangle whose four corners give the base class its polygon properties. For example,
 * width 2 and depth 4 yield area 8 and centroid (1, 2).
 */
using System.Collections.Generic;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Shapes.Parametric
{
    /// <summary>
    /// A solid rectangle, Width along x and Depth along y.
    /// </summary>
    public class RectangleShape : BaseParametricShape, IRectangle
    {
        private readonly double mDepth;
        private readonly double mWidth;

        public RectangleShape(double depth, double width)
        {
            mDepth = depth;
            mWidth = width;
        }

        public override double Depth => mDepth;
        public override double Width => mWidth;
        /// <summary>
        /// Compared with DoubleUtility.Equals rather than exact equality.
        /// </summary>
        public bool IsSquare => DoubleUtility.Equals(mDepth, mWidth);
        public override bool HasValidDimensions => mDepth > 0 && mWidth > 0;
        public override string SectionName => "Rectangle d=" + Dimension(mDepth) + " b=" + Dimension(mWidth);

        /// <summary>
        /// The corners run counter-clockwise from the origin, so the shoelace area comes out
        /// positive.
        /// </summary>
        protected override IReadOnlyList<Point3D> Corners => new[]
        {
            new Point3D(0, 0), new Point3D(mWidth, 0), new Point3D(mWidth, mDepth), new Point3D(0, mDepth)
        };
    }
}
