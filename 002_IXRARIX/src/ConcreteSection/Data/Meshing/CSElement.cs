using System.Collections.Immutable;

using IXRARIX.Core.Mesher;
using IXRARIX.Data.Materials;

namespace IXRARIX.ConcreteSection.Data.Meshing
{
    /// <summary>
    /// One triangle of the section mesh, its corners counter-clockwise. ID is the ID of the model
    /// object it was cut from (the concrete outline or a reinforcement), so results can be grouped
    /// by owner.
    /// </summary>
    public class CSElement
    {
        private readonly IMeshMaterial mMaterial;

        public CSElement(int id, MeshNode n0, MeshNode n1, MeshNode n2, IMeshMaterial material)
        {
            ID = id;
            CornerPoints = ImmutableArray.Create(n0, n1, n2);
            mMaterial = material;
        }

        public int ID { get; }

        public ImmutableArray<MeshNode> CornerPoints { get; }

        public MeshNode Node(int index) => CornerPoints[index];

        /// <summary>
        /// The steel of a reinforcement element; null for concrete.
        /// </summary>
        public Steel Steel => mMaterial as Steel;
    }
}
