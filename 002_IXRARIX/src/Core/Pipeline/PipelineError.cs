using System.Collections.Generic;
using System.Collections.Immutable;

namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// Why a pipeline task failed: a one-line heading and the lines of detail behind it.
    /// </summary>
    public class PipelineError
    {
        public PipelineError(string heading, IEnumerable<string> details)
        {
            Heading = heading;
            Details = details.ToImmutableList();
        }

        public string Heading { get; }

        public ImmutableList<string> Details { get; }

        /// <summary>
        /// The heading followed by one line per detail.
        /// </summary>
        public string Print()
        {
            return string.Join("\n", Details.Insert(0, Heading));
        }
    }
}
