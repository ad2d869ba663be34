/*
 * Checks whether another section's drawing geometry fits inside the clear core of a round
 * quick-add section and caches the outcome as Error at construction. When it fits, the round
 * section's own error is passed through.
 */
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class QuickEncasedCircleShape : QuickAddResult
    {
        private readonly QuickRoundShape mShape;
        private readonly ReinforcementSection mEncasedSection;
        private readonly string mError;
        public QuickEncasedCircleShape(QuickRoundShape circle, ReinforcementSection shape)
        {
            Debugging.AssertObject(circle, "circle sent to QuickEncasedRectangleShape");
            Debugging.AssertObject(shape, "shape sent to QuickEncasedRectangleShape");
            mShape = circle;
            mEncasedSection = shape;
            mError = IsValid();
        }
        public QuickRoundShape Shape => mShape;
        public ReinforcementSection EncasedSection => mEncasedSection;
        public override string Error => mError;
        /// <summary>
        /// The encased size is the length of the line between the maximum and minimum boundary
        /// points, the diagonal of its bounding box. It is compared with the diameter less cover
        /// and confinement on both sides. For example, diameter 24, cover 2 and confinement 0.5
        /// leave 19, which holds a 12 by 9 box with diagonal 15.
        /// </summary>
        private string IsValid()
        {
            var maxBoundary = EncasedSection.DrawingGeometry.MaxBoundary();
            var minBoundary = EncasedSection.DrawingGeometry.MinBoundary();
            double shapeDia = new Line3D(maxBoundary, minBoundary).Length;
            return Shape.Shape.Diameter - 2.0 * (Shape.Cover + Shape.ConfinementDia) < shapeDia ? "Encased shape does not fit in the cross section. Check the cover, confinement size, and diameter parameters or select a new encased shape." : Shape.Error;
        }
    }
}
