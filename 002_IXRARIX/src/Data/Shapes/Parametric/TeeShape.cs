/*
 * Holds a tee's four dimensions, fixed at construction, and turns them into an eight-corner
 * outline. The web's foot lies on y = 0, the flange's top face on y = Depth, and x runs from 0 to
 * Width, so the web is centred at Width / 2.
 */
using System.Collections.Generic;
using IXRARIX.Core.Geometry;

namespace IXRARIX.Data.Shapes.Parametric
{
    /// <summary>
    /// A tee: a flange of the full Width on top of a web centred under it.
    /// </summary>
    public class TeeShape : BaseParametricShape, ITee
    {
        private readonly double mDepth;
        private readonly double mWidth;
        private readonly double mFlangeThickness;
        private readonly double mWebThickness;

        public TeeShape(double depth, double width, double flangeThickness, double webThickness)
        {
            mDepth = depth;
            mWidth = width;
            mFlangeThickness = flangeThickness;
            mWebThickness = webThickness;
        }

        public override double Depth => mDepth;
        public override double Width => mWidth;
        public double FlangeThickness => mFlangeThickness;
        public double WebThickness => mWebThickness;
        /// <summary>
        /// No fillet, so the web meets the flange at its inner face.
        /// </summary>
        public double Kdes => mFlangeThickness;
        /// <summary>
        /// Width and Depth are checked only through these bounds. A web exactly as wide as the
        /// flange passes.
        /// </summary>
        public override bool HasValidDimensions => mWebThickness > 0 && mWebThickness <= mWidth && mFlangeThickness > 0 && mFlangeThickness < mDepth;
        public override string SectionName => "Tee d=" + Dimension(mDepth) + " b=" + Dimension(mWidth) + " tf=" + Dimension(mFlangeThickness) + " tw=" + Dimension(mWebThickness);

        protected override IReadOnlyList<Point3D> Corners
        {
            get
            {
                // For Width 10, web 2, Depth 8, flange 1: left = 4, right = 6, underside = 7.
                double left = 0.5 * (mWidth - mWebThickness), right = 0.5 * (mWidth + mWebThickness), underside = mDepth - mFlangeThickness;
                // With those numbers the corners run (4,0), (6,0), (6,7), (10,7), (10,8), (0,8),
                // (0,7), (4,7), anticlockwise with y upward.
                return new[]
                {
                    new Point3D(left, 0), new Point3D(right, 0), new Point3D(right, underside), new Point3D(mWidth, underside),
                    new Point3D(mWidth, mDepth), new Point3D(0, mDepth), new Point3D(0, underside), new Point3D(left, underside)
                };
            }
        }
    }
}
