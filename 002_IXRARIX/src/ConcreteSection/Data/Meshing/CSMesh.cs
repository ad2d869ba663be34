using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace IXRARIX.ConcreteSection.Data.Meshing
{
    /// <summary>
    /// The triangles of a meshed section and the nodes they share. It does not change once built.
    /// </summary>
    public class CSMesh
    {
        public CSMesh(IEnumerable<MeshNode> nodes, IEnumerable<CSElement> elements)
        {
            Nodes = nodes.ToImmutableArray();
            Elements = elements.ToImmutableArray();
        }

        /// <summary>
        /// The nodes in Index order.
        /// </summary>
        public ImmutableArray<MeshNode> Nodes { get; }

        public ImmutableArray<CSElement> Elements { get; }

        public int ElementCount => Elements.Length;

        public CSElement Element(int index) => Elements[index];
    }
}
