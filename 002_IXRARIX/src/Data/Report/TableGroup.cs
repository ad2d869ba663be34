/*
 * Categories a report table belongs to, read through IReportTable.Group.
 */
namespace IXRARIX.Data.Report
{
    public enum TableGroup
    {
        Model,
        Loads,
        Project,
        Results,
        Design,
        Graphic,
        Core,
    }
}
