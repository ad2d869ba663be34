/*
 * Holds the outcome of a unity check: a moment unity value, the interaction point nearest the
 * demand, and the demand load.
 */
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.ConcreteSection.Data.Results {
    /// <summary>
    /// Provides the results of a unity checking analysis.
    /// </summary>
    public class Unity {
        private readonly double mMomentUnity;
        private readonly IPoint3D mNearestInteractionPoint;
        private readonly SectionLoad mDemand;

        public double MomentUnity {
            get { return mMomentUnity; }
        }

        public IPoint3D NearestInteractionPoint {
            get { return mNearestInteractionPoint; }
        }

        public SectionLoad Demand {
            get { return mDemand; }
        }

        public Unity( double unity, IPoint3D nearestPoint, SectionLoad demand ) {
            mMomentUnity = unity;
            // A null point stays null through ?.; otherwise the result of ToImmutable is kept
            // instead of the caller's object.
            mNearestInteractionPoint = nearestPoint?.ToImmutable();
            mDemand = demand;
        }
    }
}
