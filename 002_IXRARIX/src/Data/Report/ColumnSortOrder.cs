namespace IXRARIX.Data.Report
{
    /// <summary>
    /// Direction in which a table's rows are sorted on its sort column.
    /// </summary>
    public enum ColumnSortOrder
    {
        Ascending,
        Descending,
    }
}
