/*
 * Arranges images into one sprite; new() lets implementations create it.
 */
using System.Collections.Generic;

namespace IXRARIX.Data.Report.ReportMapping
{
    public interface IMapper<S> where S : class, ISprite, new()
    {
        S Mapping(IEnumerable<IImageInfo> images);
    }
}
