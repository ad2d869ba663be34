/*
 * Shows the project's initial stiffness result as one cell of preformatted text, with the column
 * headers hidden. GenerateTable reuses IsAvailableForProject, so the table has a row exactly when
 * InitialStiffness is not null. With testOnly set, it returns before the text is built.
 */
using System;

using IXRARIX.Data.Report;
using Reporting = IXRARIX.Core.Utility.Reporting;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    public class InitialStiffnessTable : BaseReportTable
    {
        public const string TitleString = "Initial Stiffness";


        public InitialStiffnessTable() :
            base(TitleString, TableGroup.Results, false)
        {
            AddTableColumn(TitleString);
            ResetTableDefaults();

            ShowColumnHeaders = false;
        }


        public override string Description =>
                "Displays the intial moments of inertia of the section "
                + "when the concrete and the steel are behaving nearly linearly.";

        public override ReportTable CloneDefault()
        {
            return new InitialStiffnessTable();
        }

        public override Type DataType
        {
            get { return typeof(IReadOnlyProject); }
        }

        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            // A null stiffness result means there is nothing to show, so the table is neither
            // offered nor generated.
            return project.InitialStiffness != null;
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            var hasResult = false;

            if (IsAvailableForProject(report.Project))
            {
                hasResult = true;
                if (testOnly)
                {
                    return hasResult;
                }

                var contents = report.Project.InitialStiffness.Report();

                var row = AddRow(null);

                // The whole report text fills column 0 of a single row, and that row carries no
                // data object.
                row.AddCell(0, contents.ToString(false));
            }

            return hasResult;
        }
    }
}
