namespace IXRARIX.Design.Members
{
    /// <summary>
    /// Used to determine the specification to use with member checks.
    /// </summary>
    public enum SpecificationLevel
    {
        /// <summary>
        /// Allowable stress versus strength design.
        /// </summary>
        Allowable,
        Strength
    }
}
