using IXRARIX.Core.Interfaces;

namespace IXRARIX.Core.Engineering.Plate
{
    /// <summary>
    /// A flat plate element; its annotation sits at its centroid.
    /// </summary>
    public interface IPlate
    {
        IPoint3D Centroid { get; }
    }
}
