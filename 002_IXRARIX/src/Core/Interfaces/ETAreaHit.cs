namespace IXRARIX.Core.Interfaces
{
    /// <summary>
<<<<<<< HEAD
<<<<<<< HEAD
    /// Where a point lies with respect to an area with holes.
=======
    /// Where a point falls for an area: outside, on the area (its boundary included), or in one
    /// of its holes.
>>>>>>> rep
=======
    /// Where a point lies with respect to an area with holes.
>>>>>>> mainwin
    /// </summary>
    public enum ETAreaHit
    {
        NO_HIT,
        AREA_HIT,
<<<<<<< HEAD
<<<<<<< HEAD
        HOLE_HIT,
=======
        HOLE_HIT
>>>>>>> rep
=======
        HOLE_HIT,
>>>>>>> mainwin
    }
}
