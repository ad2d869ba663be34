/*
 * Holds the three stress–strain samples of one concrete mesh element as a fixed, immutable
 * three-item list, in argument order.
 */
using System.Collections.Generic;

namespace IXRARIX.ConcreteSection.Data.Results {
    public class ConcreteMeshResult {
        public IReadOnlyList<StressStrain> Points;

        public ConcreteMeshResult( StressStrain a, StressStrain b, StressStrain c ) {
            this.Points = System.Collections.Immutable.ImmutableList.Create<StressStrain>(a, b, c);
        }
    }
}
