/*
 * Validates a quick-add wall: a rectangle reinforced with bars of one size at a set spacing, in
 * one or two layers, optionally as a single centered mat. IsValid runs once in the constructor and
 * caches its message as Error. It checks the layer settings first, then BarsFit tests spacing,
 * length along Width and thickness along Depth.
 */
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class QuickWallShape : QuickAddResult
    {
        private readonly RectangleShape mShape;
        private readonly RebarSize mBarSize;
        private readonly double mBarSpacing;
        private readonly double mEndDistance;
        private readonly bool mSingleLayer;
        private readonly bool mCenterMat;
        private readonly double mCover;
        private readonly string mError;
        public QuickWallShape(RectangleShape shape, RebarSize size, double spacing, double endDist, bool singleLayer, bool centerMat, double cover)
        {
            Debugging.AssertObject(shape, "shape sent to QuickWallShape");
            Debugging.AssertCondition(spacing > 0.0, "spacing must be positive in QuickWallShape");
            Debugging.AssertCondition(endDist > 0.0, "endDist must be positive in QuickWallShape");
            Debugging.AssertCondition(cover >= 0.0, "cover cannot be negative in QuickWallShape");
            mShape = shape;
            mBarSize = size;
            mBarSpacing = spacing;
            mEndDistance = endDist;
            mSingleLayer = singleLayer;
            mCenterMat = centerMat;
            mCover = cover;
            mError = IsValid();
        }
        public RectangleShape Shape => mShape;
        public RebarSize BarSize => mBarSize;
        public double BarSpacing => mBarSpacing;
        public double EndDistance => mEndDistance;
        public bool SingleLayer => mSingleLayer;
        public bool CenterMat => mCenterMat;
        public double Cover => mCover;
        public override string Error => mError;
        public double BarDia => Rebar.RebarDiameter(BarSize);
        /// <summary>
        /// A centered mat is accepted only with a single layer, and then the cover must be zero as
        /// judged by DoubleUtility.NotZero. Every other combination goes on to the fit checks.
        /// </summary>
        private string IsValid() => !SingleLayer && CenterMat ? "Cannot have a centered mat with a double layer of reinforcement." 
            : SingleLayer && CenterMat && DoubleUtility.NotZero(Cover) ? "Cover should be zero if you have a single layer of reinforcement with a centered mat." : BarsFit();
        private string BarsFit()
        {
            // A spacing equal to the bar diameter is accepted; only a smaller spacing fails.
            if (BarSpacing < Rebar.RebarDiameter(BarSize))
            {
                return "Bar spacing must be greater than the reinforcement diameter.";
            }
            // Width must hold the end distance plus one bar diameter at each end. For example, an
            // end distance of 3 and a bar of 0.5 need a width of at least 7.
            if (Shape.Width < 2.0 * (EndDistance + Rebar.RebarDiameter(BarSize)))
            {
                return "The wall is not long enough to fit at least two bars.";
            }
            // A double layer needs cover and a bar on both faces, a centered single mat needs only
            // one bar, and an off-center single layer needs one cover and one bar. For example,
            // cover 2 and a bar of 0.75 need a thickness of 5.5 for two layers.
            double diam = !SingleLayer ? 2.0 * (Cover + Rebar.RebarDiameter(BarSize)) : SingleLayer && CenterMat ?
                    Rebar.RebarDiameter(BarSize) : Cover + Rebar.RebarDiameter(BarSize);
            return Shape.Depth - diam < 0.0 ? "The wall is not thick enough to fit the reinforcement." : null;
        }
    }
}
