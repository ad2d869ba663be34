using IXRARIX.Core;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using System;
using System.Threading;
using System.Threading.Tasks;
namespace IXRARIX.ConcreteSection.Data.Pipeline
{
    /// <summary>
    /// This is the pipeline for Analysis. It runs meshing and analysis, etc.
    /// </summary>
    internal class AnalysisPipeline : BasePipeline
    {
        // This is how far along we have gotten in the pipeline.
        private enum State
        {
            /// <summary>
            /// The numeric order Meshing = 0, Analysis = 1, Done = 2 is used directly as the
            /// progress value through Offset, so reordering or inserting members changes the
            /// reported progress.
            /// </summary>
            Meshing,
            Analysis,
            Done,
        }

        // The current State of the pipeline.
        private State mLevel;
        // The original project data needed to do the analysis.
        private Project mProject;
        /// <summary>
        /// Constructor of an AnalysisPipeline.
        /// The AnalysisPipleine will go from the beginning to whatever level it must.
        /// </summary>
        /// <param name="project">The project used by the pipeline.</param>
        public AnalysisPipeline(Project project)
        {
            // A new pipeline always starts at the meshing level, so IntoLoadWork is false until
            // meshing has finished.
            mLevel = State.Meshing;
            mProject = project;
        }
        /// <summary>
        /// Sets where the pipeline is cancelled depending on the current pipeline level. This
        /// is for when the entire pipeline is cancelled.
        /// </summary>
        public override void OnAllLevelChange()
        {
            // Cancelling the whole pipeline drops it back to meshing, because the mesh it would
            // have produced may no longer match the project.
            Cancel();
            SetMeshingLevel("Canceled");
        }
        /// <summary>
        /// Sets where the pipeline is cancelled depending on the current pipeline level. This
        /// is for when the pipeline is cancelled only starting at an analysis or below point.
        /// </summary>
        public override void OnLoadLevelChange()
        {
            // While meshing is still in progress a loads-only change does not cancel anything; the
            // running full pass will reach the analysis step with the current loads anyway.
            if (IntoLoadWork)
            {
                Cancel();
                SetLoadLevel("Canceled");
            }
        }
        /// <summary>
        /// Assumes that the analysis is done.
        /// </summary>
        public void AssumeAnalysisDone()
        {
            // Any running work is stopped first so a late completion cannot move the level back
            // after it is forced to Done.
            Cancel();
            // make sure it is done.
            mLevel = State.Done;
            // Done is 2, so the progress is set to its final value without running either step.
            ProgressLevel = Offset;
        }

        /// <summary>
        /// Starts at the beginning of the pipeline.
        /// </summary>
        public override void StartAtBegining()
        {
            // Starting from the beginning cancels any running work before the full
            // meshing-then-analysis task is launched.
            CancelThenStart(source => DoAllAsyncWork(source), () => SetMeshingLevel("Starting"));
        }
        /// <summary>
        /// Starts at Loads definition in analysis.
        /// </summary>
        public override void StartAtLoads()
        {
            // if this is not running or we are into analysis work
            if (Running == false || IntoLoadWork == true)
            {
                // without a finished mesh the whole pipeline has to run again.
                if (IntoLoadWork == false)
                {
                    StartAtBegining();
                    return;
                }
                // cancel whatever is happening now and go at it.
                CancelThenStart(source => DoLoadAsyncWork(source), () => SetLoadLevel("Starting"));
            }
        }
        /// <summary>
        /// Gets how far along we have gone in the percentage.
        /// </summary>
        protected override double Offset
        {
            // The enum value is the number of completed steps, so Meshing gives 0, Analysis gives
            // 1 and Done gives 2.
            get { return (int)mLevel; }
        }
        /// <summary>
        /// Is the level of this the second load work.
        /// </summary>
        private bool IntoLoadWork
        {
            // Loads-only work needs an existing mesh, which holds only once the level has reached
            // Analysis or Done.
            get { return mLevel == State.Analysis || mLevel == State.Done; }
        }
        /// <summary>
        /// Sets the level for meshing and where the stuff is in the status.
        /// </summary>
        /// <param name="status">The current status.</param>
        private void SetMeshingLevel(string status)
        {
            // just set this.
            mLevel = State.Meshing;
            // The level is set before Offset is read, so the progress shown matches the new level.
            ProgressLevel = Offset;
            Status = status;
        }
        /// <summary>
        /// Sets a level for the loads. Nothing is done with the meshing.
        /// </summary>
        /// <param name="status">The current status.</param>
        private void SetLoadLevel(string status)
        {
            // just set this
            mLevel = State.Analysis;
            ProgressLevel = Offset;
            Status = status;
        }
        /// <summary>
        /// Sets that the last part is done.
        /// </summary>
        private void SetDoneLevel()
        {
            // just set this
            mLevel = State.Done;
            ProgressLevel = Offset;
            Status = "Done";
        }
        /// <summary>
        /// This is the main driver of doing all pipeline work.
        /// </summary>
        /// <param name="source"></param>
        /// <returns>The task for doing all the work.</returns>
        private async Task DoAllAsyncWork(CancellationTokenSource source)
        {
            // The same token is checked between steps so a cancel that arrives while a step
            // finishes stops the next step from starting.
            var token = source.Token;
            try
            {
                token.ThrowIfCancellationRequested();
                // this progress is so we have some feedback, when communicating
                // to the main, that status are of an active pipeline.
                mProgress.StartNew("Starting Analysis Pipeline");
                // Meshing sets the level without resetting progress; progress is changed only by
                // the Set*Level methods and AssumeAnalysisDone.
                mLevel = State.Meshing;
                var result = await Meshing(source);
                // Analysis runs only when meshing reports success; on failure the level stays at
                // Meshing and Done is never set.
                if (result == true)
                {
                    token.ThrowIfCancellationRequested();
                    // The level moves to Analysis only after meshing succeeds, so IntoLoadWork
                    // becomes true only once a mesh exists.
                    mLevel = State.Analysis;
                    if (await Analysis(source))
                    {
                        token.ThrowIfCancellationRequested();
                        // Done is set only after both steps succeed and no cancellation was
                        // requested after the analysis returned.
                        SetDoneLevel();
                    }
                }
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                // The progress is reset on success, failure and cancellation alike, so no stale
                // status stays active.
                mProgress.Reset();
            }
        }
        /// <summary>
        /// This is the main driver of doing only the loads portions of the pipeline. It uses the already available
        /// sections to do whatever it needs. The source is the cancelled pipleline. If you had to cancel, you should
        /// create a new one.
        /// </summary>
        /// <param name="source">The source for cancelation.</param>
        /// <returns>The task for doing the work needed.</returns>
        private async Task DoLoadAsyncWork(CancellationTokenSource source)
        {
            var token = source.Token;
            try
            {
                token.ThrowIfCancellationRequested();
                // this progress is so we have some feedback, when communicating
                // to the main, that status are of an active pipeline.
                mProgress.StartNew("Starting Analysis Pipeline");
                // Meshing is skipped here; this path relies on the mesh already held by the
                // project from an earlier pass.
                mLevel = State.Analysis;
                if (await Analysis(source))
                {
                    token.ThrowIfCancellationRequested();
                    SetDoneLevel();
                }
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                mProgress.Reset();
            }
        }
        /// <summary>
        /// Runs the meshing portion of the thread.
        /// </summary>
        /// <param name="source">The source to know whether it was cancelled.</param>
        /// <returns>The task used to signal when the states change.</returns>
        private async Task<bool> Meshing(CancellationTokenSource source)
        {
            // The meshing input is taken from the project through GetMeshingInput, and the result
            // is handed back through MeshingDone.
            return await Run(MeshingThread.Instance, "Meshing", mProject.GetMeshingInput, mProject.MeshingDone, source);
        }
        /// <summary>
        /// Runs the Analysis portion of the thread.
        /// </summary>
        /// <param name="source">The source to know whether it was cancelled.</param>
        /// <returns>The task used to signal when the states change.</returns>
        private async Task<bool> Analysis(CancellationTokenSource source)
        {
            // Analysis uses the same Run path as meshing, but with the analysis singleton and the
            // project's analysis callbacks.
            return await Run(AnalysisThread.Instance, "FEA Analysis", mProject.GetAnalysisInput, mProject.AnalysisDone, source);
        }
    }
}
