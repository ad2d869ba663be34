namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// How a Project Status entry stands: its icon, weight and colour follow from it. Seperator is
    /// the heading line.
    /// </summary>
    public enum StatusType
    {
        Okay,
        Warning,
        Failure,
        Seperator,
    }
}
