namespace IXRARIX.ConcreteSection.Data.Analysis
{
    // enumeration types for ConcreteData
    public enum StrengthReduction
    {
        /// <summary>
        /// Numeric values are fixed explicitly, so reordering keeps stored numbers.
        /// </summary>
        None = 0,
        ACI = 1,
        CSA = 2,
        Euro = 3
    }
}
