/*
 * Builds a spandrel section from four dimensions and hands the base class a six-corner outline for
 * its properties. The web stands at x = 0 to WebThickness, and the flange spans the top from x = 0
 * to Width.
 */
using System.Collections.Generic;
using IXRARIX.Core.Geometry;

namespace IXRARIX.Data.Shapes.Parametric
{
    /// <summary>
    /// A spandrel beam: a web at the left edge with a flange of the full Width on top, running to
    /// the right.
    /// </summary>
    public class SpandrelShape : BaseParametricShape, ISpandrel
    {
        private readonly double mDepth;
        private readonly double mWidth;
        private readonly double mWebThickness;
        private readonly double mFlangeThickness;

        public SpandrelShape(double depth, double width, double webThickness, double flangeThickness)
        {
            mDepth = depth;
            mWidth = width;
            mWebThickness = webThickness;
            mFlangeThickness = flangeThickness;
        }

        public override double Depth => mDepth;
        public override double Width => mWidth;
        public double WebThickness => mWebThickness;
        public double FlangeThickness => mFlangeThickness;
        /// <summary>
        /// The web must be positive and no wider than Width, and the flange must be thinner than
        /// Depth so that some web lies below it.
        /// </summary>
        public override bool HasValidDimensions => mWebThickness > 0 && mWebThickness <= mWidth && mFlangeThickness > 0 && mFlangeThickness < mDepth;
        public override string SectionName => "Spandrel d=" + Dimension(mDepth) + " b=" + Dimension(mWidth) + " tw=" + Dimension(mWebThickness) + " tf=" + Dimension(mFlangeThickness);

        protected override IReadOnlyList<Point3D> Corners
        {
            get
            {
                // The y of the flange's lower face; for example, depth 30 with tf 6 gives 24.
                double underside = mDepth - mFlangeThickness;
                // The corners run counter-clockwise from the origin: across the foot of the web,
                // up its right face, out under the flange, up the flange end and back along the
                // top.
                return new[]
                {
                    new Point3D(0, 0), new Point3D(mWebThickness, 0), new Point3D(mWebThickness, underside),
                    new Point3D(mWidth, underside), new Point3D(mWidth, mDepth), new Point3D(0, mDepth)
                };
            }
        }
    }
}
