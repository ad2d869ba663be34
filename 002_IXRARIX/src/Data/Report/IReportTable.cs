/*
 * Declares the contract for one table in a text report. It covers the table's identity, group and
 * display flags, which columns are available and which are included, sorting and extreme-value
 * filtering, and the rows produced by Generate. Those rows can be read back as rows or cells, or
 * as a DataTable or delimited text. Tables can nest through ParentTable and SubTables. Both
 * Generate and WouldGenerateRows take the ITextReport as an argument, so a table needs its report
 * to produce rows.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace IXRARIX.Data.Report
{
    public interface IReportTable
    {
        #region Common Fields
        string Title { get; }
        string DefaultTitle { get; }
        string Footnote { get; }
        /// <summary>
        /// Returns the concrete ReportTable class, not the interface.
        /// </summary>
        ReportTable CloneDefault();
        string Description { get; }
        Type DataType { get; }
        bool TableContains(Type T, bool allowIsDerivedFrom);
        TableGroup Group { get; }
        bool IsPrimary { get; }
        bool IsAvailableForProductLevel { get; }
        bool EchoInput { get; }
        Conciseness ConcisenessLevel { get; }
        PlaneFilter PlatePlaneFilter { get; }
        bool NeedsPlaneFilter { get; }
        bool PageBreakBefore { get; }
        #endregion

        #region Table Contents
        void ClearRows();
        bool Generate(ITextReport report);
        #endregion

        #region Table Presentation
        bool DataAlignTop { get; }
        bool ShowColumnHeaders { get; }
        bool WhiteColumnHeaders { get; }
        IReadOnlyList<ITableColumn> AvailableColumns { get; }
        bool IsColumnIncluded(ITableColumn column);
        bool IsColumnIncluded(int availbleIndex);
        IReadOnlyList<ITableColumn> IncludedColumns { get; }
        int SortColumn { get; }
        ColumnSortOrder SortOrder { get; }
        /// <summary>
        /// Takes no argument, so callers read SortOrder afterwards to learn the new order.
        /// </summary>
        void ToggleSortOrder();
        bool CouldShowExtremesOnly { get; }
        ExtremeFilter ExtremeFilter { get; }
        int MemberResultLocations { get; }
        #endregion


        #region Generated Rows

        bool WouldGenerateRows(ITextReport report);
        bool HaveGeneratedRows { get; }
        int GeneratedRowCount { get; }
        IReadOnlyList<TableRow> GeneratedRows { get; }
        TableCell GeneratedCell(int row, int col);
        DataTable AsDataTable(bool forReportViewer, int maximumRowCount);
        string AsDelimitedText(ITextReport report, char delim);
        bool RowsContain(IBaseData obj);
        #endregion


        #region Subtable Mechanics

        bool IsSubTable { get; }
        bool IsCompressedHorizontally { get; }
        TableWidthType WidthType { get; }
        int GroupingID { get; }

        bool HasSubTables { get; }
        IReportTable ParentTable { get; }
        IEnumerable<IReportTable> SubTables { get; }
        #endregion
    }
}
