/*
 * Builds a one-cell report table that summarizes the project's model as a block of text.
 * GenerateTable reads the report's project and formats the boundary net area in the small-area
 * unit. It then appends the number of reinforcing bars, the number of service cases that have
 * loads followed by their names, and the number of loads, and puts the whole text into a single
 * row. In test mode it only reports whether a row would be produced and adds nothing.
 */
using System;
using System.Linq;
using IXRARIX.Core.Units;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.Data.Report;
using IXRARIX.Data.Load;

namespace IXRARIX.ConcreteSection.Data.Reporting.ModelTables
{
    /// <summary>
    /// Summarize Model Table Class
    /// </summary>
    internal class ModelSummaryTable : BaseReportTable
    {
        #region fields

        public new const string TitleString = "Model Summary";

        #endregion

        #region constructors

        public ModelSummaryTable() :
            base(TitleString, TableGroup.Model, false)
        {
            // The single column carries the title text, and column headers are turned off below,
            // so the table renders as one plain text block.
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
                return "Displays a summary of the model elements in this model.";
            }
        }

        public override ReportTable CloneDefault()
        {
            return new ModelSummaryTable();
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
            bool hasRow = false;

            if (report.Project != null)
            {
                IReadOnlyProject project = report.Project;

                // Returning here, before AddRow, answers the test question without leaving a row
                // in the table.
                if (testOnly)
                    return true;

                TableRow row = AddRow();

                int column = 0;

                var summaryText = $"Model Summary:\n";


                summaryText += "     Concrete Boundary Net Area: " + Unit.show(ETUnit.AREA_SMALL_UNIT,
                    project.Model.Boundary.NetArea, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT);

                // The reinforcement and load lines are left out when those collections are empty.
                // The service case line is always written, even as "0 Service Case(s) With Loads".
                if (project.Reinforcement.Any())
                    summaryText += "\n     " + project.Reinforcement.Count().ToString() + " Steel Reinforcing 'Bars'(s)";

                summaryText += "\n     " + project.ServiceCases.Count(sc => !sc.IsEmpty).ToString() + " Service Case(s) With Loads";
                // The first flag picks ": " before the first name and ", " before each later one,
                // so non-empty cases A and B give ": A, B". With no such cases nothing follows the
                // count.
                bool first = true;
                foreach (var scase in project.ServiceCases.Where(sc => !sc.IsEmpty))
                {
                    if (first)
                        summaryText += ": ";
                    else
                        summaryText += ", ";
                    first = false;

                    summaryText += scase.Name;
                }

                if (project.Loads.Any())
                    summaryText += "\n     " + project.Loads.Count().ToString() + " Load(s)";

                row.AddCell(column++, summaryText);

                hasRow = true;
            }

            return hasRow;
        }

        #endregion
    }
}
