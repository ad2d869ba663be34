using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// The outcome of a pipeline task: an error, or the warnings of a finished run, and its log.
    /// </summary>
    public class TaskInfo
    {
        /// <summary>
        /// A failed task.
        /// </summary>
        public TaskInfo(PipelineError error)
            : this(error, ImmutableList<string>.Empty, null)
        {
        }

        /// <summary>
        /// A finished task with any warnings it raised.
        /// </summary>
        public TaskInfo(IEnumerable<string> warnings)
            : this(null, warnings.ToImmutableList(), null)
        {
        }

        private TaskInfo(PipelineError error, ImmutableList<string> warnings, PipelineLog log)
        {
            Error = error;
            Warnings = warnings;
            Log = log;
        }

        public PipelineError Error { get; }

        public bool HasError => Error != null;

        public ImmutableList<string> Warnings { get; }

        public bool HasWarning => Warnings.Any();

        /// <summary>
        /// Null until the thread that ran the task attaches its log.
        /// </summary>
        public PipelineLog Log { get; }

        /// <summary>
        /// The warnings as one text, a line each.
        /// </summary>
        public string CombinedWarning()
        {
            return string.Join("\n", Warnings);
        }

        public TaskInfo WithLog(PipelineLog log)
        {
            return new TaskInfo(Error, Warnings, log);
        }
    }
}
