using System;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Materials;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Analysis
{
    public class MeshControllerTests
    {
        internal static Polygon3D Rectangle(double x0, double y0, double x1, double y1)
        {
            return new Polygon3D(new Point3D(x0, y0), new Point3D(x1, y0), new Point3D(x1, y1), new Point3D(x0, y1));
        }

        internal static double Area(CSElement e)
        {
            var p = e.CornerPoints;
            return 0.5 * ((p[1].X - p[0].X) * (p[2].Y - p[0].Y) - (p[1].Y - p[0].Y) * (p[2].X - p[0].X));
        }

        private static IPoint3D Centroid(CSElement e)
        {
            return new Point3D(e.CornerPoints.Average(p => p.X), e.CornerPoints.Average(p => p.Y));
        }

        // A 16 x 24 outline with an off-centre 4 x 6 hole (its corners clockwise, as drawn), meshed to
        // at most 1 unit² an element: the triangles fill exactly the 360 units² between them.
        [Fact]
        public void RectangleWithHoleIsFilledExactly()
        {
            var concrete = new MeshArea(7, "B1", Rectangle(0, 0, 16, 24), null, 1);
            var hole = Rectangle(9, 4, 13, 10);
            hole.ReverseCorners();
            concrete.AddHole(hole);

            var mesh = MeshController.Mesh(concrete, Enumerable.Empty<IMeshArea>(), pt => 1.0, () => { });

            Assert.Equal(360.0, mesh.Elements.Sum(Area), 6);
            Assert.All(mesh.Elements, e =>
            {
                Assert.InRange(Area(e), 1e-9, 1.0);
                Assert.Equal(7, e.ID);
                Assert.Null(e.Steel);
                Assert.True(concrete.Boundary.IsPointInArea(Centroid(e), false, DoubleUtility.Tolerance, out _));
                Assert.False(hole.IsPointInArea(Centroid(e), true, DoubleUtility.Tolerance, out _));
                Assert.All(e.CornerPoints, p => Assert.False(hole.IsPointInArea(p, false, DoubleUtility.Tolerance, out _)));
            });
            Assert.Equal(Enumerable.Range(0, mesh.Nodes.Length), mesh.Nodes.Select(n => n.Index));
        }

        // A 16-sided bar in the outline is cut out of the concrete and meshed as steel; both meshes
        // share their nodes along the bar's edge, so the bar's elements and the concrete's fill the
        // outline without gaps or overlaps, and every side of the mesh inside the outline has two
        // elements.
        [Fact]
        public void BarIsCutFromConcreteAndMeshedAsSteel()
        {
            var concrete = new MeshArea(1, "B1", Rectangle(0, 0, 16, 24), null, 1);
            var barOutline = new Polygon3D(0.5, 16, new Point3D(3, 3));
            var bar = new MeshArea(2, "#8", barOutline, Steel.Default, 1);

            var mesh = MeshController.Mesh(concrete, new[] { bar }, pt => 0.5, () => { });

            Assert.Equal(384.0, mesh.Elements.Sum(Area), 6);
            Assert.Equal(barOutline.Area, mesh.Elements.Where(e => e.Steel != null).Sum(Area), 9);
            Assert.All(mesh.Elements.Where(e => e.Steel != null), e => Assert.Equal(2, e.ID));
            var sides = mesh.Elements.SelectMany(e => Enumerable.Range(0, 3).Select(i => (e.Node(i).Index, e.Node((i + 1) % 3).Index)))
                            .GroupBy(s => (Math.Min(s.Item1, s.Item2), Math.Max(s.Item1, s.Item2)));
            foreach (var side in sides)
            {
                var a = mesh.Nodes[side.Key.Item1];
                var b = mesh.Nodes[side.Key.Item2];
                bool onOutline = concrete.Boundary.IsPointOnBoundary(new Point3D((a.X + b.X) / 2, (a.Y + b.Y) / 2));
                Assert.Equal(onOutline ? 1 : 2, side.Count());
            }
        }
    }
}
