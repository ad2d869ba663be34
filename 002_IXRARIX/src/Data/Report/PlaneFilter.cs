/*
 * Plate planes a table can report, read through IReportTable.PlatePlaneFilter.
 */
namespace IXRARIX.Data.Report
{
    public enum PlaneFilter
    {
        MidPlane,

        TopFace,

        BottomFace,

        AllPlanes,
    }
}
