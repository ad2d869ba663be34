/*
 * Contract to raise a modification warning and expose the vertical direction.
 */
using CLG = IXRARIX.Core.Interfaces;

namespace IXRARIX.Data.Management
{
    public interface IController
    {
        void SetModificationWarning();
        CLG.Cartesian VerticalDirection { get; }
    };
}
