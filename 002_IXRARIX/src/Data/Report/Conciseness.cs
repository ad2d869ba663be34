namespace IXRARIX.Data.Report
{
    /// <summary>
    /// How much of its data a table reports.
    /// </summary>
    public enum Conciseness
    {
        Full,
        Brief,
    }
}
