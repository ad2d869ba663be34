namespace IXRARIX.ConcreteSection.Data.Meshing
{
    /// <summary>
    /// The mesh a model holds once meshing is done; drawn as the meshed plates.
    /// </summary>
    public class MeshData : IXRARIX.Data.BaseData
    {
        public MeshData(CSMesh mesh)
            : base("Mesh")
        {
            Mesh = mesh;
        }

        public CSMesh Mesh { get; }

        public override string IsValid() => Mesh != null && Mesh.ElementCount > 0 ? null : "The mesh has no elements.";
    }
}
