/*
 * Options for keeping maxima, minima, both, or only the extreme.
 */
namespace IXRARIX.Data.Report
{
    public enum Included
    {
        MaxAndMin,
        Max,
        Min,
        MaxAndMinIfSignChanges,
        Extreme,
    }
}
