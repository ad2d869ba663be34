namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// The way an arc turns from its start to its end, seen from +Z.
    /// </summary>
    public enum Sweep
    {
        Clockwise,
        CounterClockwise
    }
}
