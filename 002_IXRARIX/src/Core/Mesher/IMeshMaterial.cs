namespace IXRARIX.Core.Mesher
{
    /// <summary>
    /// The material of a meshed area, as the section calculations weigh it.
    /// </summary>
    public interface IMeshMaterial
    {
        /// <summary>
        /// Modulus of elasticity, in the internal stress unit.
        /// </summary>
        double E { get; }
    }
}
