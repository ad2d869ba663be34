namespace IXRARIX.ConcreteSection.Data.Results
{
    /// <summary>
    /// A capacity diagram of the section, as the analysis hands it to the project.
    /// </summary>
    public interface IDiagram
    {
        /// <summary>
        /// Where the diagram's plane cuts the surface (the axial force of a bending diagram); 0 for
        /// the surface itself.
        /// </summary>
        double Offset { get; }

        DiagramType Type { get; }
    }
}
