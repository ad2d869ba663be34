/*
 * Width class of a table: full, half, third or two thirds.
 */
namespace IXRARIX.Data.Report
{
    public enum TableWidthType
    {
        Full,
        Half,
        Third,
        TwoThirds,
    }
}
