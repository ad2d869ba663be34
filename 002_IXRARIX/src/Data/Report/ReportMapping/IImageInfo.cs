/*
 * Width and height of one image to be placed.
 */
namespace IXRARIX.Data.Report.ReportMapping
{
    public interface IImageInfo
    {
        int Width { get; }
        int Height { get; }
    }
}
