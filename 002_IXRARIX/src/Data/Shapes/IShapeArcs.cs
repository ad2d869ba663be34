using System.Collections.Generic;
using IXRARIX.Core.Geometry;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Derive new outline and hole parts for all shapes, which can be created from outline and each one's edges, as described in geometry.
    /// </summary>
    public interface IShapeArcs : IShapeOutline
    {
        /// <summary>
        /// Part numbers count up from zero to Outlines minus one.
        /// </summary>
        IEnumerable<IArc2D> Outline( int partNumber );
        /// <summary>
        /// Valid part numbers run up to Holes minus one.
        /// </summary>
        IEnumerable<IArc2D> Hole( int partNumber );
    }
}
