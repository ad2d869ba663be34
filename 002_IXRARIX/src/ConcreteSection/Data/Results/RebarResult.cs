using IXRARIX.ConcreteSection.Data.Structure;

namespace IXRARIX.ConcreteSection.Data.Results {
    /// <summary>
    /// Provides a result for a single bar in the section.
    /// </summary>
    public class RebarResult {
        private readonly RebarTriangle mPlate;
        private readonly double mStress;
        private readonly double mStrain;

        /// <summary>
        /// Gets the plate this result is regarding.
        /// </summary>
        public RebarTriangle Plate
        {
            get { return mPlate; }
        }

        /// <summary>
        /// Stress in the rebar.
        /// </summary>
        public double Stress {
            get { return mStress; }
        }

        /// <summary>
        /// Strain in the rebar.
        /// </summary>
        public double Strain
        {
            get { return mStrain; }
        }

        /// <summary>
        /// Stress and strain are stored as given, with no check that they agree with each other or
        /// with the bar's material.
        /// </summary>
        public RebarResult( RebarTriangle plate, double stress, double strain ) {
            mPlate = plate;
            mStress = stress;
            mStrain = strain;
        }
    }
}
