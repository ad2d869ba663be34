using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;

namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// One stage of a pipeline. Its work runs on a thread of its own over a copy of the input, so the
    /// user interface stays responsive and may go on changing the live data meanwhile.
    /// </summary>
    /// <typeparam name="TInput">What the stage works on, taken from the project.</typeparam>
    /// <typeparam name="TResult">What the stage hands to its Done callback.</typeparam>
    public abstract class BaseThread<TInput, TResult> where TResult : IPipelineResult
    {
        /// <summary>
        /// Runs the stage. The input is copied on the calling thread and the result comes back on it.
        /// A failure comes back as a faulted result; a cancel ends in an OperationCanceledException,
        /// so a result that has gone stale is never returned.
        /// </summary>
        /// <param name="name">The stage's name, for the log and for errors.</param>
        /// <param name="getInput">Gives the input: a copy when passed true, the live data when false.</param>
        public async Task<TResult> RunAsync(string name, Func<bool, TInput> getInput, EventTaskProgress progress, CancellationToken token)
        {
            var log = PipelineLog.Empty.Add(name + " started.");
            var watch = Stopwatch.StartNew();
            TResult result;
            try
            {
                var copy = getInput(true);
                result = await Task.Factory.StartNew(() => Work(copy, progress, token), token, TaskCreationOptions.LongRunning, TaskScheduler.Default);
            }
            catch (OperationCanceledException) when (token.IsCancellationRequested)
            {
                throw;
            }
            catch (Exception e)
            {
                result = MakeFaultedTask(new PipelineError(name + " failed unexpectedly.", Messages(e)));
            }
            // A cancel that came while the work finished still drops its result.
            token.ThrowIfCancellationRequested();
            var error = result.TaskInfo.Error;
            if (error == null)
            {
                // The result was made from the copy; point it back at the live data.
                FixReferences(result, getInput(false));
            }
            log = log.Add($"{name} {(error == null ? "finished" : "failed: " + error.Heading)} after {watch.Elapsed.TotalSeconds:0.###} s.");
            return (TResult)result.WithLog(log);
        }

        /// <summary>
        /// The stage's work, on its own thread. It should check the token at its own checkpoints.
        /// </summary>
        protected abstract TResult Work(TInput copy, EventTaskProgress progress, CancellationToken token);

        /// <summary>
        /// Points a result made from a copy of the input at the live data.
        /// </summary>
        protected abstract void FixReferences(TResult result, TInput data);

        /// <summary>
        /// A result carrying the error instead of data.
        /// </summary>
        protected abstract TResult MakeFaultedTask(PipelineError error);

        private static IEnumerable<string> Messages(Exception e)
        {
            for (; e != null; e = e.InnerException)
            {
                yield return e.Message;
            }
        }
    }
}
