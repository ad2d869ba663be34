namespace IXRARIX.Core.Units
{
    /// <summary>
    /// How a value is written: NICE_UNIT drops trailing zeros, FIXED_UNIT keeps every decimal
    /// asked for, SCIENTIFIC_NOTATION writes a mantissa and an exponent.
    /// </summary>
    public enum ETUnitFormat
    {
        NICE_UNIT = 0,
        FIXED_UNIT,
        SCIENTIFIC_NOTATION
    }
}
