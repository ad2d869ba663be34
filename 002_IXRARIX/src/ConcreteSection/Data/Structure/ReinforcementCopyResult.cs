/*
 * Pairs a reinforcement section with a fixed list of bar locations, checked on construction to be
 * non-empty.
 */
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class ReinforcementCopyResult
    {
        private readonly IReadOnlyList<IPoint3D> mBarLocations;
        private readonly ReinforcementSection mSection;
        /// <summary>
        /// locations is enumerated twice, by Any and by ToArray. The array snapshots the sequence,
        /// so later changes to the source collection don't reach BarLocations, although the point
        /// objects themselves are shared.
        /// </summary>
        public ReinforcementCopyResult(IEnumerable<IPoint3D> locations, ReinforcementSection section)
        {
            Debugging.AssertCondition(locations.Any(), "empty locations in ReinforcementCopyResult");
            Debugging.AssertObject(section, "section sent to ReinforcementCopyResult");
            mBarLocations = locations.ToArray();
            mSection = section;
        }
        public IReadOnlyList<IPoint3D> BarLocations => mBarLocations;
        public ReinforcementSection Section => mSection;
    }
}
