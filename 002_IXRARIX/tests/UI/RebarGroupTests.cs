using System.Linq;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.ConcreteSection.Tests.Analysis;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Design.Members.Concrete;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.UI
{
    [Collection("Controller")]
    public class RebarGroupTests
    {
        // Rebar Group, "Rectangle Shape w/ Face Bars": 3 bars a face on a 20 x 30 rectangle make 8
        // bars, each at cover + #3 tie + half a #8 from the faces, added to the project through CS.
        [Fact]
        public void FaceBarsOfARectangleAreAddedThroughTheController()
        {
            ProjectAnalysisTests.NewProject();
            var cs = CS.Controller;
            Assert.True(cs.AddRectangleBoundary(new Point3D(10, 15), 20, 30));
            var copy = new UIRegularShapeCopyReinforcement(cs.Project.Model.Areas.Single(), RebarSize.REBAR_8, false) { BarsPerFace = 3 };

            var result = copy.GetCopyResult();
            Assert.Null(result.Error);
            Assert.True(cs.AddReinforcement(result.Item.BarLocations, result.Item.Section));

            double face = 1.5 + 0.375 + 0.5;
            var bars = cs.Project.Reinforcement.ToList();
            Assert.Equal(8, bars.Count);
            Assert.Equal(new[] { face, 10, 20 - face }, bars.Select(b => b.X).Distinct().OrderBy(x => x).Select(x => System.Math.Round(x, 9)));
            Assert.Equal(new[] { face, 15, 30 - face }, bars.Select(b => b.Y).Distinct().OrderBy(y => y).Select(y => System.Math.Round(y, 9)));

            // "Rectangular Grid": one copy in X gives the first bar and its copy.
            var grid = new UIRectangularGridCopyReinforcement(RebarSize.REBAR_8, false) { X = 5, Y = 5 };
            grid.Info.CopiesX = 1;
            grid.Info.SpacingX = 10;
            Assert.Equal(new[] { (5.0, 5.0), (15.0, 5.0) }, grid.BarLocations().Select(p => (p.X, p.Y)));
            cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
        }
    }
}
