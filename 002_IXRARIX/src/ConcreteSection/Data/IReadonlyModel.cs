using System.Collections.Generic;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Data.Materials;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The section model as the analysis, the reports and the user interface read it.
    /// </summary>
    public interface IReadonlyModel
    {
        IReadOnlyList<Area> Areas { get; }

        /// <summary>
        /// The concrete outline the solid areas make together, with their holes.
        /// </summary>
        ModelBoundary Boundary { get; }

        /// <summary>
        /// Null until the model is meshed.
        /// </summary>
        MeshData Mesh { get; }

        IEnumerable<Reinforcement> Reinforcement { get; }

        Concrete Concrete { get; }
        IEnumerable<Vertex> Vertices { get; }

        /// <summary>
        /// The extent of the model in X and Y.
        /// </summary>
        Point3D Size { get; }

        Point3D GeometricCentroid { get; }

        Box3D BoundingBox(bool selectedItems);

        /// <summary>
        /// Null when the bar fits in the concrete at location, otherwise why not.
        /// </summary>
        string CheckBarFit(IXRARIX.Core.Interfaces.IPoint3D location, ReinforcementSection bar);

        /// <summary>
        /// What keeps the model from being analysed.
        /// </summary>
        IEnumerable<string> Problems();

        IEnumerable<string> Warnings();
    }
}
