/*
 * Kinds of confinement reinforcement: ties (explicitly zero), spiral, or other.
 */
namespace IXRARIX.Design.Members.Concrete
{
    public enum ConfinmentReinfType
    {
        Ties = 0,
        Spiral,
        Other
    }

}
