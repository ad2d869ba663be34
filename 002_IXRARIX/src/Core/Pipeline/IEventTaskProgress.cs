using System;

namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// A pipeline's progress as the user interface watches it. Changed may be raised on a worker thread.
    /// </summary>
    public interface IEventTaskProgress
    {
        event EventHandler Changed;

        string Name { get; }

        string Message { get; }

        double Fraction { get; }

        bool Cycle { get; }

        bool IsActive { get; }

        /// <summary>
        /// The number of pipeline stages already done.
        /// </summary>
        double Level { get; }

        /// <summary>
        /// The pipeline's own status, such as "Starting", "Canceled" or "Done".
        /// </summary>
        string Status { get; }
    }
}
