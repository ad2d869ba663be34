namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// May have different rebar settings or supports moment diagram clipping for point loads.
    /// </summary>
    public enum BeamRegion
    {
        /// <summary>
        /// Regions along the span.
        /// </summary>
        Left,
        Center,
        Right
    }
}
