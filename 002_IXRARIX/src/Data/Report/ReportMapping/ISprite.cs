/*
 * A composed image with overall size and area, to which mapped images are added one at a time.
 */
using System.Collections.Generic;

namespace IXRARIX.Data.Report.ReportMapping
{
    public interface ISprite
    {
        int Width { get; }
        int Height { get; }
        int Area { get; }
        List<IMappedImageInfo> MappedImages { get; }

        void AddMappedImage(IMappedImageInfo mappedImage);
    }
}
