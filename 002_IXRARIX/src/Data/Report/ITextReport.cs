/*
 * Declares a text report: its name and status, per-type object filters, case-name filters,
 * available and included tables, and export of the whole report as delimited text.
 */
using System.Collections.Generic;

namespace IXRARIX.Data.Report
{
    public interface ITextReport
    {
        string Name { get; }

        ReportStatus Status { get; }
        bool IsCustomerStyle { get; }

        /// <summary>
        /// These three filters take the filtered type as a type argument, not a value.
        /// </summary>
        ModelObjectFilter Filter<T>();
        string NameFilterString<T>();
        UnnamedObjectFilter UnnamedFilter<T>();

        IReadOnlyList<string> ServiceCaseNameFilter { get; }
        IReadOnlyList<string> ResultCaseNameFilter { get; }

        IReadOnlyList<IReportTable> AvailableTables { get; }
        IReadOnlyList<IReportTable> IncludedTables { get; }

        bool NeedsGeneration { get; }


        IReportTable SelectedTable { get; }


        bool ContainsFilterableType(System.Type t);


        bool HasSideBySideTables { get; }

        string AsDelimitedText(char delim);

        bool Show<T>(T obj) where T : BaseData;
    }
}
