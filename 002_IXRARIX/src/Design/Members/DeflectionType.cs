namespace IXRARIX.Design.Members
{
    /// <summary>
    /// How the deflection pass/fail rules are derived.
    /// </summary>
    public enum DeflectionType
    {
        /// <summary>
        /// Pass/fail is determined by span divided by deflection.
        /// </summary>
        MemberSpanRatio,

        /// <summary>
        /// Pass/fail is determined by maximum allowed deflection.
        /// </summary>
        MemberDeflection,

        /// <summary>
        /// Pass/fail is determined by total span divided by deflection.
        /// </summary>
        TotalSpanRatio,

        /// <summary>
        /// Pass/fail is determined by maximum allowed deflection.
        /// </summary>
        TotalDeflection
    }
}
