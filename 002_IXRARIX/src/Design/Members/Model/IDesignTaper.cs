/*
 * Copies itself and yields the tapered section at a given offset along the member.
 */
using IXRARIX.Data.Shapes;

namespace IXRARIX.Design.Members.Model
{
    public interface IDesignTaper
    {
        IDesignTaper Clone();

        ISection TaperedShape(double offset);
    }
}
