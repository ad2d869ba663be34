namespace IXRARIX.ConcreteSection.Filters
{
    /// <summary>
    /// How the visuals are coloured: the default brushes, by material, or by name.
    /// </summary>
    public enum ColorMode
    {
        Default_Colors,
        Material_Colors,
        Name_Colors,
    }
}
