/*
 * Places rectangles on a canvas of set dimensions, returning whether each fitted and its offsets,
 * and passes counters to a caller-supplied stats object.
 */
namespace IXRARIX.Data.Report.ReportMapping
{
    public interface ICanvas
    {
        int UnlimitedSize { get; }

        void SetCanvasDimensions(int canvasWidth, int canvasHeight);

        bool AddRectangle(int rectangleWidth, int rectangleHeight, out int rectangleXOffset, out int rectangleYOffset, out int lowestFreeHeightDeficit);

        void GetStatistics(ICanvasStats canvasStats);
    }
}
