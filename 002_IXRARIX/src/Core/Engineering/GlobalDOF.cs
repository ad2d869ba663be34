namespace IXRARIX.Core.Engineering
{
    /// <summary>
    /// A degree of freedom in the global axes: the three displacements and the three rotations.
    /// </summary>
    public enum GlobalDOF
    {
        DX,
        DY,
        DZ,
        RX,
        RY,
        RZ
    }
}
