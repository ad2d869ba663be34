/*
 * An image's size paired with the X, Y position it was given.
 */
namespace IXRARIX.Data.Report.ReportMapping
{
    public interface IMappedImageInfo
    {
        int X { get; }
        int Y { get; }
        IImageInfo ImageInfo { get; }
    }
}
