namespace IXRARIX.ConcreteSection.Filters
{
    /// <summary>
    /// Names the kind of object a change of the mesh setting of the model filter is about, for the filter
    /// change the views hear.
    /// </summary>
    public class ShowMeshObject
    {
    }
}
