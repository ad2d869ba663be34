namespace IXRARIX.ConcreteSection.Data.Meshing
{
    /// <summary>
    /// The mesh a model holds once meshing is done.
    /// </summary>
    public class MeshData
    {
        public MeshData(CSMesh mesh)
        {
            Mesh = mesh;
        }

        public CSMesh Mesh { get; }
    }
}
