using System.Collections.Generic;
using IXRARIX.Core.Mesher;
using IXRARIX.Core.ShapeCalculator;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Analysis
{
    public class SCalculatorTests
    {
        private class Material : IMeshMaterial
        {
            public double E { get; set; }
        }

        // A 10 x 20 concrete rectangle (E 3600) with a 2 x 2 steel bar (E 29000) at (7, 3) in a hole
        // cut for it. With n = 29000 / 3600 the transformed area is 196 + 4 n; the bar pulls the
        // centroid towards itself, and the inertias follow from the parallel-axis theorem.
        [Fact]
        public void TransformedSectionProperties()
        {
            var concrete = new MeshArea(1, "c", MeshControllerTests.Rectangle(0, 0, 10, 20), new Material { E = 3600 }, 1);
            concrete.AddHole(MeshControllerTests.Rectangle(6, 2, 8, 4));
            var steel = new MeshArea(2, "s", MeshControllerTests.Rectangle(6, 2, 8, 4), new Material { E = 29000 }, 1);
            var calc = new SCalculator(new List<IMeshArea> { concrete, steel }, 3600);

            double n = 29000.0 / 3600;
            double area = 196 + 4 * n;
            double xc = (200 * 5 + 4 * (n - 1) * 7) / area;
            double yc = (200 * 10 + 4 * (n - 1) * 3) / area;
            Assert.Equal(area, calc.area(), 9);
            Assert.Equal(xc, calc.area_x() / calc.area(), 9);
            Assert.Equal(yc, calc.area_y() / calc.area(), 9);

            calc.setNewOrigin(0, xc, yc);
            double bar = 4 * (n - 1);
            Assert.Equal(10 * 8000 / 12.0 + 200 * (10 - yc) * (10 - yc) + bar * (4 / 12.0 + (3 - yc) * (3 - yc)), calc.Ix(), 6);
            Assert.Equal(20 * 1000 / 12.0 + 200 * (5 - xc) * (5 - xc) + bar * (4 / 12.0 + (7 - xc) * (7 - xc)), calc.Iy(), 6);
            Assert.Equal(200 * (5 - xc) * (10 - yc) + bar * (7 - xc) * (3 - yc), calc.Ixy(), 6);

            // Extreme fibres: top, bottom, right and left of the centroid.
            Assert.Equal(20 - yc, calc.locateMaxDistance(0, xc, yc), 9);
            Assert.Equal(yc, calc.locateMaxDistance(System.Math.PI, xc, yc), 9);
            Assert.Equal(10 - xc, calc.locateMaxDistance(-System.Math.PI / 2, xc, yc), 9);
            Assert.Equal(xc, calc.locateMaxDistance(System.Math.PI / 2, xc, yc), 9);
        }
    }
}
