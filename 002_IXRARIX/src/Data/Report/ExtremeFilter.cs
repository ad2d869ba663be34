namespace IXRARIX.Data.Report
{
    /// <summary>
    /// How a table that tracks column extremes shows its rows: all of them, with the extremes
    /// marked, or only the rows holding a column's highest or lowest value.
    /// </summary>
    public class ExtremeFilter
    {
        public ExtremeFilter(bool extremesOnly)
        {
            ExtremesOnly = extremesOnly;
        }

        /// <summary>
        /// All rows shown, extremes marked; the setting tables with extremes start with.
        /// </summary>
        public static ExtremeFilter ShowAllDefault { get; } = new ExtremeFilter(false);

        public bool ExtremesOnly { get; }
    }
}
