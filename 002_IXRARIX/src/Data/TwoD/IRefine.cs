using IXRARIX.Data;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;


namespace IXRARIX.Data.TwoD
{
    /// <summary>
    /// Refinement is actually a GUI feature.  Rather than represent it as a distance offset applied in the user coordinate systems,
    /// it is stored as the actual location of refinement on the Geometric System.  Meshing can work directly with this location
    /// without directly messing with coordinate transforms and is one less step to worry about.
    /// </summary>
    /// <remarks>
    /// Currently (2021-01-18) the GUI does not provide a means of adjusting the scale of the Refinement Indicator, which is how large
    /// the square is to indicate the refinement.  It still sort of works (slightly off in some projections).
    /// </remarks>
    public interface IRefine : IPoint3D
    {
        /// <summary>
        /// Refinement stored at the actual geometric location, not as an offset.
        /// </summary>
        MeshRefinement Refinement { get; }
        /// <summary>
        /// The offset sets the size of the square drawn around the point.
        /// </summary>
        Polygon3D OutlineWithOffset( double x );
    }
}
