using System.Collections.Generic;
using System.Linq;
using System.Threading;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Pipeline;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Pipeline;
using IXRARIX.Data.Materials;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Analysis
{
    public class MeshingThreadTests
    {
        private const double Mm = 1 / 25.4;

        // The model as the mesher reads it; the project's Model is not in the build yet.
        private class SectionModel : IReadonlyModel
        {
            public IReadOnlyList<Area> Areas { get; set; } = new Area[0];
            public ModelBoundary Boundary { get; } = new ModelBoundary();
            public MeshData Mesh => null;
            public IEnumerable<Reinforcement> Reinforcement { get; set; } = new Reinforcement[0];
            public Concrete Concrete => Concrete.Default;
            public IEnumerable<Vertex> Vertices => Areas.SelectMany(a => a.Vertices);
            public Point3D Size => null;
            public Point3D GeometricCentroid => null;
            public Box3D BoundingBox(bool selectedItems) => null;
            public string CheckBarFit(IXRARIX.Core.Interfaces.IPoint3D location, ReinforcementSection bar) => null;
            public IEnumerable<string> Problems() => Enumerable.Empty<string>();
            public IEnumerable<string> Warnings() => Enumerable.Empty<string>();
        }

        private static MeshingResult Run(IReadonlyModel model)
        {
            return MeshingThread.Instance.RunAsync("Meshing", copy => new MeshingInput(model, 500), new EventTaskProgress(), CancellationToken.None).Result;
        }

        // A 400 x 600 mm area with four 25M bars, meshed on the pipeline's thread at the default
        // refinement of 500: the concrete elements fill the outline less the bars, each bar's
        // elements carry its ID and steel, and no element is larger than the outline's area over 500.
        [Fact]
        public void MeshesTheConcreteOutlineAndTheBars()
        {
            double b = 400 * Mm, h = 600 * Mm;
            var area = new Area("B1", new List<Vertex> { new Vertex(-b / 2, -h / 2, "1"), new Vertex(b / 2, -h / 2, "2"), new Vertex(b / 2, h / 2, "3"), new Vertex(-b / 2, h / 2, "4") });
            var bars = ColumnAnalysisTests.FourBars();
            for (int i = 0; i < bars.Count; i++)
            {
                bars[i].PrivateProjectSetID(10 + i);
            }
            var model = new SectionModel { Areas = new[] { area }, Reinforcement = bars };
            model.Boundary.UpdateBoundary(model.Areas, Concrete.Default);

            var result = Run(model);

            Assert.False(result.TaskInfo.HasError);
            var elements = result.Mesh.Mesh.Elements;
            double barArea = bars[0].Outlines.Single().Area;
            Assert.Equal(b * h - 4 * barArea, elements.Where(e => e.Steel == null).Sum(MeshControllerTests.Area), 4);
            foreach (var bar in bars)
            {
                Assert.Equal(barArea, elements.Where(e => e.ID == bar.ID).Sum(MeshControllerTests.Area), 9);
                Assert.All(elements.Where(e => e.ID == bar.ID), e => Assert.Same(Steel.Default, e.Steel));
            }
            Assert.All(elements, e => Assert.InRange(MeshControllerTests.Area(e), 1e-12, b * h / 500 + 1e-9));
        }

        // With no solid area there is no concrete outline, and meshing fails with its own message.
        [Fact]
        public void NoConcreteIsAnError()
        {
            var result = Run(new SectionModel());

            Assert.Null(result.Mesh);
            Assert.Equal("There is no concrete to mesh.", result.TaskInfo.Error.Heading);
        }
    }
}
