/*
 * Checks whether another section's bounding box fits inside the cover and stirrups of a quick-add
 * angular section and caches the message at construction. A failed fit takes precedence over the
 * angular section's own error.
 */
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class QuickEncasedRectangleShape : QuickAddResult
    {
        private readonly QuickAngularShape mShape;
        private readonly ReinforcementSection mEncasedSection;
        private readonly string mError;
        public QuickEncasedRectangleShape(QuickAngularShape rect, ReinforcementSection shape)
        {
            Debugging.AssertObject(rect, "rect sent to QuickEncasedRectangleShape");
            Debugging.AssertObject(shape, "shape sent to QuickEncasedRectangleShape");
            mShape = rect;
            mEncasedSection = shape;
            mError = IsValid();
        }
        public QuickAngularShape Shape => mShape;
        public ReinforcementSection EncasedSection => mEncasedSection;
        public override string Error => mError;
        /// <summary>
        /// The X extent is compared with width minus side cover and stirrup on each side, and the Y
        /// extent with depth minus top and bottom cover and two stirrups. For example, width 16,
        /// side cover 1.5 and stirrup 0.5 leave 12, and a box exactly 12 wide still fits because
        /// only a strictly smaller clear dimension fails.
        /// </summary>
        private string IsValid()
        {
            var maxBoundary = EncasedSection.DrawingGeometry.MaxBoundary();
            var minBoundary = EncasedSection.DrawingGeometry.MinBoundary();
            double width = Shape.Shape.Width - 2.0 * (Shape.Cover.Side + Shape.StirrupDia);
            double depth = Shape.Shape.Depth - Shape.Cover.Top - Shape.Cover.Bottom - 2.0 * Shape.StirrupDia;
            return width < maxBoundary.X - minBoundary.X || depth < maxBoundary.Y - minBoundary.Y ? "Encased shape does not fit in the cross section. Check the cover, depth, and width parameters or select a new encased shape." : Shape.Error;
        }
    }
}
