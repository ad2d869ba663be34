/*
 * Mapper overload that also takes a width and a stats object to fill.
 */
using System.Collections.Generic;

namespace IXRARIX.Data.Report.ReportMapping
{
    public interface IMapperReturningStats<S> : IMapper<S> where S : class, ISprite, new()
    {
        S Mapping(IEnumerable<IImageInfo> images, IMapperStats mapperStats, int width);
    }
}
