using System.Linq;
using System.Threading;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Pipeline
{
    /// <summary>
    /// Runs the section analysis on a thread of its own, over a copy of the model, the loads and
    /// the criteria, so the program stays responsive while it works.
    /// </summary>
    class AnalysisThread : BaseThread<AnalysisInput, AnalysisResult>
    {
        // Only one analysis runs at a time.
        private static readonly AnalysisThread sInstance = new AnalysisThread();

        public static AnalysisThread Instance { get { return sInstance; } }

        private AnalysisThread()
        {
        }

        protected override AnalysisResult Work(AnalysisInput copy, EventTaskProgress progress, CancellationToken token)
        {
            Debugging.AssertObject(copy, "copy sent to AnalysisThread");
            AnalysisResult result = FEAController.Run(copy, progress, () => token.ThrowIfCancellationRequested());
            token.ThrowIfCancellationRequested();
            return result;
        }

        /// <summary>
        /// The results were made from copies: their combinations, bars and areas are swapped for the
        /// live ones with the same IDs.
        /// </summary>
        protected override void FixReferences(AnalysisResult result, AnalysisInput data)
        {
            foreach (var rc in result.Results)
            {
                rc.Parent = data.LoadManager.FactoredCombinations.FirstOrDefault(c => c.ID == rc.Parent?.ID);
                foreach (var bar in rc.ReinforcementResults)
                {
                    bar.SetRebar(data.Model.Reinforcement.First(r => r.ID == bar.Reinforcement.ID));
                }
                rc.ConcreteResult.SetAreas(data.Model.Areas);
            }
        }

        protected override AnalysisResult MakeFaultedTask(PipelineError error)
        {
            return new AnalysisResult(error);
        }
    }
}
