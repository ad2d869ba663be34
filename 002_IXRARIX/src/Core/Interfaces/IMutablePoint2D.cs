namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// A plan location whose X and Y can be edited in place.
    /// </summary>
    public interface IMutablePoint2D
    {
        double X { get; set; }
        double Y { get; set; }

        /// <summary>
        /// An independent copy, so editing it leaves this point where it is.
        /// </summary>
        IMutablePoint2D Clone();
    }
}
