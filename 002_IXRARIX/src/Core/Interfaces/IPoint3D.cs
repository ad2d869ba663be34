namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// A read-only location in the global coordinate system.
    /// </summary>
    public interface IPoint3D
    {
        double X { get; }
        double Y { get; }
        double Z { get; }
    }
}
