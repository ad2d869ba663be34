namespace IXRARIX.ConcreteSection.Data.Results
{
    /// <summary>
    /// What an interaction diagram shows.
    /// </summary>
    public enum DiagramType
    {
        /// <summary>
        /// The full surface of axial force against both moments.
        /// </summary>
        Surface,
        /// <summary>
        /// Axial force against the moment about X, at zero moment about Y.
        /// </summary>
        MomentX,
        /// <summary>
        /// Axial force against the moment about Y, at zero moment about X.
        /// </summary>
        MomentY,
        /// <summary>
        /// Moment about X against moment about Y at one axial force.
        /// </summary>
        Bending,
        /// <summary>
        /// A bending diagram at the axial force of a result case.
        /// </summary>
        ResultDiagram,
    }
}
