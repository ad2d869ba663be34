namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// Where a point met a polygon's boundary in a containment test.
    /// </summary>
    public class HitDetails
    {
        /// <summary>
        /// Index of the side the point lies on (the side from corner i to corner i + 1), or -1
        /// when the point is not on the boundary.
        /// </summary>
        public int SideIndex { get; set; } = -1;

        public bool IsOnBoundary => SideIndex >= 0;
    }
}
