/*
 * Settable counters that a canvas fills in when GetStatistics is called.
 */
namespace IXRARIX.Data.Report.ReportMapping
{
    public interface ICanvasStats
    {
        int RectangleAddAttempts { get; set; }
        int NbrCellsGenerated { get; set; }
        int LowestFreeHeightDeficit { get; set; }
    }
}
