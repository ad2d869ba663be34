/*
 * Builds a one-cell report table that lists the project's model errors and warnings.
 * IsAvailableForProject and GenerateTable each gather the messages by calling
 * IsModelFreeFromProblems with fresh lists, and availability is the negation of that call's
 * result. GenerateTable writes a "Check Information:" heading, then one "Error: " line per error,
 * then one "Warning: " line per warning, all in one cell.
 */
using System;
using System.Collections.Generic;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ProjectTables
{
    /// <summary>
    /// Displays warning information.
    /// </summary>
    public class WarningsTable : BaseReportTable
    {
        #region fields

        public new const string TitleString = "Warnings/Errors";

        #endregion

        #region constructors

        public WarningsTable() :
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
                return "Displays a list of warning information.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new WarningsTable();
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
            // The lists are needed by the call, but only its returned flag is used here.
            var errors = new List<string>();
            var warnings = new List<string>();
            return !project.IsModelFreeFromProblems(errors, warnings);
        }

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            var hasRow = false;

            if (report.Project != null)
            {
                var project = report.Project;
                var errors = new List<string>();
                var warnings = new List<string>();
                project.IsModelFreeFromProblems(errors, warnings);

                // In test mode the table has content only if at least one error or warning was
                // collected. Otherwise it returns false.
                if ((errors.Count > 0 || warnings.Count > 0) && testOnly)
                    return true;

                if (testOnly)
                    return false;

                // Outside test mode a row is added even when both lists are empty, and then it
                // holds only the heading line.
                var row = AddRow();

                int column = 0;

                string warningsText = "Check Information:\n";

                // All errors are written before any warnings, one message per line, each ending in
                // a newline.
                foreach (string error in errors)
                {
                    warningsText += "Error: " + error + "\n";
                }

                foreach (string warning in warnings)
                {
                    warningsText += "Warning: " + warning + "\n";
                }

                row.AddCell(column++, warningsText);

                hasRow = true;
            }

            return hasRow;
        }
        #endregion
    }
}
