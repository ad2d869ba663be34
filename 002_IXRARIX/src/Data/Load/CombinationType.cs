namespace IXRARIX.Data.Load
{
    /// <summary>
    /// What a factored combination is designed for. Stored in project files as an Int32, so the
    /// numbers are fixed.
    /// </summary>
    public enum CombinationType
    {
        Strength = 0,
        Allowable = 1,
        NoDesign = 2,
        Deflections = 3,
        AllowableAndDeflections = 4
    }
}
