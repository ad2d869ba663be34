/*
 * Presents the open project's cracked results, initial stiffness and uncracked results as
 * read-only rows, each grouped under its report heading. If any of the three is unavailable, a
 * single placeholder row is shown instead. SectionPropertyInspector's HandelChange invalidates the
 * categories before refreshing, so the rows are rebuilt.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using IXRARIX.Data;
using IXRARIX.ConcreteSection.Management.ViewModels.Results;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.UI.Inspector;
using IXRARIX.Core.Utility.Reporting;
using IXRARIX.ConcreteSection.Data.Analysis;

namespace IXRARIX.ConcreteSection.Inspectors.Results
{
    public class SectionPropertyInspector : SingleInspector<UISectionProperties>
    {
        /// <summary>
        /// Invalidation comes before Refresh so that the refresh picks up rebuilt categories.
        /// </summary>
        public void HandelChange()
        {
            this.OnCategoriesInvalid();
            this.Refresh();
        }
    }

    [DisplayName("Section Properties")]
    public class UISectionProperties : UIBaseResult
    {
        /// <summary>
        /// One shared static list, returned whenever any of the three results is missing.
        /// </summary>
        private static IEnumerable<IXRARIXPropertyInfo> NoResults = new List<IXRARIXPropertyInfo>() { new ReadOnlyPropertyInfo("Results", "Results", "Please wait for a succesful analysis to complete.", "Results", "Results Not Available") };

        /// <summary>
        /// Read again on each access, so it follows project changes; null when no project is open.
        /// </summary>
        private UncrackedResults mUncracked
        {
            get
            {
                return Controller.IsProjectOpen ? Controller.Project.UncrackedResults : null;
            }
        }

        private InitialStiffness mStiff
        {
            get
            {
                return Controller.IsProjectOpen ? Controller.Project.InitialStiffness : null;
            }
        }

        private CrackedResults mCracked
        {
            get
            {
                return Controller.IsProjectOpen ? Controller.Project.CrackedResults : null;
            }
        }

        public UISectionProperties()
        {
        }

        public override IEnumerable<IXRARIXPropertyInfo> BrowsableProperties()
        {
            // All three results are required; if one is missing, nothing partial is shown.
            if (this.mUncracked == null || this.mCracked == null || this.mStiff == null)
            {
                return NoResults;
            }

            // Row order is cracked, then stiffness, then uncracked. Within each, the top-level
            // results come first, then the sub-categories in order.
            var properties = (BuildProperties(this.mCracked.Report()).Concat(BuildProperties(this.mStiff.Report())).Concat(BuildProperties(this.mUncracked.Report()))).ToList();
            return properties;
        }

        private static IEnumerable<IXRARIXPropertyInfo> BuildProperties(ReportCategory category)
        {
            // Flattens only one level of sub-categories; deeper nesting is not read.
            var allfprops = SingleCategory(category.Heading, category.Results).Concat(category.SubCategories.SelectMany(sub => SingleCategory(sub.Heading, sub.Results)));
            return allfprops;
        }

        private static IEnumerable<IXRARIXPropertyInfo> SingleCategory(string heading, IEnumerable<ReportResult> results)
        {
            // The entry name serves as both ID and label, so the same name under different
            // headings gives repeated IDs.
            return results.Select(entry => new ReadOnlyPropertyInfo(entry.Name, entry.Name, entry.Description, heading, entry.Value));
        }
    }
}
