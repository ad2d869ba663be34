/*
 * Fixes each member design type to an explicit integer, so reordering the members keeps their
 * numbers.
 */
namespace IXRARIX.Design.Members
{
    public enum MemberDesignType
    {
        ConcreteColumn = 0,
        ConcreteBeam = 1,
        Generic = 2,
        ColdForm = 3,
        Wood = 4,
        Steel = 5,
        Aluminum = 6,
    }
}
