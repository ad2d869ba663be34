namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Structural shape outlines described by geometry.
    /// </summary>
    public interface IShapeOutline
    {
        /// <summary>
        /// Number of closed outer boundaries.
        /// </summary>
        int Outlines { get; }
        /// <summary>
        /// A solid shape has zero holes.
        /// </summary>
        int Holes { get; }
    }
}
