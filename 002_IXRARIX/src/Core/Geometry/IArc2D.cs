namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// A piece of a shape's edge in plan: a circular arc.
    /// </summary>
    public interface IArc2D
    {
    }
}
