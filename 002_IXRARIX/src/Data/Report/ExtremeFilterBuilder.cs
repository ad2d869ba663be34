namespace IXRARIX.Data.Report
{
    /// <summary>
    /// Editable copy of a table's extreme filter, for the report settings panel.
    /// </summary>
    public class ExtremeFilterBuilder
    {
        public ExtremeFilterBuilder(ExtremeFilter filter)
        {
            ExtremesOnly = filter.ExtremesOnly;
        }

        public bool ExtremesOnly { get; set; }
    }
}
