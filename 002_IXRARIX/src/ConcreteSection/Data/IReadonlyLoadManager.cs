using System.Collections.Generic;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Data.Load;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The loads of the project as the analysis and the reports read them.
    /// </summary>
    public interface IReadonlyLoadManager
    {
        IReadOnlyList<ServiceCase> ServiceCases { get; }
        IEnumerable<FactoredCombination> FactoredCombinations { get; }

        /// <summary>
        /// One section load per factored combination, as the analysis solves them.
        /// </summary>
        IReadOnlyList<SectionLoad> FactoredLoads { get; }

        /// <summary>
        /// What keeps the loads from being analysed.
        /// </summary>
        IEnumerable<string> Problems();
    }
}
