namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// The coordinates a project's points are shown and typed in: Cartesian, polar about the X,
    /// Y or Z axis, or spherical.
    /// </summary>
    public enum DefaultCoordinateSystem
    {
        Cartesian,
        PolarX,
        PolarY,
        PolarZ,
        Spherical,
    }
}
