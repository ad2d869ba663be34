using System.Collections.Generic;

using IXRARIX.Core.Pipeline;

namespace IXRARIX.ConcreteSection.Data.Meshing
{
    /// <summary>
    /// What the meshing thread hands to the project: the mesh, or the error that stopped it.
    /// </summary>
    public class MeshingResult : IPipelineResult
    {
        public MeshingResult(PipelineError error)
        {
            TaskInfo = new TaskInfo(error);
        }

        public MeshingResult(MeshData mesh, IEnumerable<string> warnings)
        {
            Mesh = mesh;
            TaskInfo = new TaskInfo(warnings);
        }

        private MeshingResult(MeshData mesh, TaskInfo info)
        {
            Mesh = mesh;
            TaskInfo = info;
        }

        /// <summary>
        /// Null when meshing failed.
        /// </summary>
        public MeshData Mesh { get; }

        public TaskInfo TaskInfo { get; }

        IPipelineResult IPipelineResult.WithLog(PipelineLog log)
        {
            return new MeshingResult(Mesh, TaskInfo.WithLog(log));
        }
    }
}
