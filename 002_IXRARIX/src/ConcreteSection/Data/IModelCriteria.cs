namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The project settings the model checks its objects against.
    /// </summary>
    public interface IModelCriteria
    {
        /// <summary>
        /// Points closer than this are the same point.
        /// </summary>
        double NodalTolerance { get; }

        /// <summary>
        /// When set, every bar must lie Cover inside the concrete; otherwise it need only touch it.
        /// </summary>
        bool EnforceCover { get; }

        double Cover { get; }
    }
}
