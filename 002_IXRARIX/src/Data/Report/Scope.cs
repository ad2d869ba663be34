/*
 * Two scopes: table-wide, or one object at a time.
 */
namespace IXRARIX.Data.Report
{
    public enum Scope
    {
        TableWide,
        ByObject,
    }
}
