namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// Transverse Confinement Reinf Types.
    /// </summary>
    public enum ConfinementReinfType
    {
        /// <summary>
        /// Other covers anything besides ties or spirals.
        /// </summary>
        Ties,
        Spiral,
        Other,
    }
}
