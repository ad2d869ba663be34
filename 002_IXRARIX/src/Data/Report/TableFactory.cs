using System;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.Data.Report
{
    /// <summary>
    /// The tables the program offers: one default table of each registered type, in the order of
    /// registration. Reports take their tables as copies of these.
    /// </summary>
    public class TableFactory
    {
        private TableFactory(IEnumerable<Type> tableTypes)
        {
            Tables = tableTypes.Select(t => (ReportTable)Activator.CreateInstance(t, true)).ToList();
        }

        /// <summary>
        /// Offers no tables until the program registers its own.
        /// </summary>
        public static TableFactory Instance { get; private set; } = new TableFactory(Type.EmptyTypes);

        /// <summary>
        /// Registers the table types; each needs a constructor without arguments.
        /// </summary>
        public static void InitializeTableFactory(IEnumerable<Type> tableTypes)
        {
            Instance = new TableFactory(tableTypes);
        }

        public IReadOnlyList<ReportTable> Tables { get; }

        /// <summary>
        /// A new default table of the registered type with this full name; null for a type not
        /// registered (a table of another version in a saved report).
        /// </summary>
        public ReportTable CreateTable(string typeName)
        {
            return Tables.FirstOrDefault(t => t.GetType().FullName == typeName)?.CloneDefault();
        }
    }
}
