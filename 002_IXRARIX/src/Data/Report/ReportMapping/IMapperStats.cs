/*
 * Counters for a mapping run; the two canvas counters match ICanvasStats property names.
 */
namespace IXRARIX.Data.Report.ReportMapping
{
    public interface IMapperStats
    {
        int CandidateSpriteFails { get; set; }
        int CandidateSpritesGenerated { get; set; }
        int CanvasRectangleAddAttempts { get; set; }
        int CanvasNbrCellsGenerated { get; set; }
    }
}
