namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// A straight segment between two points.
    /// </summary>
    public interface ILine3D
    {
        IPoint3D StartPoint { get; }
        IPoint3D EndPoint { get; }
        double Length { get; }
    }
}
