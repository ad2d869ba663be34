using IXRARIX.Core.Interfaces;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Convert a type based outline into float precision outline.
    /// </summary>
    public interface IShapePolygons : IShapeOutline
    {
        /// <summary>
        /// Same part numbering as the arc outlines.
        /// </summary>
        IPolygon3D OutlinePolygon( int partNumber );

        /// <summary>
        /// Same part numbering as Hole.
        /// </summary>
        IPolygon3D HolePolygon( int partNumber );
    }
}
