using System.Collections.Generic;

using IXRARIX.Core.Interfaces;

namespace IXRARIX.Core.Mesher
{
    /// <summary>
    /// A region of one material to be meshed: an outline with any holes cut from it.
    /// </summary>
    public interface IMeshArea
    {
        /// <summary>
        /// The ID of the model object the region comes from; the mesh elements carry it.
        /// </summary>
        int ID { get; }

        IPolygon3D Boundary { get; }

        IReadOnlyList<IPolygon3D> Holes { get; }

        IMeshMaterial Material { get; }

        /// <summary>
        /// How much the region counts in the section sums; 1 for a solid region.
        /// </summary>
        double Weight { get; }
    }
}
