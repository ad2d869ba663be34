using System;
using System.Threading;
using System.Threading.Tasks;

namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// A chain of threads, each stage working on what the stage before it handed to its Done callback.
    /// A change to the data cancels the running work and starts again at the first stage it touches;
    /// a cancelled stage's result is dropped, never handed on.
    /// </summary>
    public abstract class BasePipeline
    {
        /// <summary>
        /// The one progress of the pipeline; its stages report through it.
        /// </summary>
        protected readonly EventTaskProgress mProgress = new EventTaskProgress();

        // The source of the work now running, and that work.
        private CancellationTokenSource mSource;
        private Task mTask;

        public IEventTaskProgress ProgressReporter => mProgress;

        #region Levels

        /// <summary>
        /// Starts over from the first stage.
        /// </summary>
        public abstract void StartAtBegining();

        /// <summary>
        /// Starts over from the stage that reads the loads.
        /// </summary>
        public abstract void StartAtLoads();

        /// <summary>
        /// Everything the pipeline made is out of date.
        /// </summary>
        public abstract void OnAllLevelChange();

        /// <summary>
        /// What was made from the loads is out of date.
        /// </summary>
        public abstract void OnLoadLevelChange();

        /// <summary>
        /// What was made from the model is out of date; the first stage reads the model, so that is all of it.
        /// </summary>
        public virtual void OnModelChange()
        {
            OnAllLevelChange();
        }

        /// <summary>
        /// How many stages are done.
        /// </summary>
        protected abstract double Offset { get; }

        protected double ProgressLevel
        {
            get { return mProgress.Level; }
            set { mProgress.Level = value; }
        }

        protected string Status
        {
            get { return mProgress.Status; }
            set { mProgress.Status = value; }
        }

        #endregion

        #region Running

        /// <summary>
        /// True while the work last started has not finished.
        /// </summary>
        protected bool Running => mTask != null && !mTask.IsCompleted;

        /// <summary>
        /// Asks the running work to stop. Whatever it still returns is dropped.
        /// </summary>
        protected void Cancel()
        {
            mSource?.Cancel();
        }

        /// <summary>
        /// Cancels the running work, marks the new start and runs the work once the cancelled work has
        /// wound down, so two runs never share the threads or the progress.
        /// </summary>
        /// <param name="work">The stages to run, given the source that cancels them.</param>
        /// <param name="starting">Sets the level the work starts at.</param>
        protected void CancelThenStart(Func<CancellationTokenSource, Task> work, Action starting)
        {
            Cancel();
            var source = new CancellationTokenSource();
            mSource = source;
            starting();
            mTask = RunAfter(mTask, work, source);
            Observe(mTask);
        }

        /// <summary>
        /// Runs one stage: its thread works on a copy of the input, and the result goes to done unless
        /// the work was cancelled meanwhile.
        /// </summary>
        /// <returns>True when the stage succeeded, so the next stage may run.</returns>
        protected async Task<bool> Run<TInput, TResult>(BaseThread<TInput, TResult> thread, string name, Func<bool, TInput> getInput,
                                                        Action<TResult> done, CancellationTokenSource source) where TResult : IPipelineResult
        {
            Status = name;
            var result = await thread.RunAsync(name, getInput, mProgress, source.Token);
            done(result);
            return !result.TaskInfo.HasError;
        }

        private static async Task RunAfter(Task previous, Func<CancellationTokenSource, Task> work, CancellationTokenSource source)
        {
            if (previous != null)
            {
                try
                {
                    await previous;
                }
                catch (Exception)
                {
                    // Already raised through Observe.
                }
            }
            try
            {
                if (!source.IsCancellationRequested)
                {
                    await work(source);
                }
            }
            catch (OperationCanceledException) when (source.IsCancellationRequested)
            {
            }
        }

        /// <summary>
        /// Raises a fault of the work where the pipeline was started (on the dispatcher, to its crash
        /// handler) instead of losing it in the task.
        /// </summary>
        private static async void Observe(Task task)
        {
            await task;
        }

        #endregion
    }
}
