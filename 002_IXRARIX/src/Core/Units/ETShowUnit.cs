namespace IXRARIX.Core.Units
{
    /// <summary>
    /// Whether the unit label follows a shown value.
    /// </summary>
    public enum ETShowUnit
    {
        NO_UNIT,
        SHOW_UNIT
    }
}
