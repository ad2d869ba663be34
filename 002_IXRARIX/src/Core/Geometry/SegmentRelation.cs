namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// How two segments meet.
    /// </summary>
    public enum SegmentRelation
    {
        /// <summary>
        /// No common point.
        /// </summary>
        Apart,
        /// <summary>
        /// A single common point.
        /// </summary>
        Intersect,
        /// <summary>
        /// Collinear and sharing a piece of some length.
        /// </summary>
        Overlap
    }
}
