/*
 * Holds one reinforcement bar's per-plate stresses and strains under one load, and derives the
 * bar's totals from them. The plates are copied into an immutable list on construction and on deep
 * clone, and every summary value is recomputed from that list on each read. Drawing goes through
 * the static GraphicsFactory hook, which does nothing while it is unset.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.ConcreteSection.Data.Structure;

namespace IXRARIX.ConcreteSection.Data.Results
{
	public class ReinforcementResult : Result<Reinforcement>
	{
		public static Action<ReinforcementResult> GraphicsFactory;

		private readonly IReadOnlyList<RebarResult> mPlateResults;

		/// <summary>
		/// The stresses and strains of one bar's plates under one load.
		/// </summary>
		public ReinforcementResult(Reinforcement bar, IEnumerable<RebarResult> plates)
			: base(bar.Name, bar)
		{
			// ToImmutableList copies the sequence, so later changes to the caller's collection
			// leave this result unchanged.
			mPlateResults = plates.ToImmutableList();
		}

		public ReinforcementResult DeepClone(IReadReference reference)
		{
			return new ReinforcementResult(reference, this);
		}

		private ReinforcementResult(IReadReference reference, ReinforcementResult toClone)
			: base(reference, toClone)
		{
			mPlateResults = toClone.PlateResults.ToImmutableList();
		}

		protected override void CreateVisual()
		{
			GraphicsFactory?.Invoke(this);
		}

		public IReadOnlyList<RebarResult> PlateResults => mPlateResults;

		public Reinforcement Reinforcement => ModelObject;

		/// <summary>
		/// This is the sum of stress times plate area, e.g. stresses 200 and 100 on areas 2 and 3
		/// give 400 + 300 = 700.
		/// </summary>
		public double AxialForce => PlateResults.Sum(r => r.Stress*r.Plate.Area);
		/// <summary>
		/// Enumerable.Average throws InvalidOperationException when the bar has no plates.
		/// </summary>
		public double AverageStress => Stresses.Average();
		public double MaxStress => Stresses.MaxOrZero();
		public double MinStress => Stresses.MinOrZero();
		public double AverageStrain => Strains.Average();
		public double MaxStrain => Strains.MaxOrZero();
		public double MinStrain => Strains.MinOrZero();

		public IEnumerable<double> Stresses => PlateResults.Select(r => r.Stress);
		public IEnumerable<double> Strains => PlateResults.Select(r => r.Strain);

		/// <summary>
		/// Re-points this result at another bar object through the base's ModelObject.
		/// </summary>
		public void SetRebar(Reinforcement bar)
		{
			ModelObject = bar;
		}
	}
}
