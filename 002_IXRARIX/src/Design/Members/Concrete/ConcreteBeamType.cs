/*
 * Names the three concrete beam section forms: tee, spandrel and plain rectangle.
 */
namespace IXRARIX.Design.Members.Concrete
{
    public enum ConcreteBeamType
    {
        Tee,
        Spandrel,
        Rectangle,
    }
}
