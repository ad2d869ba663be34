using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace IXRARIX.Core.Utility.Reporting
{
    /// <summary>
    /// A headed group of report results with nested groups below it.
    /// </summary>
    public class ReportCategory
    {
        public ReportCategory(string heading, IEnumerable<ReportCategory> subCategories, IEnumerable<ReportResult> results)
        {
            Heading = heading;
            SubCategories = subCategories.ToList();
            Results = results.ToList();
        }

        public string Heading { get; }
        public IReadOnlyList<ReportCategory> SubCategories { get; }
        public IReadOnlyList<ReportResult> Results { get; }

        /// <summary>
        /// The category as text: one "name = value" line per result, each nested category under its
        /// own heading and indented one tab further. showHeading false leaves out this category's
        /// own heading (for a table that already has it as its title).
        /// </summary>
        public string ToString(bool showHeading)
        {
            var builder = new StringBuilder();
            Append(builder, showHeading, "");
            return builder.ToString();
        }

        private void Append(StringBuilder builder, bool showHeading, string indent)
        {
            if (showHeading)
            {
                builder.AppendLine(indent + Heading);
                indent += "\t";
            }
            foreach (var result in Results)
                builder.AppendLine(indent + result.Name + " = " + result.Value);
            foreach (var sub in SubCategories)
                sub.Append(builder, true, indent);
        }
    }
}
