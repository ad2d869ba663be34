namespace IXRARIX.Core.Interfaces
{
    /// <summary>
<<<<<<< HEAD
    /// Where a point lies with respect to an area with holes.
=======
    /// Where a point falls for an area: outside, on the area (its boundary included), or in one
    /// of its holes.
>>>>>>> rep
    /// </summary>
    public enum ETAreaHit
    {
        NO_HIT,
        AREA_HIT,
<<<<<<< HEAD
        HOLE_HIT,
=======
        HOLE_HIT
>>>>>>> rep
    }
}
