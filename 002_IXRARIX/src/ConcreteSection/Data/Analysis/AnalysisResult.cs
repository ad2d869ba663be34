/*
 * Carries the outcome of a concrete section analysis through the pipeline in one of two states.
 * The error constructor leaves every data field null and builds TaskInfo from the PipelineError.
 * The success constructor asserts its five data arguments, copies the sequences into immutable
 * lists and builds TaskInfo from the warnings. Attaching a log returns a new instance through the
 * private copy constructor instead of changing this one.
 */
using System.Collections.Generic;
using System.Collections.Immutable;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Analysis
{
    public class AnalysisResult : IPipelineResult
    {
        private readonly ImmutableList<ResultCase> mResults;
        private readonly ImmutableList<IDiagram> mDiagrams;
        private readonly UncrackedResults mUncrackedResults;
        private readonly CrackedResults mCrackedResults;
        private readonly InitialStiffness mInitialStiffness;
        private readonly TaskInfo mTaskInfo;

        public ImmutableList<ResultCase> Results => mResults;

        public ImmutableList<IDiagram> Diagrams => mDiagrams;

        public UncrackedResults UncrackedResults => mUncrackedResults;

        public CrackedResults CrackedResults => mCrackedResults;

        public InitialStiffness InitialStiffness => mInitialStiffness;

        public TaskInfo TaskInfo => mTaskInfo;

        /// <summary>
        /// Failure state: Results, Diagrams and the three result objects are all null here, so
        /// callers must check TaskInfo before reading them.
        /// </summary>
        public AnalysisResult(PipelineError error)
        {
            Debugging.AssertObject(error, "error sent to AnalysisResult");

            mResults = null;
            mDiagrams = null;
            mUncrackedResults = null;
            mCrackedResults = null;
            mInitialStiffness = null;
            mTaskInfo = new TaskInfo(error);
        }

        /// <summary>
        /// Only warnings is not asserted, and it goes straight to TaskInfo. Results and diagrams
        /// are copied into immutable lists, so later changes to the caller's collections do not
        /// reach this object.
        /// </summary>
        public AnalysisResult(IEnumerable<ResultCase> results, IEnumerable<IDiagram> diagrams, UncrackedResults uncrackedResults,
                              CrackedResults crackedResults, InitialStiffness initialStiffness,
                              IEnumerable<string> warnings)
        {
            Debugging.AssertObject(results, "results sent to AnalysisResult");
            Debugging.AssertObject(diagrams, "diagrams sent to AnalysisResult");
            Debugging.AssertObject(uncrackedResults, "uncrackedResults sent to AnalysisResult");
            Debugging.AssertObject(crackedResults, "crackedResults sent to AnalysisResult");
            Debugging.AssertObject(initialStiffness, "initialStiffness sent to AnalysisResult");

            mResults = results.ToImmutableList();
            mDiagrams = diagrams.ToImmutableList();
            mUncrackedResults = uncrackedResults;
            mCrackedResults = crackedResults;
            mInitialStiffness = initialStiffness;
            mTaskInfo = new TaskInfo(warnings);
        }

        /// <summary>
        /// Explicit implementation, reachable only through an IPipelineResult reference. The
        /// returned object shares every data field with this one and differs only in its TaskInfo.
        /// </summary>
        IPipelineResult IPipelineResult.WithLog(PipelineLog log)
        {
            return new AnalysisResult(this, TaskInfo.WithLog(log));
        }

        /// <summary>
        /// Copies the lists and result objects by reference. In the error state it copies the nulls
        /// as well.
        /// </summary>
        private AnalysisResult(AnalysisResult result, TaskInfo info)
        {
            mResults = result.Results;
            mDiagrams = result.Diagrams;
            mUncrackedResults = result.UncrackedResults;
            mCrackedResults = result.CrackedResults;
            mInitialStiffness = result.InitialStiffness;
            mTaskInfo = info;
        }
    }
}
