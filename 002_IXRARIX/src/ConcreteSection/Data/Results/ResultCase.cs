/*
 * Holds the results of one analysed load combination: its tag, the parent combination, the section
 * demand, the bar results and the concrete result. The union of all results and the extremes are
 * built lazily on first access, then cached. Deep cloning looks up the parent by ID in the given
 * reference and deep-clones each bar and concrete result, while the demand is carried over as is.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Data.Load;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Results
{
	public class ResultCase
	{
		private readonly Lazy<HashSet<Result>> mAllResults;
		private readonly Lazy<Extremes> mExtremes;

		public ResultCase(int tag, FactoredCombination combo, SectionLoad demands,
			IEnumerable<ReinforcementResult> reinforcement, ConcreteResult concrete)
		{
			mTag = tag;
			Parent = combo;
			mDemand = demands;
			mReinforcementResults = reinforcement.ToImmutableList();
			mConcreteResult = concrete;
			// BuildAll runs only when Results or Contains is first used.
			mAllResults = new Lazy<HashSet<Result>>(BuildAll);
			// Extremes receives this instance, so it reads the case's state at first access, not
			// at construction.
			mExtremes = new Lazy<Extremes>(() => new Extremes(this));
		}

		public ResultCase DeepClone(IReadReference reference)
		{
			return new ResultCase(this, reference);
		}

		private ResultCase(ResultCase toClone, IReadReference reference)
		{
			mTag = toClone.Tag;
			// The clone points at the combination found in the reference under the same ID, not at
			// the original's parent.
			Parent = reference.FindObjectByID<FactoredCombination>(toClone.Parent.ID);
			mDemand = toClone.Demand;

			mReinforcementResults = toClone.ReinforcementResults.Select(r => r.DeepClone(reference)).ToImmutableList();
			mConcreteResult = toClone.ConcreteResult.DeepClone(reference);

			mAllResults = new Lazy<HashSet<Result>>(BuildAll);
			mExtremes = new Lazy<Extremes>(() => new Extremes(this));
		}

		private HashSet<Result> BuildAll()
		{
			// As a set, a result added twice is held once, and Contains is a set lookup.
			var results = new HashSet<Result>();
			results.AddRange(ReinforcementResults);
			results.Add(ConcreteResult);

			return results;
		}

		private readonly int mTag;
		public int Tag => mTag;

		private FactoredCombination mParent;

		/// <summary>
		/// Parent is the only field that can change after construction.
		/// </summary>
		public FactoredCombination Parent
		{
			get { return mParent; }
			set { mParent = value; }
		}

		/// <summary>
		/// The case's name comes from its combination, so Parent must be set before this is read.
		/// </summary>
		public string FullName => Parent.Name;

		private readonly SectionLoad mDemand;

		public SectionLoad Demand => mDemand;

		private readonly IReadOnlyList<ReinforcementResult> mReinforcementResults;

		public IReadOnlyList<ReinforcementResult> ReinforcementResults => mReinforcementResults;

		private readonly ConcreteResult mConcreteResult;

		public ConcreteResult ConcreteResult => mConcreteResult;

		public IEnumerable<Result> Results
		{
			get { return mAllResults.Value; }
		}

		public bool Contains(Result r)
		{
			return Results.Contains(r);
		}

		public Extremes Extremes => mExtremes.Value;

		public bool DependsOn(ServiceCase sc)
		{
			// A null service case returns false without reaching the parent.
			return sc != null && Parent.ContainsServiceCase(sc);
		}
	}
}
