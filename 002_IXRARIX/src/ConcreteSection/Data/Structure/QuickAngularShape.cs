/*
 * Checks whether a quick-add beam section can hold its bars. The section is a parametric shape
 * with top, bottom and side rebar sets, a cover and a stirrup diameter. The constructor copies the
 * inputs, then runs IsValid once and caches the message in mError, which Error exposes; null means
 * the layout fits. Errors already carried by the bar sets and the cover come first. Only after
 * those does the code measure clear width and depth, taking cover, stirrups and bar diameters off
 * the shape's dimensions.
 */
using System.Windows.Media.Media3D;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class QuickAngularShape : QuickAddResult
    {
        private readonly BaseParametricShape mShape;
        private readonly RebarSet mTopBars;
        private readonly RebarSet mBottomBars;
        private readonly RebarSet mSideBars;
        private readonly ConcreteBeamCover mCover;
        private readonly double mStirrupDia;
        private readonly string mError;
        /// <summary>
        /// Only the TopContinuous, BottomContinuous and Side bar sets are taken from reinf. mError
        /// must be assigned last, because IsValid reads the other fields through the properties.
        /// </summary>
        public QuickAngularShape(BaseParametricShape shape, BeamReinforcement reinf, ConcreteBeamCover cover, double stirrupDia)
        {
            Debugging.AssertObject(shape, "shape sent to QuickAngularShape");
            Debugging.AssertObject(reinf, "reinf sent to QuickAngularShape");
            Debugging.AssertObject(cover, "cover sent to QuickAngularShape");
            Debugging.AssertCondition(stirrupDia >= 0.0, "Stirrup diameter must be greater than zero in QuickAngularShape");
            mShape = shape;
            mTopBars = reinf.BarSet(BeamBarLocation.TopContinuous);
            mBottomBars = reinf.BarSet(BeamBarLocation.BottomContinuous);
            mSideBars = reinf.BarSet(BeamBarLocation.Side);
            mCover = cover;
            mStirrupDia = stirrupDia;
            mError = IsValid();
        }
        public BaseParametricShape Shape => mShape;
        public RebarSet TopBars => mTopBars;
        public RebarSet BottomBars => mBottomBars;
        public RebarSet SideBars => mSideBars;
        public ConcreteBeamCover Cover => mCover;
        public double StirrupDia => mStirrupDia;
        public override string Error => mError;
        public double TopBarDia => Rebar.RebarDiameter(TopBars.Size);
        public double BottomBarDia => Rebar.RebarDiameter(BottomBars.Size);
        public double SideBarDia => Rebar.RebarDiameter(SideBars.Size);
        /// <summary>
        /// The first non-null message wins, in this order: bar set errors, cover, then the
        /// geometric fit. BarsFit is therefore evaluated only when every input reports no error of
        /// its own.
        /// </summary>
        private string IsValid()
        {
            return TopBars.Error ?? BottomBars.Error ?? SideBars.Error ?? Cover.Error ?? BarsFit();
        }
        private string BarsFit()
        {
            // Each test fails on a result of zero or less, so bars that exactly fill the clear
            // space are rejected. The tests run in order and only the first failure is reported.
            return AvailableTopWidth() <= 0.0 ? "Top bars do not fit horizontally in the section."
                : AvailableBottomWidth() <= 0.0 ? "Bottom bars do not fit horizontally in the section."
                    : AvailableDepthForTopBars() <= 0.0 ? "Top bars do not fit in the section."
                        : AvailableDepthForSideBars() <= 0.0 ? "Bars do not fit vertically in the section." : null;
        }
        /// <summary>
        /// Clear top width is the shape width minus two side covers, two stirrup diameters and the
        /// summed top bar diameters. For example, width 12, side cover 1.5, stirrup 0.5 and three
        /// bars of diameter 1 give 12 - 3 - 1 - 3 = 5.
        /// </summary>
        private double AvailableTopWidth()
        {
            double tWidth = Shape.Width;
            double coverWidth = Cover.Side * 2.0;
            double stirDia = StirrupDia * 2.0;
            double num = TopBars.Count * Rebar.RebarDiameter(TopBars.Size);
            double num2 = tWidth - coverWidth - stirDia;
            return num2 - num;
        }
        /// <summary>
        /// Bottom bars are measured against the web, so spandrel and tee shapes use WebThickness
        /// instead of the overall width.
        /// </summary>
        private double AvailableBottomWidth()
        {
            double wWidth = 0.0;
            switch (Shape)
            {
                case RectangleShape rectangleShape:
                    wWidth = rectangleShape.Width;
                    break;
                case SpandrelShape spandrelShape:
                    wWidth = spandrelShape.WebThickness;
                    break;
                case TeeShape teeShape:
                    wWidth = teeShape.WebThickness;
                    break;
            }
            // Any shape other than the three cases keeps a width of zero, so with nonnegative
            // cover, stirrup and bars the result is never positive and the bottom check fails.
            double coverWidth = Cover.Side * 2.0;
            double stirDia = StirrupDia * 2.0;
            double bW = BottomBars.Count * Rebar.RebarDiameter(BottomBars.Size);
            double num = wWidth - coverWidth - stirDia;
            return num - bW;
        }
        /// <summary>
        /// For spandrel and tee shapes the top bars are measured against FlangeThickness. Only one
        /// stirrup diameter and one top bar diameter are taken off, and the bar only when there is
        /// at least one top bar.
        /// </summary>
        private double AvailableDepthForTopBars()
        {
            double tDepth = 0.0;
            switch (Shape)
            {
                case RectangleShape rectangleShape:
                    tDepth = rectangleShape.Depth;
                    break;
                case SpandrelShape spandrelShape:
                    tDepth = spandrelShape.FlangeThickness;
                    break;
                case TeeShape teeShape:
                    tDepth = teeShape.FlangeThickness;
                    break;
            }
            // Both top and bottom cover are subtracted, even for a flange depth.
            double coverDist = Cover.Top + Cover.Bottom;
            double stirDist = StirrupDia;
            double num = 0.0;
            if (TopBars.Count > 0)
            {
                num += Rebar.RebarDiameter(TopBars.Size);
            }
            return tDepth - coverDist - stirDist - num;
        }
        /// <summary>
        /// Overall depth must hold two covers, two stirrup diameters, every side bar stacked
        /// vertically, and one top and one bottom bar. For example, depth 24, covers of 2, stirrup
        /// 0.5, four side bars of 0.75 and top and bottom bars of 1 leave 24 - 4 - 1 - 3 - 2 = 14.
        /// </summary>
        private double AvailableDepthForSideBars()
        {
            double depth = Shape.Depth;
            double coverDist = Cover.Top + Cover.Bottom;
            double stirDist = StirrupDia * 2.0;
            double num = SideBars.Count * Rebar.RebarDiameter(SideBars.Size);
            if (TopBars.Count > 0)
            {
                num += Rebar.RebarDiameter(TopBars.Size);
            }
            if (BottomBars.Count > 0)
            {
                num += Rebar.RebarDiameter(BottomBars.Size);
            }
            return depth - coverDist - stirDist - num;
        }
    }
}
