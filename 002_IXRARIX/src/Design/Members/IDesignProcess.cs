/*
 * Runs a member's design checks and returns them as one MemberCheck.
 */
using IXRARIX.Design.Members.Results;

namespace IXRARIX.Design.Members
{
    public interface IDesignProcess
    {
        MemberCheck CalculateUnity();
    }
}
