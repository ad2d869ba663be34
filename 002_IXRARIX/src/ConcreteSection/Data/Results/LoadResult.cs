using System.Collections.Generic;
using System.Collections.Immutable;
using IXRARIX.ConcreteSection.Data.Analysis;

namespace IXRARIX.ConcreteSection.Data.Results {
    /// <summary>
    /// Provides results for a given load condition on a concrete section, including the bars and the concrete.
    /// </summary>
    public class LoadResult {
        private readonly SectionLoad mLoad;
        private readonly IReadOnlyList<RebarResult> mBars;
        private readonly IReadOnlyList<ConcreteMeshResult> mConcrete;
        private readonly double mD;
        private readonly double mAlpha;
        private readonly double mTangentK;
        private readonly double mCurvature;
        private readonly double mErrorMx;
        private readonly double mErrorMy;
        private readonly double mErrorP;

        public SectionLoad Load {
            get { return mLoad; }
        }

        public IReadOnlyList<RebarResult> Bars {
            get { return mBars; }
        }

        public IReadOnlyList<ConcreteMeshResult> Concrete {
            get { return mConcrete; }
        }

        /// <summary>
        /// Depth to the neutral axis.
        /// </summary>
        public double D {
            get { return mD; }
        }

        /// <summary>
        /// The angle of the neutral axis.
        /// </summary>
        public double Alpha {
            get { return mAlpha; }
        }

        public double TangentK {
            get { return mTangentK; }
        }

        public double Curvature {
            get { return mCurvature; }
        }

        /// <summary>
        /// Error in the result's Mx.
        /// </summary>
        public double ErrorMx {
            get { return mErrorMx; }
        }

        /// <summary>
        /// Error in the result's My.
        /// </summary>
        public double ErrorMy {
            get { return mErrorMy; }
        }

        /// <summary>
        /// Error in the result's P
        /// </summary>
        public double ErrorP {
            get { return mErrorP; }
        }

        /// <summary>
        /// Both sequences are copied into immutable lists, so the caller can change its own
        /// collections afterward without affecting this result. A null bars or concrete argument
        /// throws here.
        /// </summary>
        public LoadResult( SectionLoad load, IEnumerable<RebarResult> bars, IEnumerable<ConcreteMeshResult> concrete, double d, double alpha, double tangentK, double curvature, double emx, double emy, double ep ) {
            mLoad = load;
            mBars = bars.ToImmutableList();
            mConcrete = concrete.ToImmutableList();
            mD = d;
            mAlpha = alpha;
            mTangentK = tangentK;
            mCurvature = curvature;
            // The three errors are what the solver had left over in Mx, My and P at the solution
            // it reached. ConcreteResult shows them together as one error vector.
            mErrorMx = emx;
            mErrorMy = emy;
            mErrorP = ep;
        }
    }
}
