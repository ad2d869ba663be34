using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.ConcreteSection.Data.Reporting.ModelTables;
using IXRARIX.ConcreteSection.Data.Reporting.ResultTables;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Tests.Analysis;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.Load;
using IXRARIX.Data.Report;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Reports
{
    /// <summary>
    /// The report table framework through the program's unity check table. The report and the
    /// project the table reads are given here as interfaces answering from a list of values; the
    /// program's TextReport of a real project (and the settings panel's Extremes Only on its unity
    /// table) is tested in ProjectAnalysisTests, and Report Selected and the header sort through the
    /// controller at the end of this class.
    /// </summary>
    [Collection("Controller")]
    public class ReportTests
    {
        /// <summary>
        /// An interface whose properties answer from a dictionary by name.
        /// </summary>
        public class Given : DispatchProxy
        {
            public Dictionary<string, object> Values;

            public static T Make<T>(Dictionary<string, object> values)
            {
                var proxy = DispatchProxy.Create<T, Given>();
                ((Given)(object)proxy).Values = values;
                return proxy;
            }

            protected override object Invoke(MethodInfo method, object[] args) => Values[method.Name.Replace("get_", "")];
        }

        private static FactoredCombination Combination(int id, string name)
        {
            var combination = new FactoredCombination(name, name, CombinationType.Strength, false, true);
            combination.PrivateProjectSetID(id);
            return combination;
        }

        /// <summary>
        /// A report of a project with these unity checks and combinations.
        /// </summary>
        private static IProgramTextReport Report(IEnumerable<Unity> checks, IEnumerable<FactoredCombination> combinations)
        {
            var project = Given.Make<IReadOnlyProject>(new Dictionary<string, object> { { "UnityChecks", checks.ToList() } });
            return Given.Make<IProgramTextReport>(new Dictionary<string, object>
            {
                { "Project", project },
                { "FactoredCombinations", combinations.ToList() },
            });
        }

        private static Unity Check(FactoredCombination combination, double unity, double mx) =>
            new Unity(unity, new Point3D(2 * mx, 0), new SectionLoad(100, mx, 0, combination.ID, combination.Name, ""));

        private static (UnityCheckTable table, IProgramTextReport report) ThreeChecks()
        {
            var c1 = Combination(1, "C1");
            var c2 = Combination(2, "C2");
            var c3 = Combination(3, "C3");
            var report = Report(new[] { Check(c2, 1.2, 240), Check(c1, 0.5, 120), Check(c3, 0.8, 360) }, new[] { c1, c2, c3 });
            return (new UnityCheckTable(), report);
        }

        private static string[] Column(IReportTable table, int col) =>
            Enumerable.Range(0, table.GeneratedRowCount).Select(r => table.GeneratedCell(r, col).Text).ToArray();

        // One row per checked combination, sorted on the first column; the largest unity is the
        // column's high extreme, and the text has the title, the headers with units and the rows.
        [Fact]
        public void UnityTableListsTheChecksSortedWithTheirExtremeAndAsText()
        {
            var (table, report) = ThreeChecks();

            Assert.True(table.Generate(report));

            Assert.Equal(new[] { "C1", "C2", "C3" }, Column(table, 0));
            Assert.Equal(new[] { "0.5", "1.2", "0.8" }, Column(table, 1));
            Assert.Equal(new[] { ExtremeType.None, ExtremeType.High, ExtremeType.None },
                         Enumerable.Range(0, 3).Select(r => table.GeneratedCell(r, 1).Extreme));
            Assert.Same(report.FactoredCombinations.ElementAt(1), table.GeneratedRows[1].Source);

            var lines = table.AsDelimitedText(report, '\t').Split('\n').Select(l => l.TrimEnd('\r')).ToArray();
            Assert.Equal("Moment Unity Checks", lines[0]);
            Assert.StartsWith("Factored Combination\tMoment Unity\tMoment Demand (", lines[1]);
            Assert.StartsWith("C2\t1.2\t", lines[3]);
            Assert.Equal(5, lines[3].Split('\t').Length);
        }

        // Descending order reverses the sort column; with extremes only, just the row holding the
        // highest unity stays.
        [Fact]
        public void SortOrderAndExtremesOnlyChooseTheRows()
        {
            var (table, report) = ThreeChecks();

            table.ToggleSortOrder();
            table.Generate(report);
            Assert.Equal(new[] { "C3", "C2", "C1" }, Column(table, 0));

            table.ExtremeFilter = new ExtremeFilter(true);
            table.Generate(report);
            Assert.Equal(new[] { "C2" }, Column(table, 0));
        }

        // Checks of combinations the report leaves out add no row; with none left the table is its
        // empty form: title and headers.
        [Fact]
        public void UnityTableWithoutReportedChecksIsItsEmptyForm()
        {
            var c1 = Combination(1, "C1");
            var report = Report(new[] { Check(c1, 0.5, 120) }, new FactoredCombination[0]);
            var table = new UnityCheckTable();

            Assert.False(table.WouldGenerateRows(report));
            Assert.False(table.Generate(report));

            Assert.Equal(0, table.GeneratedRowCount);
            var lines = table.AsDelimitedText(report, '\t').Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l.Length > 0).ToArray();
            Assert.Equal(2, lines.Length);
            Assert.Equal("Moment Unity Checks", lines[0]);
        }

        // Report Selected in the model view (as UICommands.ReportSelectedItems calls it): two bars,
        // the area and a vertex each give their own table with the selected objects' values only;
        // with nothing selected it fails (the program shows "Nothing was found to report ..."). The
        // full report lists all four bars.
        [Fact]
        public void ReportSelectedGivesTheSelectedObjectsTablesAndTheFullReportTheBars()
        {
            var project = ProjectAnalysisTests.NewColumn();
            var cs = CS.Controller;
            Unit.UnitStyle = "Metric";
            TableFactory.InitializeTableFactory(ProjectAnalysisTests.TextTables);
            string Selected(params BaseData[] items)
            {
                cs.ChangeSelection(items);
                return cs.CreateSelectedModelReport(project.ServiceCases.First()) ? cs.ActiveTextReport.AsDelimitedText('\t').Replace("\r", "") : null;
            }

            var bars = project.Reinforcement.OrderBy(r => r.Y).ThenBy(r => r.X).ToList();
            const string barHead = "Reinforcement\nReinforcement\tX (mm)\tY (mm)\tSize\tArea (mm²)\nR1\t-140\t-240\t25M\t499\nR2\t140\t-240\t25M\t499\n";
            Assert.Equal(barHead + "\n", Selected(bars[0], bars[1]));
            Assert.Equal("Concrete Areas\nArea\tVertices\tNet Area (mm²)\nB1\t4\t240,000\n\n", Selected(project.Areas.Single()));
            Assert.Equal("Vertex Locations\nVertex\tX (mm)\tY (mm)\nV1\t-200\t-300\n\n", Selected(project.Vertices.OrderBy(v => v.X + v.Y).First()));
            Assert.Null(Selected());

            Assert.True(cs.CreateFullProjectReport());
            Assert.Contains(barHead + "R3\t-140\t240\t25M\t499\nR4\t140\t240\t25M\t499\n", cs.ActiveTextReport.AsDelimitedText('\t').Replace("\r", ""));
            cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
        }

        // A click on a column header of the Report tab (here X of the bars) sorts the table on it;
        // a second click on the same header flips the order back.
        [Fact]
        public void SecondSortOnTheSameColumnFlipsTheOrder()
        {
            ProjectAnalysisTests.NewColumn();
            var table = SelectedInFullReport<ReinforcementAreasReportTable>();

            Assert.True(CS.Controller.ActiveReportSortTableColumn(table.Title, 1));
            Assert.Equal(new[] { "140", "140", "-140", "-140" }, Generated(table, 1));
            Assert.True(CS.Controller.ActiveReportSortTableColumn(table.Title, 1));
            Assert.Equal(new[] { "-140", "-140", "140", "140" }, Generated(table, 1));
            CS.Controller.CloseProject(ProjectFile.CloseOption.SilentForceClose);
        }

        /// <summary>
        /// The project's full report with its table of type T selected, as a click inside it in
        /// the Report tab does.
        /// </summary>
        internal static T SelectedInFullReport<T>() where T : IReportTable
        {
            Unit.UnitStyle = "Metric";
            TableFactory.InitializeTableFactory(ProjectAnalysisTests.TextTables);
            Assert.True(CS.Controller.CreateFullProjectReport());
            var table = CS.Controller.ActiveTextReport.IncludedTables.OfType<T>().Single();
            Assert.True(CS.Controller.SetActiveReportTable(table.Title));
            return table;
        }

        internal static string[] Generated(IReportTable table, int col)
        {
            ((TextReport)CS.Controller.ActiveTextReport).GetGeneratedReportTables();
            return Column(table, col);
        }
    }
}
