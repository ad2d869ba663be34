using IXRARIX.Core.Interfaces;

namespace IXRARIX.ConcreteSection.Data.Meshing
{
    /// <summary>
    /// A corner of the mesh, in the section plane. Index is its place in CSMesh.Nodes, so values
    /// kept per node (strains) can sit in arrays of the same order.
    /// </summary>
    public class MeshNode : IPoint3D
    {
        public MeshNode(int index, double x, double y)
        {
            Index = index;
            X = x;
            Y = y;
        }

        public int Index { get; }

        public double X { get; }

        public double Y { get; }

        public double Z => 0.0;
    }
}
