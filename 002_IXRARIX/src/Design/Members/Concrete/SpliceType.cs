namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// Rebar splice types are used for column design.
    /// </summary>
    public enum SpliceType
    {
        /// <summary>
        /// Splice types affect the steel limits in column checks.
        /// </summary>
        Normal,
        Tangential,
        Bearing,
        Mechanical,
    }
}
