using IXRARIX.Core;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Utility;
using IXRARIX.ConcreteSection.Data.Meshing;
using System.Linq;
using System.Threading;
namespace IXRARIX.ConcreteSection.Data.Pipeline
{
    /// <summary>
    /// A responsible for letting the mesher be executed on a different
    /// thread so the main GUI is not slugishly waiting for calculations.
    /// </summary>
    class MeshingThread : BaseThread<MeshingInput, MeshingResult>
    {
        // create static instance so only one can exist in the system at any given time.
        private static readonly MeshingThread sInstance = new MeshingThread();
        /// <summary>
        /// Static global access to singleton instance.
        /// </summary>
        public static MeshingThread Instance { get { return sInstance; } }
        /// <summary>
        /// Constructor that is hidden from external access.  Class is singleton.
        /// </summary>
        private MeshingThread()
        {
        }
        // Used to pass meshing work to backend to protect singleton.
        protected override MeshingResult Work(MeshingInput copy, EventTaskProgress progress, CancellationToken token)
        {
            // The work receives a copy of the input, so the mesher does not touch project data
            // that the interface thread can still change.
            Debugging.AssertObject(copy, "copy sent to DoMeshingWork");
            // The callback lets the mesher check for cancellation at its own checkpoints instead
            // of only once it finishes.
            MeshingResult result = MeshController.RunMesher(copy, progress, () => token.ThrowIfCancellationRequested());
            // A final check stops a result from being returned when cancellation was requested
            // during the last stretch of meshing.
            token.ThrowIfCancellationRequested();
            return result;
        }
        // Do not do anything as the references are already in the section.
        protected override void FixReferences(MeshingResult result, MeshingInput data)
        {
        }
        // Make a faulty one
        protected override MeshingResult MakeFaultedTask(PipelineError error)
        {
            // A faulted run still returns a MeshingResult, carrying the error instead of a mesh.
            return new MeshingResult(error);
        }
    }
}
