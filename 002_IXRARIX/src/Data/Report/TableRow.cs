using System.Collections.Generic;

namespace IXRARIX.Data.Report
{
    /// <summary>
    /// One generated row of a report table and the object it reports (null when it reports none).
    /// Cells are placed by the index of their column among the table's available columns.
    /// </summary>
    public class TableRow
    {
        private readonly IReadOnlyList<ITableColumn> mColumns;
        private readonly TableCell[] mCells;

        public TableRow(IReadOnlyList<ITableColumn> columns, object source)
        {
            mColumns = columns;
            mCells = new TableCell[columns.Count];
            Source = source;
        }

        public object Source { get; }

        /// <summary>
        /// The cell of the column at this index; an empty cell where none was added.
        /// </summary>
        public TableCell Cell(int column) => mCells[column] ?? (mCells[column] = new TableCell(""));

        public void AddCell(int column, string text)
        {
            mCells[column] = new TableCell(text);
        }

        public void AddCell(int column, double value)
        {
            mCells[column] = new TableCell(value, mColumns[column].PhysicalText(value));
        }
    }
}
