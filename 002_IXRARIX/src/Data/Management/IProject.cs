using IXRARIX.Core.Pipeline;

namespace IXRARIX.Data.Management
{
    /// <summary>
    /// The background work of a project (meshing, analysis and the rest) as the controller drives
    /// it, and the taking over of work another copy of the project has done.
    /// </summary>
    public interface IProject
    {
        /// <summary>
        /// Drops all results and runs the work again from the start.
        /// </summary>
        void RestartAllWork();

        /// <summary>
        /// Stops the work and drops all results.
        /// </summary>
        void BlastAllWork();

        /// <summary>
        /// Stops the work in progress.
        /// </summary>
        void StopAllWork();

        /// <summary>
        /// Takes over the work of other up to the design; the model of both is the same.
        /// </summary>
        void JumpToDesign(IProject other);

        /// <summary>
        /// Takes over all the work of other; the model and design of both are the same.
        /// </summary>
        void JumpAll(IProject other);

        IEventTaskProgress Progress { get; }
    }
}
