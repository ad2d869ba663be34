using System.IO;
using System.Linq;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Tests.Analysis;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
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
