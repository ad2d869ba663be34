namespace IXRARIX.Data.TwoD.Connector
{
    /// <summary>
    /// How a point is given: at a named model object, or by its coordinates.
    /// </summary>
    public enum PointType
    {
        Node,
        SpecifiedPoint,
    }
}
