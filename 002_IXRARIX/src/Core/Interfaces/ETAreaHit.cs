namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// Where a point lies with respect to an area with holes.
    /// </summary>
    public enum ETAreaHit
    {
        NO_HIT,
        AREA_HIT,
        HOLE_HIT,
    }
}
