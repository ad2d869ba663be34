using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Structural member cross-section shape.
    /// </summary>
    public interface ISection : IAnalysisBlob, IShapeGeometry, IShapeArcs, IShapeOutline, IShapePolygons
    {
        // Information about where this shape came from
        ShapeSource Source { get; }

        // Nesting can be used if the True shape isn't easy to draw
        IShapeGeometry DrawingGeometry { get; }

        /// <summary>
        /// Name used to identify the section in lists and output.
        /// </summary>
        string SectionName { get; }
        /// <summary>
        /// Compares the shape itself, which may differ from reference equality.
        /// </summary>
        bool IsSameShape( ISection shape );

        /// <summary>
        /// Immutable sections can be shared as they are. Only mutable ones need a copy before they
        /// are changed.
        /// </summary>
        ISection CloneIfMutable();
    }
}
