/*
 * Builds a one-cell report table that lists the project's input settings as text. BuildText joins
 * up to three sections in order: general criteria, materials, performance and stress-strain
 * settings from BuildCriteria; seismic criteria from BuildSeismic; and project notes from
 * BuildNotes. BuildSeismic contributes only when some factored combination contains seismic loads.
 * Sections that come back null or empty are dropped, and each kept one is followed by a line
 * break. GenerateTable adds a row only when the joined text is not empty.
 */
using IXRARIX.Core.Utility;
using IXRARIX.Data.Report;
using IXRARIX.Core.Units;
using IXRARIX.Data.Load;
using IXRARIX.ConcreteSection.Data.Analysis;

using System;
using System.Linq;
using System.Text;

namespace IXRARIX.ConcreteSection.Data.Reporting.ProjectTables
{
    /// <summary>
    /// Displays input information.
    /// </summary>
    internal class ProjectSettingsTable : BaseReportTable
    {
        #region fields

        public new const string TitleString = "Project Settings";

        #endregion

        #region constructors

        public ProjectSettingsTable() :
            base(TitleString, TableGroup.Project, false)
        {
            AddTableColumn(TitleString, true, false);

            ResetTableDefaults();
            ShowColumnHeaders = false;
        }

        #endregion

        #region overrides

        public override string Description
        {
            get
            {
                return "Displays a list of input information for the project.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new ProjectSettingsTable();
        }

        public override Type DataType
        {
            get
            {
                return typeof(IReadOnlyProject);
            }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return true;
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            var hasRow = false;

            if (report.Project != null)
            {
                // Test mode returns true for any project without building the text. BuildCriteria
                // always returns a non-empty string, so a real run would also produce a row.
                if (testOnly)
                    return true;

                var summaryText = BuildText(report.Project);

                if (!string.IsNullOrEmpty(summaryText))
                {
                    hasRow = true;
                    AddRow().AddCell(0, summaryText);
                }
            }

            return hasRow;
        }

        private static string BuildText(IReadOnlyProject project)
        {
            // The array order sets the section order in the report. Null and empty entries are
            // filtered out before AppendLine, so a skipped section leaves no blank line behind.
            var summaryText = new[]
            {
                BuildCriteria(project),
                BuildSeismic(project),
                BuildNotes(project.Criteria),
            }
            .Enumerate()
            .Where(t => !string.IsNullOrEmpty(t))
            .Aggregate(new StringBuilder(), (current, t) => current.AppendLine(t));

            // An empty builder yields null rather than an empty string, and GenerateTable treats
            // that as no row.
            return summaryText.Length <= 0 ? null : summaryText.ToString();
        }

        private static string BuildCriteria(IReadOnlyProject project)
        {
            var criteria = project.Criteria;

            // A title or billing text that is blank or whitespace only is shown as "(none)".
            string title = string.IsNullOrWhiteSpace(criteria.ProjectTitle) ? "(none)" : criteria.ProjectTitle;
            string billingInformation = string.IsNullOrWhiteSpace(criteria.BillingInformation) ? "(none)" : criteria.BillingInformation;

            string nodalToleranceText = Unit.show(ETUnit.LENGTH_SMALL_UNIT, criteria.NodalTolerance,
                ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT);

            // The strength reduction line is built by SpecHelpers from both the strength reduction
            // setting and the transverse reinforcement setting.
            var strengthReductionDisplay = SpecHelpers.StrengthReductionDisplay(criteria.StrengthReduction, criteria.TransverseReinforcement);

            return
                "General Information:" +
                "\n\tProject Title: " + title +
                "\n\tBilling Information: " + billingInformation +
                "\n\tCoordinate System = " + criteria.CoordinateSystem.GetNiceName() +
                "\n\tLocation Tolerance = " + nodalToleranceText +
                "\n\t" + strengthReductionDisplay +
                "\n" +
                "\nMaterials:" +
                "\n\tConcrete = " + project.Model.Concrete.ShortName +
                "\n" +
                "\nPerformance vs. Accuracy:" +
                $"\n\tNumber of points used = {criteria.SlicePoints} per diagram" +
                $"\n\tNumber of interaction diagram slices used to create the interaction surface = {criteria.SliceCount} per quadrant" +
                "\n" +
                "\nStress-Strain Curve Information:" +
                $"\n\tUltimate concrete crushing strain, Epsu = {criteria.Epsu}" +
                $"\n\tConcrete strain at maximum stress, Epso = {criteria.Epso}" +
                $"\n\tf'c multiplier for concrete stress at Epso = {criteria.MaximumStressFactor}" +
                $"\n\tConfinement factor, gamma = {criteria.Gamma}" +
                "\n";
        }

        private static string BuildNotes(Criteria criteria)
        {
            // Each newline in the notes is replaced by a newline plus a tab, which indents every
            // note line under the heading. For example, "a\nb" becomes "\ta\n\tb".
            return string.IsNullOrEmpty(criteria.ProjectNotes) ? null : "Project Notes:" + "\n\t" + criteria.ProjectNotes.Replace("\n", "\n\t") + "\n";
        }

        private static string BuildSeismic(IReadOnlyProject project)
        {
            // The seismic section is shown only when at least one factored combination has
            // ContainsSeismic set. With no combinations, Any is false and the section is skipped.
            if (!project.LoadManager.FactoredCombinations.Any(fc => fc.ContainsSeismic))
                return null;

            var criteria = project.Criteria;

            var summary =
                "Seismic Criteria:" +
                $"\n\tOccupancy Risk Category = {criteria.RiskCategory}" +
                $"\n\tSeismic Design Category = {criteria.SeismicDesignCategory}" +
                $"\n\tSpectral Acceleration SDS = {criteria.SDS}" +
                $"\n\tOverstrength (Omega): X = {criteria.OmegaX}, Y = {criteria.OmegaY}, Z = {criteria.OmegaZ}" +
                $"\n\tRedundancy (Rho): X = {criteria.RhoX}, Y = {criteria.RhoY}, Z = {criteria.RhoZ}" +
                "\n\tType 5 Irregularity = " + criteria.Type5Irregularity.YesNoText() +
                "\n\tEnforce Cover = " + criteria.EnforceCover.YesNoText();

            // The cover value is shown only when cover enforcement is on, formatted with the
            // small-length unit.
            if (criteria.EnforceCover)
            {
                summary += "\n\tCover = " + Unit.ShowWithUnit(criteria.Cover, ETUnit.LENGTH_SMALL_UNIT) + "\n";
            }

            return summary;
        }
        #endregion
    }
}
