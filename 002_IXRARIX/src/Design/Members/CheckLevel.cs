namespace IXRARIX.Design.Members
{
    /// <summary>
    /// How to stop checks from proceeding after failure occurs.
    /// </summary>
    public enum CheckLevel
    {
        /// <summary>
        /// Presumably stops at the first failure. All runs every check.
        /// </summary>
        ToFailure,
        EachLimitState,
        All,
    }
}
