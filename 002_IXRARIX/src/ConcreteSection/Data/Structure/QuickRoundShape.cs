/*
 * Checks that a count of equal bars spaced around a circle, inside the cover and a confinement
 * bar, leave room between neighbours. The constructor stores the inputs and caches IsValid's
 * message as Error, which is null when the bars fit.
 */
using System;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class QuickRoundShape : QuickAddResult
    {
        private readonly CircleShape mShape;
        private readonly RebarSize mBarSize;
        private readonly int mBarCount;
        private readonly double mCover;
        private readonly double mConfinementDia;
        private readonly string mError;
        public QuickRoundShape(CircleShape shape, RebarSize size, int count, double cover, double confinementDia)
        {
            Debugging.AssertObject(shape, "shape sent to QuickAngularShape");
            Debugging.AssertCondition(count >= 0, "count cannot be negative in QuickRoundShape");
            Debugging.AssertCondition(cover > 0.0, "cover must be greater than zero in QuickRoundShape");
            Debugging.AssertCondition(confinementDia >= 0.0, "confinementDia cannot be negative in QuickRoundShape");
            mCover = cover;
            mConfinementDia = confinementDia;
            mShape = shape;
            mBarSize = size;
            mBarCount = count;
            mError = IsValid();
        }
        public CircleShape Shape => mShape;
        public RebarSize BarSize => mBarSize;
        public int BarCount => mBarCount;
        public double Cover => mCover;
        public double ConfinementDia => mConfinementDia;
        public override string Error => mError;
        /// <summary>
        /// This is the radius of the circle through the bar centers: the outer radius less the
        /// cover, the full confinement diameter and half a bar diameter.
        /// </summary>
        public double RadiusToRebar => Shape.Radius - Cover - ConfinementDia - 0.5 * Rebar.RebarDiameter(BarSize);
        private string IsValid()
        {
            double rebarDia = Rebar.RebarDiameter(BarSize);
            // Spacing is the arc length between neighbouring bar centers, the circumference at
            // RadiusToRebar divided by the count. For example, radius 12, cover 2, confinement 0.5
            // and bar diameter 1 give 9, and eight bars sit 2π·9/8 ≈ 7.07 apart, more than 1, so
            // they fit. A count of zero gives an infinite spacing, which passes when RadiusToRebar
            // is positive.
            double minRebarSpacing = 1.0 / BarCount * 2.0 * Math.PI * RadiusToRebar;
            return rebarDia < minRebarSpacing ? null : "Reinforcement does not fit in the section.";
        }
    }
}
