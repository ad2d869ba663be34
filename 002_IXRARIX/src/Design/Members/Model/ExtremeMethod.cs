namespace IXRARIX.Design.Members.Model
{
    /// <summary>
    /// Selects which extreme of a range is used.
    /// </summary>
    public enum ExtremeMethod
    {
        Minimum,
        Maximum,
        Absolute, // When the absolute value is greater than the other direction, use that.
        Negative,
        Positive,
    }
}
