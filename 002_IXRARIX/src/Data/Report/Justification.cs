/*
 * Horizontal alignment of column text, as read from ITableColumn.Justification.
 */
namespace IXRARIX.Data.Report
{
    public enum Justification
    {
        Left,
        Center,
        Right,
    }
}
