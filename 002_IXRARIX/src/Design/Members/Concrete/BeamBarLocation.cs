namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// Bar groups. Continuous sets apply along the whole beam, while the split sets cover parts of
    /// it.
    /// </summary>
    public enum BeamBarLocation
    {
        TopContinuous, // Top Bars that are continuous across the whole beam, most properties only specified once in the model
        TopLeft, // Possibly Two Independent Sets of Top Bars on a beam (per enough property to fill all beams, but stored only once!)
        TopRight,
        BottomContinuous, // Bottom Bars that are continuous across the whole beam, most properties only specified once (stored!) in the model
        BottomCenter, // This represent the second set of Bottom Bars if they are discontinuous.
        Side // Side bars.
    }
}
