/*
 * Runs a biaxial bending analysis of a concrete section and turns the outcome into an
 * AnalysisResult. The static Run builds a one-use controller from the input, and RunAnalysis
 * passes the mesh, reinforcement, concrete strength, factored loads and criteria to
 * ConcreteColumnAnalysis.Run. A reported error or a thrown exception becomes a PipelineError
 * result. Otherwise each load result is paired with its factored combination and with bar results
 * grouped per reinforcement.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Data.Load;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Utility;
using IXRARIX.Design.Members.Concrete;

namespace IXRARIX.ConcreteSection.Data.Analysis
{
	public class FEAController
	{
		/// <summary>
		/// The cancel callback is not called here; it is passed through to
		/// ConcreteColumnAnalysis.Run.
		/// </summary>
		public static AnalysisResult Run(AnalysisInput input, TaskProgress progress, Action checkForCancel)
		{
			return new FEAController(input, progress, checkForCancel).RunAnalysis();
		}

		private FEAController(AnalysisInput input, TaskProgress progress, Action checkForCancel)
		{
			// The input and its model, load manager and criteria are each checked with
			// Debugging.AssertObject before their members are copied into fields.
			Debugging.AssertObject(input, "input sent to FEAController");
            Debugging.AssertObject(input.Model, "model sent to FEAController");
            Debugging.AssertObject(input.LoadManager, "loadManager sent to FEAController");
            Debugging.AssertObject(input.Criteria, "modelCriteria sent to FEAController");
            Debugging.AssertObject(progress, "progress sent to FEAController");
            Debugging.AssertObject(checkForCancel, "checkForCancel sent to FEAController");

            mModel = input.Model;
            mLoadManager = input.LoadManager;
            mModelCriteria = input.Criteria;
            mProgress = progress;
            mCheckForCancel = checkForCancel;
		}

		#region RunAnalysis

		private AnalysisResult RunAnalysis() 
        {
            mProgress.StartNew("Biaxial Bending Analysis");
            mProgress.ReportProgress("Analyzing Section",0);
            // Reset in the finally block runs on success, on a reported error and on an exception
            // alike, so the progress set up here is cleared whatever the outcome.
            mProgress.Cycle = true;

            try
            {
                var concreteResult = ConcreteColumnAnalysis.Run
                                    (
                                        mModel.Boundary.MeshArea,
                                        mModel.Mesh,
                                        mModel.Reinforcement,
                                        mModel.Concrete.Fc,
                                        mLoadManager.FactoredLoads,
                                        mModelCriteria.SliceCount,
                                        mModelCriteria.SlicePoints,
                                        mModelCriteria.Epso,
                                        mModelCriteria.Epsu,
                                        mModelCriteria.MaximumStressFactor,
                                        mModelCriteria.Gamma,
                                        mModelCriteria.FailureStrain,
                                        mModelCriteria.StrengthReduction,
                                        mModelCriteria.TransverseReinforcement,
                                        mModelCriteria.RelativeTolerance,
                                        mModelCriteria.AbsoluteForceTolerance,
                                        mModelCriteria.AbsoluteMomentTolerance,
                                        mCheckForCancel
                                    );

                // A non-null Error takes precedence over any partial results: the message is
                // prefixed and no cases are built.
                return concreteResult.Error != null
                              ? new AnalysisResult(new PipelineError("Concrete Analysis Failed: " + concreteResult.Error, Enumerable.Empty<string>()))
                              : FinalResult(concreteResult);
            }
            catch (Exception e)
            {
                // Any exception is returned as a PipelineError carrying the exception's messages
                // instead of propagating to the caller.
                return new AnalysisResult(new PipelineError("Analysis failed unexpectedly.", e.GetExceptionMessages()));
            }
            finally
            {
                mProgress.Reset();
            }

		}

		private AnalysisResult FinalResult(Data.Analysis.ConcreteColumnAnalysis.Result results) 
        {
            var cases = ResultCases(results);

            return new AnalysisResult
            (
                cases,
                results.Diagrams,
                results.UncrackedResults, 
                results.CrackedResults, 
                results.InitialStiffness,
                results.Warnings
            );
		}

		private IEnumerable<ResultCase> ResultCases(Data.Analysis.ConcreteColumnAnalysis.Result results)
		{
			var tag = 0;

            // Cases follow the order of LoadResults. Because tag is captured by the lambda, the
            // first case projected gets 0, the next 1 and so on. Select is lazy, so the numbers
            // are handed out as the sequence is enumerated.
            return results.LoadResults.Select
				(
					result => new ResultCase(tag++, 
						FindCombo(result.Load.CaseID), 
						result.Load,
						RebarResults(result), 
						new ConcreteResult(mModel.Areas, result)
					)
				);
		}

		private IEnumerable<ReinforcementResult> RebarResults(LoadResult results)
		{
			// GroupJoin keeps every reinforcement in model order and gives it the bars whose
			// Plate.Owner equals its ID. Reinforcement with no matching bar gets an empty group,
			// and bars matching no reinforcement are left out.
			return mModel.Reinforcement.GroupJoin
				(
					results.Bars, 
					r => r.ID, 
					b => b.Plate.Owner, 
					(r, b) => new ReinforcementResult(r, b)
				);
		}

		private FactoredCombination FindCombo(int id)
		{
			// Returns null when no factored combination has the load's case ID, so ResultCase may
			// receive a null combination.
			return mLoadManager.FactoredCombinations.FirstOrDefault(c => c.ID == id);
		}

		#endregion

		private readonly IReadonlyModel mModel;
        private readonly IReadonlyLoadManager mLoadManager;
		private readonly Criteria mModelCriteria;
		private readonly TaskProgress mProgress;
		private readonly Action mCheckForCancel;

	}
}
