namespace IXRARIX.Data.Report
{
    /// <summary>
    /// Text columns show their cells as written; physical columns show numbers in the current
    /// display unit of their unit type.
    /// </summary>
    public enum ColumnType
    {
        Text,
        Physical,
    }
}
