namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// A read-only direction in the global coordinate system.
    /// </summary>
    public interface IVector3D
    {
        double X { get; }
        double Y { get; }
        double Z { get; }
    }
}
