namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// Which global axis a direction runs along; Skewed when it runs along none of them.
    /// </summary>
    public enum VectorDirection
    {
        PlusX,
        MinusX,
        PlusY,
        MinusY,
        PlusZ,
        MinusZ,
        Skewed
    }
}
