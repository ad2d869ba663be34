using System;
using System.Collections.Generic;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Analysis
{
    public class AreaBinderTests
    {
        private static Tuple<IPolygon3D, int, string, double, IMeshMaterial> Source(IPolygon3D outline, int id)
        {
            return Tuple.Create<IPolygon3D, int, string, double, IMeshMaterial>(outline, id, "B" + id, 1, null);
        }

        // A tee drawn as a 40 x 10 flange and a 10 x 32 web that overlaps it by 2, with a 4 x 4 hole
        // in the web, joins into one region of 400 + 300 - 16 = 684; a separate block stays apart.
        [Fact]
        public void OverlappingAreasJoinAndHolesAreCut()
        {
            var sources = new List<Tuple<IPolygon3D, int, string, double, IMeshMaterial>>
            {
                Source(MeshControllerTests.Rectangle(0, 30, 40, 40), 1),
                Source(MeshControllerTests.Rectangle(15, 0, 25, 32), 2),
                Source(MeshControllerTests.Rectangle(60, 0, 70, 10), 3),
            };

            bool bound = new AreaBinder(true).Bind(sources, new List<IPolygon3D> { MeshControllerTests.Rectangle(18, 10, 22, 14) }, out var regions);

            Assert.True(bound);
            Assert.Equal(2, regions.Count);
            var tee = regions.Find(r => r.ID != 3);
            Assert.Equal(684, tee.NetArea, 6);
            Assert.Single(tee.Holes);
            Assert.Equal(ETAreaHit.HOLE_HIT, tee.HitTest(new Point3D(20, 12), null));
            Assert.Equal(ETAreaHit.AREA_HIT, tee.HitTest(new Point3D(20, 31), null));
            Assert.Equal(100, regions.Find(r => r.ID == 3).NetArea, 6);
        }
    }
}
