using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using IXRARIX.Core.Units;

namespace IXRARIX.Data.Report
{
    /// <summary>
    /// A report table: its columns, the rows its subclass generates for a report, how they are
    /// sorted, which cells are column extremes, and the table as text. A table with sub-tables
    /// (one per case, say) reports those instead of rows of its own.
    /// </summary>
    public abstract class ReportTable : IReportTable
    {
        private readonly List<TableColumn> mColumns = new List<TableColumn>();
        private List<ITableColumn> mIncludedColumns = new List<ITableColumn>();
        private readonly List<TableRow> mRows = new List<TableRow>();
        private List<TableRow> mGeneratedRows = new List<TableRow>();
        private List<ReportTable> mSubTables = new List<ReportTable>();
        private bool mHaveGeneratedRows;
        private bool mIsGenerated;

        protected ReportTable(string title, TableGroup group, bool isPrimary)
        {
            Title = title;
            DefaultTitle = title;
            Group = group;
            IsPrimary = isPrimary;
        }

        #region Common Fields

        public string Title { get; set; }

        public string DefaultTitle { get; }

        public virtual string Footnote => null;

        public abstract ReportTable CloneDefault();

        public abstract string Description { get; }

        /// <summary>
        /// The type of the objects the rows report.
        /// </summary>
        public abstract Type DataType { get; }

        /// <summary>
        /// True when the table, or one of its sub-tables, reports objects of type T or is itself a
        /// T; with allowIsDerivedFrom a type derived from T counts too.
        /// </summary>
        public bool TableContains(Type T, bool allowIsDerivedFrom)
        {
            bool Matches(Type t) => t != null && (t == T || allowIsDerivedFrom && T.IsAssignableFrom(t));

            return Matches(DataType) || Matches(GetType()) || mSubTables.Any(s => s.TableContains(T, allowIsDerivedFrom));
        }

        public TableGroup Group { get; }

        /// <summary>
        /// Primary tables are the ones a selection or result-case report and the find tool offer.
        /// </summary>
        public bool IsPrimary { get; }

        /// <summary>
        /// No table of this program is limited to a product level.
        /// </summary>
        public bool IsAvailableForProductLevel => true;

        /// <summary>
        /// Tables of model, load and project input echo what the user entered.
        /// </summary>
        public bool EchoInput => Group == TableGroup.Model || Group == TableGroup.Loads || Group == TableGroup.Project || Group == TableGroup.Core;

        public Conciseness ConcisenessLevel => Conciseness.Full;

        public PlaneFilter PlatePlaneFilter => PlaneFilter.AllPlanes;

        public bool NeedsPlaneFilter => false;

        public bool PageBreakBefore { get; set; }

        #endregion

        #region Columns

        /// <summary>
        /// Adds a text column. isAdvanced true puts the column in a new table, false leaves it for
        /// the user to include; useUnits false keeps its numbers out of the column extremes.
        /// </summary>
        protected void AddTableColumn(string header, bool isAdvanced = true, bool useUnits = true)
        {
            mColumns.Add(new TableColumn(header, ColumnType.Text, ETUnit.UNITLESS_UNIT, isAdvanced, useUnits));
        }

        /// <summary>
        /// Adds a column of numbers shown in the display unit of unit; the flags are as for a text
        /// column.
        /// </summary>
        protected void AddTableColumn(string header, ETUnit unit, bool isAdvanced = true, bool useUnits = true)
        {
            mColumns.Add(new TableColumn(header, ColumnType.Physical, unit, isAdvanced, useUnits));
        }

        /// <summary>
        /// Back to the columns a new table shows, sorted ascending on the first, with headers and
        /// full width. The extreme filter is kept.
        /// </summary>
        protected void ResetTableDefaults()
        {
            mIncludedColumns = mColumns.Where(c => c.IsDefaultColumn).Cast<ITableColumn>().ToList();
            SortColumn = 0;
            SortOrder = ColumnSortOrder.Ascending;
            ShowColumnHeaders = true;
            WidthType = TableWidthType.Full;
        }

        public bool DataAlignTop => true;

        public bool ShowColumnHeaders { get; protected set; }

        public bool WhiteColumnHeaders => false;

        public IReadOnlyList<ITableColumn> AvailableColumns => mColumns;

        public bool IsColumnIncluded(ITableColumn column) => mIncludedColumns.Contains(column);

        public bool IsColumnIncluded(int availbleIndex) => IsColumnIncluded(mColumns[availbleIndex]);

        public IReadOnlyList<ITableColumn> IncludedColumns
        {
            get => mIncludedColumns;
            set
            {
                mIncludedColumns = value.ToList();
                if (SortColumn >= mIncludedColumns.Count)
                    SortColumn = 0;
            }
        }

        /// <summary>
        /// Index among the included columns.
        /// </summary>
        public int SortColumn { get; set; }

        public ColumnSortOrder SortOrder { get; set; }

        public void ToggleSortOrder()
        {
            SortOrder = SortOrder == ColumnSortOrder.Ascending ? ColumnSortOrder.Descending : ColumnSortOrder.Ascending;
        }

        public void SetJustification(ITableColumn column, Justification j)
        {
            ((TableColumn)column).Justification = j;
        }

        /// <summary>
        /// Moves an included column from one position to another.
        /// </summary>
        public void MoveColumn(int iColumnFrom, int iColumnTo)
        {
            var column = mIncludedColumns[iColumnFrom];
            mIncludedColumns.RemoveAt(iColumnFrom);
            mIncludedColumns.Insert(iColumnTo, column);
        }

        /// <summary>
        /// The shares of the table width taken by the included columns, in their order.
        /// </summary>
        public void ChangeColumnWidths(double[] fractions)
        {
            for (int i = 0; i < fractions.Length && i < mIncludedColumns.Count; i++)
                ((TableColumn)mIncludedColumns[i]).TableFractionWidth = fractions[i];
        }

        /// <summary>
        /// Set for a table whose numeric columns have extremes; null for the others.
        /// </summary>
        public ExtremeFilter ExtremeFilter { get; set; }

        public bool CouldShowExtremesOnly => ExtremeFilter != null && mIncludedColumns.Any(c => c.AllowsExtremes);

        /// <summary>
        /// Points reported along a member; kept with the table's settings.
        /// </summary>
        public int MemberResultLocations { get; set; } = 2;

        #endregion

        #region Table Contents

        public virtual void ClearRows()
        {
            mRows.Clear();
            mGeneratedRows = new List<TableRow>();
            mHaveGeneratedRows = false;
            mIsGenerated = false;
        }

        /// <summary>
        /// Fills the table for the report: the rows the subclass adds, sorted, with the column
        /// extremes marked and, when the extreme filter asks, only the rows holding one.
        /// </summary>
        public bool Generate(ITextReport report)
        {
            ClearRows();
            mHaveGeneratedRows = GenerateTable(report, false);
            mGeneratedRows = SortedRows();
            if (ExtremeFilter != null)
            {
                MarkExtremes();
                if (ExtremeFilter.ExtremesOnly)
                    mGeneratedRows = mGeneratedRows.Where(r => mColumns.Select((c, i) => r.Cell(i)).Any(cell => cell.Extreme != ExtremeType.None)).ToList();
            }
            mIsGenerated = true;
            return mHaveGeneratedRows;
        }

        /// <summary>
        /// Adds rows for the report, or with testOnly only tells whether there would be any.
        /// </summary>
        protected abstract bool GenerateTable(ITextReport report, bool testOnly);

        public virtual bool WouldGenerateRows(ITextReport report) => GenerateTable(report, true);

        protected TableRow AddRow(object source = null)
        {
            var row = new TableRow(mColumns, source);
            mRows.Add(row);
            return row;
        }

        /// <summary>
        /// Rows ordered on the sort column, ties broken by the other included columns ascending
        /// from left to right. Numbers compare by value, text by its characters.
        /// </summary>
        private List<TableRow> SortedRows()
        {
            if (mIncludedColumns.Count == 0)
                return mRows.ToList();

            var sortIndex = Math.Clamp(SortColumn, 0, mIncludedColumns.Count - 1);
            var order = new[] { sortIndex }.Concat(Enumerable.Range(0, mIncludedColumns.Count).Where(i => i != sortIndex))
                .Select(i => mColumns.IndexOf((TableColumn)mIncludedColumns[i])).ToList();

            int Compare(TableRow a, TableRow b)
            {
                for (int k = 0; k < order.Count; k++)
                {
                    var x = a.Cell(order[k]);
                    var y = b.Cell(order[k]);
                    int c = x.IsNumber && y.IsNumber ? x.Value.CompareTo(y.Value) : string.CompareOrdinal(x.Text, y.Text);
                    if (c != 0)
                        return k == 0 && SortOrder == ColumnSortOrder.Descending ? -c : c;
                }
                return 0;
            }

            // OrderBy is stable, so rows equal in every column keep the order they were added in.
            return mRows.OrderBy(r => r, Comparer<TableRow>.Create(Compare)).ToList();
        }

        private void MarkExtremes()
        {
            for (int i = 0; i < mColumns.Count; i++)
            {
                if (!mColumns[i].AllowsExtremes || !mIncludedColumns.Contains(mColumns[i]))
                    continue;

                var extremes = new ColumnExtremes();
                foreach (var row in mGeneratedRows.Where(r => r.Cell(i).IsNumber))
                    extremes.SetIfExtreme(row, row.Cell(i).Value);
                foreach (var cell in mGeneratedRows.Select(r => r.Cell(i)).Where(c => c.IsNumber))
                    cell.Extreme = extremes.IsExtreme(cell.Value);
            }
        }

        #endregion

        #region Generated Rows

        /// <summary>
        /// What the last generation returned: rows, or for a graphic table its picture.
        /// </summary>
        public bool HaveGeneratedRows => mHaveGeneratedRows;

        public int GeneratedRowCount => mGeneratedRows.Count;

        public IReadOnlyList<TableRow> GeneratedRows => mGeneratedRows;

        /// <summary>
        /// The cell of a generated row in the included column at col.
        /// </summary>
        public TableCell GeneratedCell(int row, int col) => mGeneratedRows[row].Cell(mColumns.IndexOf((TableColumn)mIncludedColumns[col]));

        /// <summary>
        /// The generated rows as a data table, one data column per included column. For the report
        /// viewer every cell is its text; otherwise numbers are values in the display unit, so they
        /// sort as numbers.
        /// </summary>
        public DataTable AsDataTable(bool forReportViewer, int maximumRowCount)
        {
            var table = new DataTable(Title);
            foreach (TableColumn column in mIncludedColumns)
            {
                var numeric = !forReportViewer && column.ColumnType == ColumnType.Physical;
                table.Columns.Add(column.HeaderWithUnit, numeric ? typeof(double) : typeof(string));
            }

            for (int r = 0; r < mGeneratedRows.Count && r < maximumRowCount; r++)
            {
                var values = new object[mIncludedColumns.Count];
                for (int c = 0; c < values.Length; c++)
                {
                    var cell = GeneratedCell(r, c);
                    values[c] = table.Columns[c].DataType == typeof(double)
                        ? (object)(cell.IsNumber ? cell.Value * Unit.unitFactor(mIncludedColumns[c].UnitType) : double.NaN)
                        : cell.Text;
                }
                table.Rows.Add(values);
            }
            return table;
        }

        /// <summary>
        /// The table as plain text: its title, the column headers with their units, one line per
        /// row with the cells split by delim, and the footnote to the rows; sub-tables follow one
        /// another.
        /// The table is generated first if it has not been.
        /// </summary>
        public string AsDelimitedText(ITextReport report, char delim)
        {
            if (!mIsGenerated)
                Generate(report);

            if (HasSubTables)
                return string.Concat(mSubTables.Select(s => s.AsDelimitedText(report, delim)));

            var text = new StringBuilder();
            text.AppendLine(Title);
            if (ShowColumnHeaders && mIncludedColumns.Count > 0)
                text.AppendLine(string.Join(delim, mIncludedColumns.Select(c => ((TableColumn)c).HeaderWithUnit)));
            for (int r = 0; r < mGeneratedRows.Count; r++)
                text.AppendLine(string.Join(delim, Enumerable.Range(0, mIncludedColumns.Count).Select(c => GeneratedCell(r, c).Text)));
            if (mGeneratedRows.Count > 0 && !string.IsNullOrEmpty(Footnote))
                text.AppendLine(Footnote);
            text.AppendLine();
            return text.ToString();
        }

        public bool RowsContain(IBaseData obj) => obj != null && mGeneratedRows.Any(r => ReferenceEquals(r.Source, obj));

        #endregion

        #region Subtable Mechanics

        public bool IsSubTable => ParentTable != null;

        public bool IsCompressedHorizontally => WidthType != TableWidthType.Full;

        public TableWidthType WidthType { get; set; }

        public int GroupingID => 0;

        public bool HasSubTables => mSubTables.Count > 0;

        public IReportTable ParentTable { get; private set; }

        public IEnumerable<IReportTable> SubTables => mSubTables;

        /// <summary>
        /// Makes the sub-tables the given ones: an existing sub-table that isSame finds equal to a
        /// wanted one is kept (with its settings), the others are new; each is generated. With
        /// testOnly it only tells whether there would be any.
        /// </summary>
        protected bool UpdateSubTables(ITextReport report, bool testOnly, IEnumerable<ReportTable> wanted, Func<ReportTable, ReportTable, bool> isSame)
        {
            var tables = wanted.ToList();
            if (testOnly)
                return tables.Count > 0;

            mSubTables = tables.Select(w => mSubTables.FirstOrDefault(s => isSame(s, w)) ?? w).ToList();
            foreach (var table in mSubTables)
            {
                table.ParentTable = this;
                table.Generate(report);
            }
            return mSubTables.Count > 0;
        }

        #endregion
    }
}
