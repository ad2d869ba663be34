namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// What a pipeline thread hands to its Done callback: its own data plus the task info.
    /// </summary>
    public interface IPipelineResult
    {
        TaskInfo TaskInfo { get; }

        /// <summary>
        /// The same result with the thread's log attached to its task info.
        /// </summary>
        IPipelineResult WithLog(PipelineLog log);
    }
}
