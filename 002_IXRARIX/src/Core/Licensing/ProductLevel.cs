namespace IXRARIX.Core.Licensing
{
    /// <summary>
    /// The level of a licence, lowest first: a feature of one level is available at every level above it.
    /// </summary>
    public enum ProductLevel
    {
        None,
        Standard,
        Professional,
    }
}
