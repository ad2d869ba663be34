namespace IXRARIX.Core.Units
{
    /// <summary>
    /// The outcome of parsing a value typed with or without a unit.
    /// </summary>
    public enum ETUnitError
    {
        NO_UNIT_ERROR,
        NOT_A_NUMBER_ERROR,
        UNKNOWN_UNIT_ERROR,
        OUT_OF_RANGE_ERROR
    }
}
