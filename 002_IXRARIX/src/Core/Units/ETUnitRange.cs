namespace IXRARIX.Core.Units
{
    /// <summary>
    /// The values a physical quantity may take. SPECIFIED_RANGE uses a minimum and a maximum in
    /// internal units.
    /// </summary>
    public enum ETUnitRange
    {
        ANY_VALUE,
        POSITIVE_VALUE,
        NOT_NEGATIVE_VALUE,
        NOT_ZERO_VALUE,
        SPECIFIED_RANGE
    }
}
