namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// A shape as drawn: its outline and hole polygons.
    /// </summary>
    public interface IShapeGeometry : IShapePolygons
    {
    }
}
