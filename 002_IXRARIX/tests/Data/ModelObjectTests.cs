/*
 * Tests for the section's model objects, built directly rather than through a project: areas and
 * their vertices, selection, managing collections, column lines and the boundary merger. Corners
 * makes each test's vertices, and two small ManagingCollection subclasses give the collections:
 * one that accepts any pair of objects and one that refuses duplicate names. Each test checks both
 * the result and the Change it reports, such as which objects were modified or removed, or the
 * error message.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Data;
using IXRARIX.Data.Management;
using IXRARIX.Data.UI;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Data
{
    /// <summary>
    /// The rules of the section's objects: areas and their vertices, selection, collections and
    /// column lines.
    /// </summary>
    public class ModelObjectTests
    {
        /// <summary>
        /// Names the vertices "V0", "V1", ... in the order the points are given, so every corner in
        /// a test has a distinct name.
        /// </summary>
        private static List<Vertex> Corners(params (double X, double Y)[] points)
            => points.Select((p, i) => new Vertex(p.X, p.Y, "V" + i)).ToList();

        [Fact]
        public void ATurnedRectangleKeepsItsControlPointsAndBecomesUserDrawnWithAFifthVertex()
        {
            // c is about 0.7071, so 2c is half the diagonal of a 2 x 2 square, and each corner
            // lies on an axis through the centre. For example, (10, -1.414) to (11.414, 0) is a
            // side of length 2.
            var c = Math.Sqrt(0.5);
            var center = new Vertex(10, 0, "C");
            // A 2 x 2 square turned by 45 degrees about (10, 0).
            var rect = new Area("B1", center, Area.AreaType.Rectangle, Corners((10, -2 * c), (10 + 2 * c, 0), (10, 2 * c), (10 - 2 * c, 0)));

            Assert.Equal(2, rect.Width, 9);
            Assert.Equal(Math.PI / 4, rect.Theta, 9);
            Assert.Equal(4, rect.NetArea, 9);
            Assert.Equal(rect.Vertices.Select(v => (Math.Round(v.X, 9), Math.Round(v.Y, 9))), rect.GetControlPoints().Select(p => (Math.Round(p.X, 9), Math.Round(p.Y, 9))));

            // (10 + c, c) is the midpoint between the second and third corners, so the outline
            // stays the same. Only the vertex count changes, and with five vertices the area is no
            // longer a rectangle.
            var withFifth = rect.Vertices.Take(2).Append(new Vertex(10 + c, c, "V5")).Concat(rect.Vertices.Skip(2)).ToList();
            rect.ModifyOutsideBoundary(withFifth, true);
            Assert.Equal(Area.AreaType.CustomizedVertexList, rect.Type);
        }

        [Fact]
        public void ABoundaryWhoseSidesCrossIsInvalid()
        {
            // The side from (0,0) to (10,10) crosses the side from (10,0) to (0,4) at about x =
            // 2.86.
            var bowTie = new Area("B1", Corners((0, 0), (10, 10), (10, 0), (0, 4)));

            Assert.Equal("The sides of a concrete boundary must not cross.", bowTie.IsValid());
            Assert.False(bowTie.SetupBoundary());
        }

        [Fact]
        public void DeletingAVertexTakesTheAreasOfTheProjectThatUseIt()
        {
            var vertices = new Collection<Vertex>();
            var areas = new Collection<Area>();
            var corners = Corners((0, 0), (10, 0), (10, 10), (0, 10));
            corners.ForEach(vertices.Add);
            var area = new Area("B1", corners);
            areas.Add(area);
            // A template of the area depends on no vertex.
            var template = new Area(area);

            // The deleted corner's notice names the area as the observer to remove, but not the
            // template.
            var notice = corners[0].NotifyDelete();
            Assert.Equal(new BaseData[] { area }, notice.ObserversToRemove);

            // Like the project's unregistration: the area leaves its collection and its vertices.
            area.PrivateProjectDelete();
            Assert.Empty(areas);
            Assert.Empty(corners[1].GetObservers().Concat(template.Vertices[1].GetObservers()));

            // With no areas left, none of the four vertices is in use, so the cleanup removes all
            // four.
            var change = new Change(ChangeType.Data);
            Utilities.CleanUpVerts(change, areas, vertices);
            Assert.Equal(4, change.Removed.Count());
        }

        [Fact]
        public void AHoleCountsNegativeAndAPointInsideHitsIt()
        {
            // The 4 x 5 outline has an area of 20, and as a hole it counts as -20. The point (4,
            // 2) lies on its right side and still counts as a hit.
            var hole = new Area("H1", Corners((0, 0), (4, 0), (4, 5), (0, 5))) { IsHole = true };

            Assert.Equal(-20, hole.NetArea, 9);
            Assert.Equal(ETAreaHit.AREA_HIT, hole.HitTest(new Point3D(4, 2)));
            Assert.Equal(ETAreaHit.NO_HIT, hole.HitTest(new Point3D(5, 2)));
        }

        [Fact]
        public void AClickSelectsOneObjectCtrlTogglesAndShiftAdds()
        {
            var all = Corners((0, 0), (1, 0), (2, 0)).Cast<BaseData>().ToList();

            // A plain click selects all[0] alone. With the fourth argument true, all[1] is added.
            // With the third argument true, all[0] is toggled off, and only all[0] is listed as
            // modified.
            Selection.ChangeSelection(all, all[0], false, false);
            Selection.ChangeSelection(all, all[1], false, true);
            var toggled = Selection.ChangeSelection(all, all[0], true, false);
            Assert.Equal(new[] { all[1] }, Selection.SelectedItems(all));
            Assert.Equal(new[] { all[0] }, toggled.Modified);

            // A plain click clears all[1] and selects all[2]. Modified lists only those two,
            // because all[0] was already unselected.
            var alone = Selection.ChangeSelection(all, all[2], false, false);
            Assert.Equal(new[] { all[2] }, Selection.SelectedItems(all));
            Assert.Equal(ChangeType.Selection, alone.Type);
            Assert.Equal(new[] { all[1], all[2] }, alone.Modified);
        }

        [Fact]
        public void AModificationThatClashesWithAnotherObjectIsRefused()
        {
            var names = new UniqueNames();
            var a = new Vertex(0, 0, "V1");
            var b = new Vertex(5, 0, "V2");
            names.Add(a);
            names.Add(b);
            Assert.Equal("V3", names.NextName());

            var change = new Change(ChangeType.Data);
            // The proposed name "v1 " differs from "V1" only in case and a trailing space.
            // UniqueNames.Validate still counts the two as equal, so the change is refused.
            names.Modify(b, new Vertex(b) { Name = "v1 " }, change);

            Assert.Equal("Names must be unique.", change.ErrorMsg);
            Assert.Equal("V2", b.Name);
            Assert.Empty(change.Modified);
        }

        [Fact]
        public void ColumnLinesRunThroughTheVerticesAndKeepTheUsersLines()
        {
            var lines = new ColumnLines(Corners((0, 0), (12, 0), (12, 20), (0, 20)).Cast<IPoint3D>().ToList(), new List<IPoint3D>(), new List<ILine3D>());
            // Adds a user line named "Mid" at offset 6 in the Y direction.
            lines.AddGridLineAt(6, ColumnLineXY.ETGridLineXYDir.Y, "Mid");

            lines.UpdateGridLines(Corners((0, 0), (6, 0), (12, 0)), new List<IPoint3D>(), new List<ILine3D>());

            // The user's line stays first with its label. The generated lines are numbered for X
            // offsets (0 and 12) and lettered for the Y offset (0), as the expected list shows.
            Assert.Equal(new[] { ("Mid", 6.0), ("1", 0.0), ("2", 12.0), ("A", 0.0) }, lines.GridLines.Select(l => (l.Label, l.Offset)));
            var mid = lines.GridLines[0];
            Assert.Equal((6.0, -1.2, 6.0, 1.2), (mid.StartPos.X, Math.Round(mid.StartPos.Y, 9), mid.EndPos.X, Math.Round(mid.EndPos.Y, 9)));
            Assert.Null(lines.Check());
        }

        [Fact]
        public void SelectedBoundariesMergeIntoTheirUnionAndTheGapBecomesAHole()
        {
            // A U of three squares closed by a fourth leaves a 10 x 10 gap in the middle.
            var squares = new[] { (0, 0), (10, 0), (20, 0), (20, 10), (20, 20), (10, 20), (0, 20), (0, 10) }
                .Select((c, i) => new Area("B" + i, Corners((c.Item1, c.Item2), (c.Item1 + 10, c.Item2), (c.Item1 + 10, c.Item2 + 10), (c.Item1, c.Item2 + 10))))
                .ToList();
            // Each square is selected before the merge.
            squares.ForEach(a => a.PrivateProjectSelect(SelectAction.Select));
            // A mesh is set on the first square so the test can check that the merged area keeps
            // it.
            var mesh = squares[0].Mesh = new MeshSettings();
            var holes = new List<IPolygon3D>();
            var change = new Change(ChangeType.Data);

            // The merge uses a tolerance of 0.01. New vertices come from the factory, and the hole
            // callback collects each hole and returns true.
            Merger.Merge(Enumerable.Empty<Vertex>(), squares, 0.01, (p, c) => new Vertex("v", p), (h, c) => { holes.Add(h); return true; }, change);

            Assert.Null(change.ErrorMsg);
            // The eight squares form a 30 x 30 ring. The surviving first area covers 900, the 10 x
            // 10 gap is reported separately as the hole, and the other seven squares are removed.
            Assert.Equal(900, squares[0].NetArea, 9);
            Assert.Same(mesh, squares[0].Mesh);
            Assert.Equal(7, change.Removed.Count());
            Assert.Equal(100, Assert.Single(holes).Area, 9);
        }

        /// <summary>
        /// A test collection that accepts any pair of objects, because Validate always returns
        /// null.
        /// </summary>
        private class Collection<T> : ManagingCollection<T> where T : BaseData, new()
        {
            public Collection() : base(typeof(T).Name) { }
            protected override string DefaultPrefix => "X";
            protected override string Validate(T iObject, T jObject) => null;
        }

        /// <summary>
        /// Refuses an object whose name compares equal to another's under the comparison in
        /// Validate.
        /// </summary>
        private class UniqueNames : ManagingCollection<Vertex>
        {
            public UniqueNames() : base("Vertex") { }
            protected override string DefaultPrefix => "V";
            protected override string Validate(Vertex iObject, Vertex jObject)
                => NameComparer.AreEqual(iObject.Name, jObject.Name, true, false) ? "Names must be unique." : null;
        }
    }
}
