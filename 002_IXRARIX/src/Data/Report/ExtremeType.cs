namespace IXRARIX.Data.Report
{
    /// <summary>
    /// Whether a cell holds its column's highest or lowest value.
    /// </summary>
    public enum ExtremeType
    {
        None,
        High,
        Low,
    }
}
