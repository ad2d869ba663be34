using System.Collections.Generic;
using IXRARIX.Core.Geometry;

namespace IXRARIX.Data.Shapes.Parametric
{
    /// <summary>
    /// An I shape: two flanges of the full Width joined by a web centred between them, no fillets.
    /// </summary>
    public class IShape : BaseParametricShape
    {
        private readonly double mDepth;
        private readonly double mWidth;
        private readonly double mFlangeThickness;
        private readonly double mWebThickness;

        /// <summary>
        /// The size of a W10X49, in inches.
        /// </summary>
        public IShape()
            : this(9.98, 10.0, 0.56, 0.34)
        {
        }

        public IShape(double depth, double width, double flangeThickness, double webThickness)
        {
            mDepth = depth;
            mWidth = width;
            mFlangeThickness = flangeThickness;
            mWebThickness = webThickness;
        }

        public override double Depth => mDepth;
        public override double Width => mWidth;
        /// <summary>
        /// The web must be positive and no wider than the flanges, and the two flanges must leave
        /// web height between them. For example, the default passes because 2·0.56 = 1.12 &lt;
        /// 9.98.
        /// </summary>
        public override bool HasValidDimensions => mWebThickness > 0 && mWebThickness <= mWidth && mFlangeThickness > 0 && 2 * mFlangeThickness < mDepth;
        public override string SectionName => "I d=" + Dimension(mDepth) + " bf=" + Dimension(mWidth) + " tf=" + Dimension(mFlangeThickness) + " tw=" + Dimension(mWebThickness);

        protected override IReadOnlyList<Point3D> Corners
        {
            get
            {
                // left and right are the web faces, centred on Width/2, and top is the underside
                // of the top flange. For the default, left = 0.5·(10.0 − 0.34) = 4.83, right =
                // 5.17 and top = 9.42.
                double left = 0.5 * (mWidth - mWebThickness), right = 0.5 * (mWidth + mWebThickness), top = mDepth - mFlangeThickness;
                // The corners run counter-clockwise from the lower left, as the base class's
                // shoelace sums need: along the bottom flange, up the right web face, round the
                // top flange and down the left web face.
                return new[]
                {
                    new Point3D(0, 0), new Point3D(mWidth, 0), new Point3D(mWidth, mFlangeThickness), new Point3D(right, mFlangeThickness),
                    new Point3D(right, top), new Point3D(mWidth, top), new Point3D(mWidth, mDepth), new Point3D(0, mDepth),
                    new Point3D(0, top), new Point3D(left, top), new Point3D(left, mFlangeThickness), new Point3D(0, mFlangeThickness)
                };
            }
        }
    }
}
