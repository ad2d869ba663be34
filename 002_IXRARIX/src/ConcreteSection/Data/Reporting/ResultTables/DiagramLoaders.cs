using System;
using System.Linq;

using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Units;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting.ResultTables
{
    /// <summary>
    /// Returns information in columnular form for MY interaction diagrams
    /// </summary>
    public class MYDiagramTable : BaseReportTable
    {
        //this 'static' property is used for reporting documentation
        public const string TitleString = "P-MY Diagram Table";

        // Set up the table columns when object constructed and set defaults
        public MYDiagramTable() : base(TitleString, TableGroup.Results)
        {
            // first define all of the table heading information
            AddTableColumn("P", ETUnit.FORCE_UNIT);
            AddTableColumn("MY", ETUnit.MOMENT_UNIT);
            AddTableColumn(@"εt", ETUnit.UNITLESS_UNIT, true, true);
            AddTableColumn("ϕ", ETUnit.UNITLESS_UNIT, true, true);
            AddTableColumn("N.A. α", ETUnit.ANGLE_UNIT, true, true);
            AddTableColumn("N.A. Δ", ETUnit.LENGTH_SMALL_UNIT, true, true);
            AddTableColumn("Point", false, true);

            // set defaults
            ExtremeFilter = ExtremeFilter.ShowAllDefault;
            ResetTableDefaults();
        }

        public override string Description
        {
            get
            {
                return "Tabular form of the P-MY interaction diagram.";
            }
        }

        // The clone of every report table object is done the same way
        public override ReportTable CloneDefault()
        {
            return new MYDiagramTable();
        }

        // The the data type of the object that is the source of the table information - may be null if the table has no source
        public override Type DataType { get => typeof(InteractionDiagram); }

        // Is this table available for the given project
        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.InteractionDiagrams.Any(d => d.Type == DiagramType.MomentY);
        }


        /// <summary>
        /// Fill the table with data
        /// </summary>
        /// <param name="report">the parent report to use for returning the collection of objects to use for the table</param>
        /// <param name="testOnly">if true, check only that data exists</param>
        /// <returns></returns>
        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool dataAvailable = false;

            // Only the first MomentY diagram is listed; any further diagrams of that type are
            // ignored.
            InteractionDiagram diagram = report.Project.InteractionDiagrams.Where(d => d.Type == DiagramType.MomentY).FirstOrDefault() as InteractionDiagram;

            if (diagram != null)
            {

                // Rows follow the order of XValues, and YValues, Strains, Phi, Alpha and Delta are
                // indexed by the same i, so each must hold at least XValues.Count entries or the
                // indexer throws.
                for (int i = 0; i < diagram.XValues.Count; i++)
                {
                    dataAvailable = true;

                    // In test mode the method returns as soon as one point exists, before any row
                    // is added, so the table stays empty.
                    if (testOnly)
                        return dataAvailable;

                    // Rows carry no source object (null), because a diagram point has no analysis
                    // case of its own.
                    var row = AddRow(null);

                    // The first column shows YValues and the second XValues, so YValues holds P
                    // and XValues holds MY; the header order "P", "MY" depends on this swap.
                    row.AddCell(0, diagram.YValues[i]);
                    row.AddCell(1, diagram.XValues[i]);
                    row.AddCell(2, diagram.Strains[i]);
                    // ϕ is shown only under ACI strength reduction; otherwise NaN is written so
                    // the cell has no usable factor.
                    row.AddCell(3, report.Project.Criteria.StrengthReduction == Analysis.StrengthReduction.ACI ? diagram.Phi[i] : double.NaN);
                    row.AddCell(4, diagram.Alpha[i]);
                    row.AddCell(5, diagram.Delta[i]);
                    // The point index is the position in the diagram lists, counted from 0.
                    row.AddCell(6, i);
                }
            }
            // False when no MomentY diagram exists or it has no points.
            return dataAvailable;

        }

    }

    /// <summary>
    /// Returns information in columnular form for MX interaction diagrams
    /// </summary>
    public class MXDiagramTable : BaseReportTable
    {
        //this 'static' property is used for reporting documentation
        public const string TitleString = "P-MX Diagram Table";

        // Set up the table columns when object constructed and set defaults
        public MXDiagramTable() : base(TitleString, TableGroup.Results)
        {
            // first define all of the table heading information
            AddTableColumn("P", ETUnit.FORCE_UNIT);
            AddTableColumn("MX", ETUnit.MOMENT_UNIT);
            AddTableColumn("εt", ETUnit.UNITLESS_UNIT, true, true);
            AddTableColumn("ϕ", ETUnit.UNITLESS_UNIT, true, true);
            AddTableColumn("N.A. α", ETUnit.ANGLE_UNIT, true, true);
            AddTableColumn("N.A. Δ", ETUnit.LENGTH_SMALL_UNIT, true, true);
            AddTableColumn("Point", false, true);

            // set defaults
            ExtremeFilter = ExtremeFilter.ShowAllDefault;
            ResetTableDefaults();
        }

        public override string Description
        {
            get
            {
                return "Tabular form of the P-MX interaction diagram.";
            }
        }

        // The clone of every report table object is done the same way
        public override ReportTable CloneDefault()
        {
            return new MXDiagramTable();
        }

        // The the data type of the object that is the source of the table information - may be null if the table has no source
        public override Type DataType { get => typeof(InteractionDiagram); }

        // Is this table available for the given project
        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.InteractionDiagrams.Any(d => d.Type == DiagramType.MomentX);
        }

        /// <summary>
        /// Fill the table with data
        /// </summary>
        /// <param name="report">the parent report to use for returning the collection of objects to use for the table</param>
        /// <param name="testOnly">if true, check only that data exists</param>
        /// <returns></returns>
        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool dataAvailable = false;

            InteractionDiagram diagram = report.Project.InteractionDiagrams.Where(d => d.Type == DiagramType.MomentX).FirstOrDefault() as InteractionDiagram;

            if (diagram != null)
            {

                // XValues.Count sets the row count; the other lists must be at least as long.
                for (int i = 0; i < diagram.XValues.Count; i++)
                {
                    dataAvailable = true;

                    // Leaving the loop here reaches the return below with dataAvailable true, the
                    // same result as returning straight away.
                    if (testOnly)
                        break;

                    var row = AddRow(null);

                    // As in the MY table, YValues holds P and XValues holds MX, hence the swapped
                    // indices.
                    row.AddCell(0, diagram.YValues[i]);
                    row.AddCell(1, diagram.XValues[i]);
                    row.AddCell(2, diagram.Strains[i]);
                    // NaN in place of ϕ when strength reduction is not ACI.
                    row.AddCell(3, report.Project.Criteria.StrengthReduction == Analysis.StrengthReduction.ACI ? diagram.Phi[i] : double.NaN);
                    row.AddCell(4, diagram.Alpha[i]);
                    row.AddCell(5, diagram.Delta[i]);
                    row.AddCell(6, i);

                }
            }
            return dataAvailable;
        }

    }

    /// <summary>
    /// Returns information in columnular form for the interaction surface
    /// </summary>
    public class InteractionSurfaceTable : BaseReportTable
    {
        //this 'static' property is used for reporting documentation
        public const string TitleString = "Interaction Surface Table";

        // Set up the table columns when object constructed and set defaults
        public InteractionSurfaceTable() : base(TitleString, TableGroup.Results)
        {
            // first define all of the table heading information
            AddTableColumn("P", ETUnit.FORCE_UNIT);
            AddTableColumn("MX", ETUnit.MOMENT_UNIT);
            AddTableColumn("MY", ETUnit.MOMENT_UNIT);
            AddTableColumn("εt", ETUnit.UNITLESS_UNIT, true, true);
            AddTableColumn("ϕ", ETUnit.UNITLESS_UNIT, true, true);
            AddTableColumn("N.A. α", ETUnit.ANGLE_UNIT, true, true);
            AddTableColumn("N.A. Δ", ETUnit.LENGTH_SMALL_UNIT, true, true);
            AddTableColumn("Point", false, true);

            // set defaults
            ExtremeFilter = ExtremeFilter.ShowAllDefault;
            ResetTableDefaults();
        }

        public override string Description
        {
            get
            {
                return "Tabular form of the interaction surface";
            }
        }

        // The clone of every report table object is done the same way
        public override ReportTable CloneDefault()
        {
            return new InteractionSurfaceTable();
        }

        // The the data type of the object that is the source of the table information - may be null if the table has no source
        public override Type DataType { get => typeof(InteractionSurface); }

        // Is this table available for the given project
        public override bool IsAvailableForProject(IReadOnlyProject project)
        {
            return project.InteractionDiagrams.Any(d => d is InteractionSurface);
        }

        /// <summary>
        /// Fill the table with data
        /// </summary>
        /// <param name="report">the parent report to use for returning the collection of objects to use for the table</param>
        /// <param name="testOnly">if true, check only that data exists</param>
        /// <returns></returns>
        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            bool dataAvailable = false;

            // Any diagram that is not an InteractionSurface becomes null and is filtered out; only
            // the first surface found is listed.
            InteractionSurface interactionSurface = report.Project.InteractionDiagrams.Select(d => d as InteractionSurface).Where(d => d != null).FirstOrDefault();

            if (interactionSurface != null)
            {
                // P sets the row count; MX, MY, Strain, Phi, Alpha and Delta are read at the same
                // index and must be at least as long.
                for (int i = 0; i < interactionSurface.P.Count; i++)
                {
                    dataAvailable = true;

                    if (testOnly)
                        break;

                    var row = AddRow(null);

                    row.AddCell(0, interactionSurface.P[i]);
                    row.AddCell(1, interactionSurface.MX[i]);
                    row.AddCell(2, interactionSurface.MY[i]);
                    row.AddCell(3, interactionSurface.Strain[i]);
                    // ϕ is meaningful only for ACI strength reduction, so other criteria show NaN.
                    row.AddCell(4, report.Project.Criteria.StrengthReduction == Analysis.StrengthReduction.ACI ? interactionSurface.Phi[i] : double.NaN);
                    row.AddCell(5, interactionSurface.Alpha[i]);
                    row.AddCell(6, interactionSurface.Delta[i]);
                    // Column 7 is the Point column, the 0-based index on the surface.
                    row.AddCell(7, i);

                }
            }
            return dataAvailable;
        }
    }
}
