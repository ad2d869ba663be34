namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Members may be persisted, so keep the order stable.
    /// </summary>
    public enum ShapeSource
    {
        StandardParametric, // If you have the parameters, then you have the shape
        DatabaseShape, // Something from the database, like a hot rolled angle to a full database
        RigidLink, // Copy of another shape with transformation.
        CustomBlob,
    }
}
