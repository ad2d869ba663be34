/*
 * Orders a shape list either in database order or by section area, each forward or reversed.
 */
namespace IXRARIX.Data.UI
{
    public enum ShapeDialogSortType
    {
        DatabaseOrder,
        DatabaseOrderReversed,
        AreaAscending,
        AreaDescending
    }
}
