namespace IXRARIX.Data.UI
{
    /// <summary>
    /// Users define an axis pair and hit a button.  Internally, the +X direction of the drawing screen is treated as North.
    /// Files saved in previous versions store the NorthAxis enum and this enum is also stored in the config.
    /// So you can't delete or change or rename anything.
    /// </summary>
    public enum NorthAxis { PlusX, MinusX, PlusY, MinusY, PlusZ, MinusZ, }
}
