using System;
using System.IO;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Tests.Analysis;
using IXRARIX.ConcreteSection.Validation;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;
using IXRARIX.UI.Utilities;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Data
{
    /// <summary>
    /// The controller tests' path (new, save, open, undo, redo) through the program's own CS and
    /// Project.
    /// </summary>
    [Collection("Controller")]
    public class ProjectTests
    {
        [Fact]
        public void QuickRectangleIsSavedAndOpenedAndItsEditUndone()
        {
            var project = ProjectAnalysisTests.NewColumn();
            var cs = CS.Controller;
            var path = Path.Combine(Directory.CreateTempSubdirectory().FullName, "Column" + CS.FileExtension);
            Assert.True(cs.SaveProjectAs(path));
            Assert.True(cs.OpenProject(path, false, false, false));

            var opened = cs.Project;
            Assert.NotSame(project, opened);
            Assert.Equal(project.Areas.Select(a => (a.Name, a.NetArea)), opened.Areas.Select(a => (a.Name, a.NetArea)));
            Assert.Equal(4, opened.Reinforcement.Count());
            Assert.Equal(project.Reinforcement.Select(r => (r.Name, r.X, r.Y, r.Section.SectionName, r.Steel.Fy)),
                         opened.Reinforcement.Select(r => (r.Name, r.X, r.Y, r.Section.SectionName, r.Steel.Fy)));

            Assert.True(cs.AddReinforcement(new Point3D(0, 0)));
            Assert.Equal(5, cs.Project.Reinforcement.Count());
            Assert.True(cs.Undo());
            Assert.Equal(4, cs.Project.Reinforcement.Count());
            Assert.True(cs.Redo());
            Assert.Contains(cs.Project.Reinforcement, r => r.X == 0 && r.Y == 0);
            cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
        }

        /// <summary>
        /// The example the start screen offers opens as an example (without its file name): a column
        /// with concrete, four bars and a dead and a live load.
        /// </summary>
        [Fact]
        public void ShippedExampleOpens()
        {
            ProjectAnalysisTests.Start();
            var cs = CS.Controller;
            var example = Assert.Single(RecentFileExtensions.SetupExampleFiles(CS.FileExtension));
            Assert.True(cs.OpenProject(example.FilePath, true, false, false));
            Assert.Null(cs.CurrentFileName);
            Assert.Single(cs.Project.Areas);
            Assert.Equal(4, cs.Project.Reinforcement.Count());
            Assert.Equal(2, cs.Project.Loads.Count());
            cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
        }

        /// <summary>
        /// A 600 mm circle's concrete is its 72-sided outline, 36 r² sin 5° = 437.697 in² (r = 11.811
        /// in), drawn, quick-added with 8 × 30M, and quick-added around an encased 8 × 8 in section.
        /// </summary>
        [Fact]
        public void DrawnAndQuickCirclesMakeTheirConcrete()
        {
            ProjectAnalysisTests.Start();
            var cs = CS.Controller;
            double r = 300 / 25.4;
            var round = new QuickRoundShape(new CircleShape(2 * r), RebarSize.REBAR_30M, 8, 1.5, 0);
            foreach (var (add, bars) in new (Func<bool>, int)[]
            {
                (() => cs.AddCircleBoundary(Point3D.Origin, r), 0),
                (() => cs.QuickAdd(round), 8),
                (() => cs.QuickAdd(new QuickEncasedCircleShape(round, new ReinforcementSection(new RectangleShape(8, 8)))), 9),
            })
            {
                cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
                Assert.True(cs.NewProject());
                Assert.True(add());
                Assert.Equal(437.697, Assert.Single(cs.Project.Areas).NetArea, 3);
                Assert.Equal(bars, cs.Project.Reinforcement.Count());
            }
            cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
        }

        // Deleting a selected corner takes the boundary that uses it, and with it the boundary's
        // other vertices, which nothing uses any more.
        [Fact]
        public void DeletingACornerTakesItsBoundaryAndTheOtherVertices()
        {
            var project = ProjectAnalysisTests.NewProject();
            var cs = CS.Controller;
            cs.SetUI(new ControllerTests.TestUI());
            try
            {
                Assert.True(cs.AddRectangleBoundary(Point3D.Origin, 10, 20));
                cs.ChangeSelection(Assert.Single(project.Areas).Vertices[0]);
                Assert.True(cs.DeleteSelected());
                Assert.Empty(project.Areas);
                Assert.Empty(project.Model.Vertices);
            }
            finally
            {
                cs.SetUI(ValidationUI.Instance);
                cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
            }
        }

        // Invert Selection (the ribbon's Edit group): what was selected no longer is, and the rest is.
        [Fact]
        public void InvertSelectionSelectsTheRest()
        {
            var project = ProjectAnalysisTests.NewColumn();
            var before = project.SelectedItems.ToList();
            CS.Controller.InvertSelection();
            Assert.NotEmpty(project.SelectedItems);
            Assert.Empty(project.SelectedItems.Intersect(before));
            CS.Controller.InvertSelection();
            Assert.Equal(before, project.SelectedItems);
            CS.Controller.CloseProject(ProjectFile.CloseOption.SilentForceClose);
        }
    }
}
