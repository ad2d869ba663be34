using System;
using System.Linq;
using System.Threading.Tasks;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.ConcreteSection.Data.Reporting.ResultTables;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Management.ViewModels;
using IXRARIX.ConcreteSection.Tests.Reports;
using IXRARIX.ConcreteSection.Validation;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Units;
using IXRARIX.Data.Load;
using IXRARIX.Data.Management;
using IXRARIX.Data.Materials;
using IXRARIX.Data.Report;
using IXRARIX.UI.Utilities;
using IXRARIX.Data;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Analysis
{
    [Collection("Controller")]
    public class ProjectAnalysisTests
    {
        private const double Mm = 1 / 25.4;

        /// <summary>
        /// What App does in validation mode before the scripts run (past the licence gate).
        /// </summary>
        internal static void Start()
        {
            Product.Construct(IXRARIXProduct.CS, "ConcreteSection", 4, "4.00.0003", new DateTime(2025, 7, 1), "0E6D");
            CS.Controller.SetUI(ValidationUI.Instance);
            if (CS.Controller.Startup(null) == LaunchAction.Exit)
            {
                // Start-up stops where no printer is installed, as on the build machine; the data
                // it would load after that check is loaded here.
                Assert.False(Printers.HavePrinters);
                Unit.InitializeUnitsStystem();
                Assert.Empty(MaterialDatabase.LoadDatabase());
                Assert.Empty(BuildingCodes.LoadDatabase());
            }
        }

        /// <summary>
        /// The program's headless start, then a new empty project in place of the one open.
        /// </summary>
        internal static Project NewProject()
        {
            Start();
            CS.Controller.CloseProject(IXRARIX.Core.Utility.ProjectFile.CloseOption.SilentForceClose);
            Assert.True(CS.Controller.NewProject());
            return (Project)CS.Controller.Project;
        }

        /// <summary>
        /// The program's headless start (validation UI), then a new project with the quick-add
        /// rectangle of 400 x 600 mm and two 25M bars top and bottom (cover 47.4 mm, no stirrup, so
        /// the bars sit 60 mm in from each face).
        /// </summary>
        internal static Project NewColumn()
        {
            NewProject();
            var cs = CS.Controller;
            var bars = BeamReinforcement.Empty.With(BeamBarLocation.TopContinuous, 2, RebarSize.REBAR_25M)
                                              .With(BeamBarLocation.BottomContinuous, 2, RebarSize.REBAR_25M);
            double cover = 47.4 * Mm;
            var quick = new QuickAngularShape(new RectangleShape(600 * Mm, 400 * Mm), bars, new ConcreteBeamCover(cover, cover, cover), 0);
            Assert.Null(quick.Error);
            Assert.True(cs.QuickAdd(quick));
            return (Project)cs.Project;
        }

        /// <summary>
        /// Gives a service case a load and sets its values, as Apply Load and the load inspector do.
        /// </summary>
        internal static void AddLoad(ServiceCase serviceCase, double p, double mx = 0, double my = 0)
        {
            Assert.True(CS.Controller.AddLoad(serviceCase));
            var template = new Load(serviceCase.Load) { Axial = p, Mx = mx, My = my };
            Assert.True(CS.Controller.ModifyLoads(new ModificationSet<Load> { new ModificationPair<Load>(serviceCase.Load, template) }));
        }

        /// <summary>
        /// Runs the pipeline from the model and waits for its analysis-done message.
        /// </summary>
        internal static Change Analyze() => FirstChange(CS.Controller.RunAnalysis, TimeSpan.FromMinutes(2), ChangeType.AnalysisDone);

        /// <summary>
        /// Does the action and waits for the first message of one of the given types.
        /// </summary>
        private static Change FirstChange(Action action, TimeSpan wait, params ChangeType[] types)
        {
            var done = new TaskCompletionSource<Change>();
            EventHandler<Change> handler = (s, c) => { if (types.Contains(c.Type)) done.TrySetResult(c); };
            ValidationUI.Instance.MessageEvent += handler;
            try
            {
                action();
                Assert.True(done.Task.Wait(wait), "no " + string.Join(" or ", types) + " message came");
                return done.Task.Result;
            }
            finally
            {
                ValidationUI.Instance.MessageEvent -= handler;
            }
        }

        // Hand values as in ColumnAnalysisTests: Ag = 372.0 in², As = 4 × 25M; A = Ag + (n - 1) As,
        // centroid at the centre, Ix = b h³/12 + (n - 1) As y²; P0 = 0.85 f'c (Ag - As) + fy As,
        // which the diagram's points, divided by their φ, reach as the tied-column cap 0.80 P0;
        // pure bending about X within 2 % of the stress-block φMn (both layers, 25M bars of 400W
        // steel, fy 58 ksi, tension-controlled) of 0.9 × 1837.5 = 1653.7 kip-in. Dead load
        // (100 kip, 300 kip-in) alone lies inside; with the live case's 3000 kip-in it lies outside.
        [Fact]
        public void ServiceCaseIsAnalysedThroughTheProject()
        {
            var project = NewColumn();
            var dead = project.ServiceCases.First();
            var live = project.ServiceCases.First(s => s != dead);
            AddLoad(dead, 100, 300, 50);
            AddLoad(live, 100, 3000, 50);
            var change = Analyze();
            Assert.Null(change.ErrorMsg);

            double b = 400 * Mm, h = 600 * Mm;
            var bars = project.Reinforcement.ToList();
            Assert.Equal(4, bars.Count);
            double As = bars.Sum(r => r.Section.Area);
            var uncracked = project.UncrackedResults;
            double n = uncracked.n;
            Assert.InRange(uncracked.Area / (b * h + (n - 1) * As), 0.9999, 1.0001);
            Assert.Equal(0, uncracked.Xcg, 6);
            Assert.Equal(0, uncracked.Ycg, 6);
            Assert.InRange(uncracked.Ix / (b * h * h * h / 12 + (n - 1) * bars.Sum(r => r.Section.Area * r.Y * r.Y)), 0.999, 1.001);

            double fc = project.Model.Concrete.Fc, fy = bars[0].Steel.Fy;
            double p0 = 0.85 * fc * (b * h - As) + fy * As;
            var surface = project.Surface;
            double nominalMax = surface.P.Select((p, i) => p / surface.Phi[i]).Max();
            Assert.InRange(nominalMax / (0.80 * p0), 0.999, 1.001);
            Assert.InRange(project.CrackedResults.Mox / 1653.7, 0.98, 1.02);

            var unities = project.UnityChecks.ToList();
            Assert.Contains(unities, u => u.MomentUnity < 1 && u.Demand.MX < 1000);
            Assert.Contains(unities, u => u.MomentUnity > 1 && u.Demand.MX > 1000);

            // Concrete stress at two strains of the case that solved (1.4 D, the whole section in
            // compression): its least and most strained corners, both below εo, on the parabola
            // fppc (2 ε/εo - (ε/εo)²), fppc = K f'c × 1 (ACI leaves f'c unreduced).
            var criteria = project.Criteria;
            Assert.Equal(StrengthReduction.ACI, criteria.StrengthReduction);
            double e0 = criteria.Epso, fppc = criteria.MaximumStressFactor * fc;
            var points = project.Results.SelectMany(rc => rc.ConcreteResult.StressStrain).SelectMany(m => m.Points).OrderBy(q => q.Strain).ToList();
            foreach (var q in new[] { points.First(), points.Last() })
            {
                Assert.InRange(q.Strain, 0, e0);
                double a = q.Strain / e0;
                Assert.Equal(fppc * (2 * a - a * a), q.Stress, 9);
            }

            // The report lists the text tables and carries the project's values into them.
            var report = ReportOf(project);
            Assert.Equal(TextTables, report.AvailableTables.Select(t => t.GetType()));
            var text = report.AsDelimitedText('\t').Replace("\r", "");
            Assert.Contains("Concrete Boundary Net Area: 240,000 mm²\n     4 Steel Reinforcing 'Bars'(s)\n     2 Service Case(s) With Loads: D, L\n", text);
            Assert.Contains("Centroid\tD\t444.82\t33.9\t5.65\nCentroid\tL\t444.82\t338.95\t5.65\n", text);
            Assert.Contains("Area = 253,980 mm²\nXc = 0 mm\nYc = 0 mm\nIx = 8,005,793,461 mm⁴\n", text);
            Assert.Contains("LRFD 1\t0.1444\t", text);
            Assert.Contains("LRFD 2\t1.2763\t", text);

            // Extremes Only, switched on in the Report Settings panel for the full report's selected
            // unity table, reaches the table through the controller: of LRFD 1 and LRFD 2 only the
            // row with the highest unity stays.
            var table = ReportTests.SelectedInFullReport<UnityCheckTable>();
            Assert.Equal(new[] { "LRFD 1", "LRFD 2" }, ReportTests.Generated(table, 0));
            var panel = new ReportFilter();
            Assert.True(panel.Visible(nameof(ReportFilter.Extremes), null));
            panel.Extremes.ExtremesOnly = true;
            Assert.True(table.ExtremeFilter.ExtremesOnly);
            Assert.Equal(new[] { "LRFD 2" }, ReportTests.Generated(table, 0));

            // Delete All Results drops the mesh too, so the next load edit meshes again before it
            // analyses (closing the project then stops that analysis).
            CS.Controller.DeleteAllResults();
            var next = FirstChange(() => Assert.True(CS.Controller.ModifyLoads(new ModificationSet<Load> { new ModificationPair<Load>(dead.Load, new Load(dead.Load) { Axial = 50 }) })),
                                   TimeSpan.FromMinutes(1), ChangeType.MeshingDone, ChangeType.AnalysisDone);
            Assert.Equal(ChangeType.MeshingDone, next.Type);
            Assert.NotNull(project.Mesh);
            CS.Controller.CloseProject(IXRARIX.Core.Utility.ProjectFile.CloseOption.SilentForceClose);
        }

        internal static readonly Type[] TextTables = ReportTypeDefinitions.TableTypes.Where(t => !typeof(GraphicTable).IsAssignableFrom(t)).ToArray();

        /// <summary>
        /// A report of the project with every table it offers. Only the text tables are registered:
        /// the graphic tables hold System.Drawing bitmaps, which cannot be made in the test host.
        /// The texts checked are in metric units (another test leaves the style imperial).
        /// </summary>
        private static TextReport ReportOf(IReadOnlyProject project)
        {
            Unit.UnitStyle = "Metric";
            TableFactory.InitializeTableFactory(TextTables);
            var report = new TextReport(project);
            foreach (var table in report.AvailableTables)
                report.AddTable(table);
            return report;
        }

        // A new project with no areas and no loads: the report is written without an exception,
        // the model summary counts nothing and every table after the settings, warnings and summary
        // is its empty form (title and headers).
        [Fact]
        public void EmptyProjectReportGivesTheTablesEmptyForms()
        {
            var project = NewProject();
            var report = ReportOf(project);
            var text = report.AsDelimitedText('\t').Replace("\r", "");

            Assert.Contains("Concrete Boundary Net Area: 0 mm²\n     0 Service Case(s) With Loads\n", text);
            Assert.All(report.IncludedTables.Skip(3), t => Assert.Equal(0, t.GeneratedRowCount));
            Assert.Contains("Loads\nLocation\tService Case\tAxial (kN)\tMoment X (kN-m)\tMoment Y (kN-m)\n", text);

            // The settings table names the strength reduction chosen in Project Settings, Eurocode included.
            new UIProjectSettings(project.Criteria).StrengthReduction = StrengthReduction.Euro;
            Assert.Contains("Strength Reduction Method: Eurocode 2 : 2023\n", ReportOf(project).AsDelimitedText('\t').Replace("\r", ""));
        }
    }
}
