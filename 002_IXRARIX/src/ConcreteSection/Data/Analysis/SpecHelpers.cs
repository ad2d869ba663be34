using System;
using System.Collections.Generic;
using System.Linq;

using IXRARIX.Core.Utility;
using IXRARIX.Design.Members.Concrete;

namespace IXRARIX.ConcreteSection.Data.Analysis
{
    /// <summary>
    /// Determines the capacity limits to use at each Pn slice.
    /// For each type of spec create a new spec limit class.
    /// </summary>
    public class SpecLimits
    {
        /// <summary>
        /// Shared instance that applies no reductions. The protected constructor stops outside code
        /// from creating others, but subclasses can still derive from it.
        /// </summary>
        private static readonly SpecLimits sNoSpec = new SpecLimits();
        public static SpecLimits NoSpec => sNoSpec;

        protected SpecLimits() { }

        /// <summary>
        /// Multiplier to apply to the steel Fy
        /// </summary>
        public virtual double SteelFyFactor => 1.0;
        /// <summary>
        /// Multiplier to apply to the steel modulus.
        /// </summary>
        public virtual double SteelEFactor => 1.0;
        /// <summary>
        /// Multiplier to apply to the concrete fc
        /// </summary>
        public virtual double ConcreteFactor => 1.0;
        /// <summary>
        /// Phi0 for ACI 2019
        /// </summary>
        /// <param name="es">The minimum steel strain.  Positive for stretching.</param>
        public virtual double StrainPhi(double es) { return 1.0; }
        /// <summary>
        /// What limit to apply, or Inf to apply no limit.
        /// </summary>
        public virtual double CapAxial(double[] p, double[] mx, double[] my) { return double.PositiveInfinity; }
    }

    public class ACISpec : SpecLimits
    {
        private readonly double mey;
        private readonly bool mIsSpiral;
        private readonly double mPhiPn;

        /// <summary>
        /// PhiPn is evaluated once here, so CapAxial returns the same cap for every set of slices.
        /// </summary>
        public ACISpec(double ey, double fpc, double aGross, double aSteel, double steelAsFy, ConfinementReinfType transverseType, double minDim)
        {
            mey = ey;
            mIsSpiral = transverseType == ConfinementReinfType.Spiral;
            mPhiPn = ACI2019Spec.Instance.PhiPn(fpc, aGross, aSteel, steelAsFy, transverseType, minDim);
        }

        /// <summary>
        /// The strain is passed negated, so a positive (stretching) steel strain reaches PhiFlexure
        /// with the opposite sign.
        /// </summary>
        public override double StrainPhi(double es) { return ACI2019Spec.PhiFlexure(mIsSpiral, -es, mey); }
        public override double CapAxial(double[] p, double[] mx, double[] my) { return mPhiPn; }
    }

    public class CSASpec : SpecLimits
    {
        private readonly double mPhiPn;
        public CSASpec(double fpc, double aGross, double aSteel, double steelAsFy, ConfinementReinfType transverseType, double minDim)
        {
            mPhiPn = CSA2019Spec.Instance.PhiPn(fpc, aGross, aSteel, steelAsFy, transverseType, minDim);
        }

        public override double SteelFyFactor => 0.85;
        /// <summary>
        /// Scaling E by the same factor as Fy leaves the yield strain unchanged. Example: Fy 60 and
        /// E 29000 become 51 and 24650, and both ratios are about 0.00207.
        /// </summary>
        public override double SteelEFactor => SteelFyFactor;
        public override double ConcreteFactor => 0.65;

        public override double CapAxial(double[] p, double[] mx, double[] my) { return mPhiPn; }
    }

    public class EuroSpec : SpecLimits
    {
        /// <summary>
        /// The minimum possible eccentricity.
        /// </summary>
        private readonly double mMinEcc2;

        /// <param name="maxDim">the maximum dimension of the section bounding box.</param>
        public EuroSpec(double maxDim)
        {
            // We want the square of the minimum displacement, e0, relative to the column axis.
            double ecc = Math.Max(maxDim / 30.0, 0.787402); //Convert 20mm to inches
            mMinEcc2 = ecc * ecc;
        }

        public override double SteelFyFactor => 1.0 / 1.15;
        public override double ConcreteFactor => 1 / 1.5;

        /// <summary>
        /// Find the slice with the lowest eccentricity that has positive P.
        /// </summary>
        public override double CapAxial(double[] p, double[] mx, double[] my)
        {
            // Callers must supply at least one slice with positive P whose eccentricity is at or
            // above the minimum; otherwise minIndex stays -1.
            int minIndex = -1;
            double minE2 = double.PositiveInfinity;
            for (int i = 0; i < p.Length; i++)
            {
                if (p[i] > 0)
                {
                    // e² = (Mx² + My²)/P² minus the squared minimum eccentricity. Slices below the
                    // minimum come out negative and are skipped, so the cap is P at the smallest
                    // eccentricity that still meets the minimum.
                    double e2 = (mx[i] * mx[i] + my[i] * my[i]) / (p[i] * p[i]) - mMinEcc2;
                    if (e2 >= 0 && e2 < minE2)
                    {
                        minE2 = e2;
                        minIndex = i;
                    }
                }
            }
            return p[minIndex];
        }
    }

    public static class SpecHelpers
    {
        private static readonly Lazy< IReadOnlyList< StrengthReduction > > mStrengthReduction = EnumHelpers.BuildLazyCollection< StrengthReduction >();
        public static readonly IReadOnlyList< StrengthReduction > StrengthReductions = mStrengthReduction.Value;

        /// <summary>
        /// Unlisted enum values throw, so every new StrengthReduction needs a case here.
        /// </summary>
        public static string Name(this StrengthReduction strengthReduction)
        {
            switch(strengthReduction)
            {
                case StrengthReduction.None: return "None";
                case StrengthReduction.ACI: return "ACI 318-19";
                case StrengthReduction.CSA: return "CSA A23.3:19";
                case StrengthReduction.Euro: return "Eurocode 2 : 2023";
                //WHEN ADDING NEW STRENGTH REDUCTION -- Update ConcreteAnalysis.dataview.
                default: throw new IXRARIXException("Added a new StrengthReduction?");
                
            }
        }

        public static string StrengthReductionDisplay(StrengthReduction design, ConfinementReinfType reinf)
        {
            switch (design)
            {
                case StrengthReduction.None: return "Strength Reduction Method: None";
                // ACI and CSA also show the transverse reinforcement type, since their axial cap
                // depends on it.
                case StrengthReduction.ACI:
                case StrengthReduction.CSA:
                    return "Strength Reduction Method: " + design.Name() + ", Transverse Reinforcement: " + reinf.Description();
                case StrengthReduction.Euro:
                    return "Strength Reduction Method: " + design.Name();

                //WHEN ADDING NEW STRENGTH REDUCTION -- Update ConcreteAnalysis.dataview.
                default: throw new IXRARIXException("Added a new StrengthReduction");
            }
        }
    }
}
