namespace IXRARIX.Data.Report
{
    /// <summary>
    /// One cell of a generated row: its text as shown and, for a number, the value it came from
    /// (in base units), which sorting and the column extremes use.
    /// </summary>
    public class TableCell
    {
        public TableCell(string text)
        {
            Text = text ?? "";
            Value = double.NaN;
        }

        public TableCell(double value, string text)
        {
            Text = text;
            Value = value;
            IsNumber = true;
        }

        public string Text { get; }

        public double Value { get; }

        public bool IsNumber { get; }

        /// <summary>
        /// Set when the table marks its column extremes.
        /// </summary>
        public ExtremeType Extreme { get; set; }
    }
}
