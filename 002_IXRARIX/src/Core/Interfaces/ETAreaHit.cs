namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// Where a point falls for an area: outside, on the area (its boundary included), or in one
    /// of its holes.
    /// </summary>
    public enum ETAreaHit
    {
        NO_HIT,
        AREA_HIT,
        HOLE_HIT
    }
}
