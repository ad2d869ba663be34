using System.Linq;
using IXRARIX.ConcreteSection.Inspectors.Model;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.ConcreteSection.Tests.Analysis;
using IXRARIX.Core.Utility;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.UI
{
    [Collection("Controller")]
    public class VertexInspectorTests
    {
        // The Modify tab: a vertex's X typed into its inspector goes through the controller
        // (undoably); the vertex of a quick rectangle moves the whole rectangle with it.
        [Fact]
        public void VertexMovedInTheInspectorMovesItsRectangleThroughTheController()
        {
            var project = ProjectAnalysisTests.NewColumn();
            var vertex = project.Vertices.OrderBy(v => v.X).First();
            double area = project.Areas.Single().NetArea, x = vertex.X;
            var inspector = new VertexInspector(new[] { new UIVertex(vertex) });

            Assert.Null(inspector.SetValue(inspector.Items.Single(i => i.ID == "X"), x - 2.0));

            Assert.Equal(x - 2.0, CS.Controller.Project.Vertices.Min(v => v.X), 9);
            Assert.Equal(area, CS.Controller.Project.Areas.Single().NetArea, 9);
            Assert.True(CS.Controller.Undo());
            Assert.Equal(x, CS.Controller.Project.Vertices.Min(v => v.X), 9);
            CS.Controller.CloseProject(ProjectFile.CloseOption.SilentForceClose);
        }
    }
}
