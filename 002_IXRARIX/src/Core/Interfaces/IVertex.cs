namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// A model vertex that area boundaries are built from.
    /// </summary>
    public interface IVertex : IPoint3D
    {
    }
}
