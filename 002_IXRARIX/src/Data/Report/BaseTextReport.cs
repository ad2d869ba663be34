using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Preferences;

namespace IXRARIX.Data.Report
{
    /// <summary>
    /// A report: the tables it includes, in order, and the filters that choose which objects and
    /// load or result cases their rows report. Tables are regenerated when marked dirty.
    /// </summary>
    public abstract class BaseTextReport : ITextReport
    {
        /// <summary>
        /// Which objects of one type the report shows.
        /// </summary>
        protected class ModelFilter
        {
            public ModelObjectFilter FilterSetting { get; set; }

            /// <summary>
            /// The start of the names shown under ShowNameMatch.
            /// </summary>
            public string NameFilter { get; set; } = "";
        }

        private const int cVersion = 20250701;

        #region Preferences

        public static readonly FontPreference PageTitleFont = new FontPreference("Report Page Title", new IXRARIXFont("Arial", 14, IXRARIXFontStyle.Bold), false);
        public static readonly FontPreference TableTitleFont = new FontPreference("Report Table Title", new IXRARIXFont("Arial", 11, IXRARIXFontStyle.Bold), false);
        public static readonly FontPreference TableTextFont = new FontPreference("Report Table Text", new IXRARIXFont("Arial", 9), false);
        public static readonly FontPreference ExtremesFont = new FontPreference("Report Extremes", new IXRARIXFont("Arial", 9, IXRARIXFontStyle.Bold), false);
        public static readonly FontPreference HeaderFont = new FontPreference("Report Header", new IXRARIXFont("Arial", 9), false);
        public static readonly FontPreference FooterFont = new FontPreference("Report Footer", new IXRARIXFont("Arial", 8), false);

        /// <summary>
        /// An image (a company logo, say) printed in the page header; none when empty.
        /// </summary>
        public static readonly StringPreference CustomImageFilePath = new StringPreference("Header Image File", "");
        public static readonly OptionPreference CustomImageAlignment = new OptionPreference("Header Image Alignment", 0, Enum.GetNames(typeof(Justification)));
        public static readonly PhysicalPreference HeaderHeight = new PhysicalPreference("Header Height", 0.75, ETUnit.LENGTH_SMALL_UNIT, 0.25, 3.0);

        /// <summary>
        /// Where a new column puts its cells: text columns and physical (number) columns.
        /// </summary>
        public static readonly OptionPreference ColumnJustificationText = new OptionPreference("Text Column Justification", (int)Justification.Left, Enum.GetNames(typeof(Justification)));
        public static readonly OptionPreference ColumnJustificationPhysical = new OptionPreference("Number Column Justification", (int)Justification.Right, Enum.GetNames(typeof(Justification)));

        #endregion

        /// <summary>
        /// The object filters, one per filterable type; the program registers its types.
        /// </summary>
        protected readonly Dictionary<Type, ModelFilter> mFilters = new Dictionary<Type, ModelFilter>();

        /// <summary>
        /// Names of the service and result cases reported; empty reports them all.
        /// </summary>
        protected IReadOnlyList<string> mServiceCaseNameFilter = new List<string>();
        protected IReadOnlyList<string> mResultCaseNameFilterList = new List<string>();

        private readonly List<ReportTable> mAvailableTables;
        private List<IReportTable> mIncludedTables = new List<IReportTable>();
        private readonly HashSet<IReportTable> mDirtyTables = new HashSet<IReportTable>();

        protected BaseTextReport(ReportStatus status)
        {
            Status = status;
            mAvailableTables = TableFactory.Instance.Tables.Where(t => t.IsAvailableForProductLevel).Select(t => t.CloneDefault()).ToList();
        }

        public string Name { get; set; } = "";

        public ReportStatus Status { get; }

        public bool IsCustomerStyle => Status == ReportStatus.CustomerStyle;

        #region Filters

        public ModelObjectFilter Filter<T>() => FindFilter(typeof(T))?.FilterSetting ?? ModelObjectFilter.ShowAll;

        public string NameFilterString<T>() => FindFilter(typeof(T))?.NameFilter ?? "";

        /// <summary>
        /// Unnamed objects follow their type's filter, except that they cannot match a name.
        /// </summary>
        public UnnamedObjectFilter UnnamedFilter<T>() =>
            Filter<T>() == ModelObjectFilter.ShowSelected ? UnnamedObjectFilter.ShowSelected : UnnamedObjectFilter.ShowAll;

        public void SetFilter<T>(ModelObjectFilter filter) => GetFilter(typeof(T)).FilterSetting = filter;

        public void SetNameFilter<T>(string prefix) => GetFilter(typeof(T)).NameFilter = prefix ?? "";

        public void SetAllFilters(ModelObjectFilter filter)
        {
            foreach (var f in mFilters.Values)
                f.FilterSetting = filter;
        }

        public bool HasSelectionFilter => mFilters.Values.Any(f => f.FilterSetting == ModelObjectFilter.ShowSelected);

        public bool ContainsFilterableType(Type t) => FindFilter(t) != null;

        /// <summary>
        /// Whether the filter of the object's type lets it through: every object, the selected
        /// ones, or those whose name starts with the filter's text (in any case).
        /// </summary>
        public bool Show<T>(T obj) where T : BaseData
        {
            var filter = FindFilter(obj.GetType());
            switch (filter?.FilterSetting ?? ModelObjectFilter.ShowAll)
            {
                case ModelObjectFilter.ShowSelected:
                    return obj.IsSelected;
                case ModelObjectFilter.ShowNameMatch:
                    return (obj.Name ?? "").StartsWith(filter.NameFilter, StringComparison.OrdinalIgnoreCase);
                default:
                    return true;
            }
        }

        protected IEnumerable<T> FilteredObjects<T>(IEnumerable<T> items) where T : BaseData => items.Where(Show).ToList();

        /// <summary>
        /// The filter registered for the type or the nearest of its base types.
        /// </summary>
        private ModelFilter FindFilter(Type type)
        {
            for (var t = type; t != null; t = t.BaseType)
            {
                if (mFilters.TryGetValue(t, out var filter))
                    return filter;
            }
            return null;
        }

        private ModelFilter GetFilter(Type type)
        {
            var filter = FindFilter(type);
            if (filter == null)
                mFilters.Add(type, filter = new ModelFilter());
            return filter;
        }

        public IReadOnlyList<string> ServiceCaseNameFilter
        {
            get => mServiceCaseNameFilter;
            set => mServiceCaseNameFilter = value.ToList();
        }

        public IReadOnlyList<string> ResultCaseNameFilter
        {
            get => mResultCaseNameFilterList;
            set => mResultCaseNameFilterList = value.ToList();
        }

        /// <summary>
        /// Reports the one named service case; a null name reports them all.
        /// </summary>
        public void SetSingleLoadCaseFilter(string name)
        {
            ServiceCaseNameFilter = name == null ? new string[0] : new[] { name };
        }

        public void SetSingleResultCaseFilter(string name)
        {
            ResultCaseNameFilter = name == null ? new string[0] : new[] { name };
        }

        protected bool ShowServiceCase(string name) => mServiceCaseNameFilter.Count == 0 || mServiceCaseNameFilter.Contains(name);

        protected bool ShowResultCase(string name) => mResultCaseNameFilterList.Count == 0 || mResultCaseNameFilterList.Contains(name);

        #endregion

        #region Tables

        /// <summary>
        /// This report's own copy of each table the program offers.
        /// </summary>
        public IReadOnlyList<IReportTable> AvailableTables => mAvailableTables;

        public IReadOnlyList<IReportTable> IncludedTables => mIncludedTables;

        public IReportTable SelectedTable { get; private set; }

        public bool HasSideBySideTables => mIncludedTables.Any(t => t.WidthType != TableWidthType.Full);

        /// <summary>
        /// Adds a default copy of the table, before the table at beforeTable or, when that is not
        /// an index of an included table, at the end; returns the copy.
        /// </summary>
        public ReportTable AddTable(IReportTable table, int beforeTable = -1)
        {
            var copy = table.CloneDefault();
            mIncludedTables.Insert(beforeTable >= 0 && beforeTable < mIncludedTables.Count ? beforeTable : mIncludedTables.Count, copy);
            mDirtyTables.Add(copy);
            return copy;
        }

        public void RemoveTable(IReportTable table)
        {
            mIncludedTables.Remove(table);
            mDirtyTables.Remove(table);
            if (SelectedTable == table)
                SelectedTable = null;
        }

        /// <summary>
        /// The included tables become these, in this order.
        /// </summary>
        public void RearrangeTables(IReadOnlyList<IReportTable> includedTables)
        {
            foreach (var table in includedTables.Except(mIncludedTables))
                mDirtyTables.Add(table);
            mIncludedTables = includedTables.ToList();
        }

        /// <summary>
        /// The report becomes this one table (itself, not a copy), generated now when
        /// generateRows is set.
        /// </summary>
        public void SetSingleTable(IReportTable table, bool generateRows)
        {
            mIncludedTables = new List<IReportTable> { table };
            mDirtyTables.Clear();
            if (generateRows)
                table.Generate(this);
            else
                mDirtyTables.Add(table);
        }

        /// <summary>
        /// The included table, or sub-table, with this title; null when there is none.
        /// </summary>
        public IReportTable FindTableOrSubTable(string title)
        {
            return mIncludedTables.SelectMany(t => new[] { t }.Concat(t.SubTables)).FirstOrDefault(t => t.Title == title);
        }

        public void SetSelectedTable(string title)
        {
            SelectedTable = FindTableOrSubTable(title);
        }

        /// <summary>
        /// Renames the selected table; returns why it could not, or null.
        /// </summary>
        public string RenameActiveTable(string title)
        {
            if (SelectedTable == null)
                return "No table is selected.";
            if (string.IsNullOrWhiteSpace(title))
                return "A table title cannot be empty.";

            ((ReportTable)SelectedTable).Title = title;
            return null;
        }

        #endregion

        #region Generation

        /// <summary>
        /// Marks tables to be generated again: the given ones (a sub-table through its parent), or
        /// with null every included table.
        /// </summary>
        public void SetTablesDirty(IEnumerable<IReportTable> tables)
        {
            foreach (var table in tables ?? mIncludedTables)
                mDirtyTables.Add(table.ParentTable ?? table);
        }

        public bool NeedsGeneration => mIncludedTables.Any(mDirtyTables.Contains);

        /// <summary>
        /// Generates every included table marked dirty.
        /// </summary>
        public void GenerateReport()
        {
            foreach (var table in mIncludedTables.Where(mDirtyTables.Contains).ToList())
            {
                table.Generate(this);
                mDirtyTables.Remove(table);
            }
        }

        /// <summary>
        /// The report as plain text, each included table in turn (title, headers, rows); a table
        /// without rows shows its title and headers only.
        /// </summary>
        public string AsDelimitedText(char delim)
        {
            GenerateReport();
            var text = new StringBuilder();
            foreach (var table in mIncludedTables)
                text.Append(table.AsDelimitedText(this, delim));
            return text.ToString();
        }

        #endregion

        #region Style and file

        /// <summary>
        /// Takes the name, filters and tables (with their titles, columns, sorting and widths) of
        /// another report.
        /// </summary>
        protected void CopyStyle(ITextReport style)
        {
            Name = style.Name;
            ServiceCaseNameFilter = style.ServiceCaseNameFilter;
            ResultCaseNameFilter = style.ResultCaseNameFilter;
            if (style is BaseTextReport other)
            {
                foreach (var pair in other.mFilters)
                {
                    var filter = GetFilter(pair.Key);
                    filter.FilterSetting = pair.Value.FilterSetting;
                    filter.NameFilter = pair.Value.NameFilter;
                }
            }

            foreach (var table in style.IncludedTables)
            {
                var copy = AddTable(table);
                copy.Title = table.Title;
                copy.IncludedColumns = copy.AvailableColumns.Where(c => table.IncludedColumns.Any(i => i.Header == c.Header)).ToList();
                copy.SortColumn = table.SortColumn;
                copy.SortOrder = table.SortOrder;
                copy.WidthType = table.WidthType;
                copy.PageBreakBefore = table.PageBreakBefore;
                copy.ExtremeFilter = table.ExtremeFilter;
                copy.MemberResultLocations = table.MemberResultLocations;
            }
        }

        /// <summary>
        /// Writes the report's name, filters and tables with their settings.
        /// </summary>
        public void Write(BinaryWriter stream)
        {
            stream.Write(cVersion);
            stream.Write(Name ?? "");
            WriteStrings(stream, mServiceCaseNameFilter);
            WriteStrings(stream, mResultCaseNameFilterList);

            stream.Write(mFilters.Count);
            foreach (var pair in mFilters)
            {
                stream.Write(pair.Key.FullName);
                stream.Write((int)pair.Value.FilterSetting);
                stream.Write(pair.Value.NameFilter);
            }

            stream.Write(mIncludedTables.Count);
            foreach (var table in mIncludedTables)
            {
                stream.Write(table.GetType().FullName);
                stream.Write(table.Title);
                WriteStrings(stream, table.IncludedColumns.Select(c => c.Header).ToList());
                stream.Write(table.SortColumn);
                stream.Write((int)table.SortOrder);
                stream.Write((int)table.WidthType);
                stream.Write(table.PageBreakBefore);
                stream.Write(table.ExtremeFilter == null ? -1 : table.ExtremeFilter.ExtremesOnly ? 1 : 0);
                stream.Write(table.MemberResultLocations);
            }
            stream.Write(cVersion);
        }

        /// <summary>
        /// Reads what Write wrote. Filters of types this report does not filter, and tables of
        /// types the program no longer offers, are skipped.
        /// </summary>
        public void Read(BinaryReader stream)
        {
            if (stream.ReadInt32() != cVersion)
                throw new IOException("Report data is damaged.");
            Name = stream.ReadString();
            ServiceCaseNameFilter = ReadStrings(stream);
            ResultCaseNameFilter = ReadStrings(stream);

            for (int i = stream.ReadInt32(); i > 0; i--)
            {
                var typeName = stream.ReadString();
                var setting = (ModelObjectFilter)stream.ReadInt32();
                var nameFilter = stream.ReadString();
                var filter = mFilters.FirstOrDefault(f => f.Key.FullName == typeName).Value;
                if (filter != null)
                {
                    filter.FilterSetting = setting;
                    filter.NameFilter = nameFilter;
                }
            }

            mIncludedTables = new List<IReportTable>();
            SelectedTable = null;
            for (int i = stream.ReadInt32(); i > 0; i--)
            {
                var table = TableFactory.Instance.CreateTable(stream.ReadString());
                var title = stream.ReadString();
                var columns = ReadStrings(stream);
                var sortColumn = stream.ReadInt32();
                var sortOrder = (ColumnSortOrder)stream.ReadInt32();
                var width = (TableWidthType)stream.ReadInt32();
                var pageBreak = stream.ReadBoolean();
                var extremes = stream.ReadInt32();
                var locations = stream.ReadInt32();
                if (table == null)
                    continue;

                table.Title = title;
                table.IncludedColumns = table.AvailableColumns.Where(c => columns.Contains(c.Header)).ToList();
                table.SortColumn = sortColumn;
                table.SortOrder = sortOrder;
                table.WidthType = width;
                table.PageBreakBefore = pageBreak;
                table.ExtremeFilter = extremes < 0 ? null : new ExtremeFilter(extremes == 1);
                table.MemberResultLocations = locations;
                mIncludedTables.Add(table);
                mDirtyTables.Add(table);
            }
            if (stream.ReadInt32() != cVersion)
                throw new IOException("Report data is damaged.");
        }

        private static void WriteStrings(BinaryWriter stream, IReadOnlyList<string> strings)
        {
            stream.Write(strings.Count);
            foreach (var s in strings)
                stream.Write(s);
        }

        private static List<string> ReadStrings(BinaryReader stream)
        {
            var strings = new List<string>();
            for (int i = stream.ReadInt32(); i > 0; i--)
                strings.Add(stream.ReadString());
            return strings;
        }

        #endregion
    }
}
