using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Tests.Analysis;
using IXRARIX.ConcreteSection.Validation;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Data
{
    [Collection("Controller")]
    public class DxfTests
    {
        /// <summary>
        /// Export DXF of a project (a quick-add 12 x 20 rectangle with four #8 bars) through the
        /// controller, as the Export DXF command runs it, and read the file back as Model.ImportDxf
        /// asks the reader: the same outline and the same number of bars, on the typed bar layer.
        /// </summary>
        [Fact]
        public void ProjectExportReadsBackWithTheSameOutlineAndBars()
        {
            ProjectAnalysisTests.NewProject();
            var cs = CS.Controller;
            var bars = BeamReinforcement.Empty.With(BeamBarLocation.TopContinuous, 2, RebarSize.REBAR_8)
                                              .With(BeamBarLocation.BottomContinuous, 2, RebarSize.REBAR_8);
            Assert.True(cs.QuickAdd(new QuickAngularShape(new RectangleShape(20, 12), bars, new ConcreteBeamCover(1.5, 1.5, 1.5), 0)));
            var project = (Project)cs.Project;
            Area area = Assert.Single(project.Areas);

            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dxf");
            try
            {
                Assert.True(cs.ExportDxf(path, new ExportAll()));

                DXFSupport.Instance.GetCadObjects(path,
                    false, out _, true, out var barPoints, false, out _,
                    false, out _, false, out _, false, out _, false, out _,
                    true, out var circles, true, out var ellipses, true, out var polylines, true, out var solids,
                    new List<string>(), 24);

                Assert.Equal(project.Reinforcement.Count(), barPoints.Count);
                Assert.All(barPoints, p => Assert.Equal("Bars", p.Item2));
                var outline = Assert.Single(polylines).Item1;
                Assert.Equal(area.Vertices.Select(v => (v.X, v.Y)), outline.CornerPoints.Select(p => (p.X, p.Y)));
            }
            finally
            {
                File.Delete(path);
            }
        }

        /// <summary>
        /// A quick 600 mm circle exported in mm (a model inch is 1/25.4 of the drawing's unit) reads
        /// back as a circle of radius 300 about the origin.
        /// </summary>
        [Fact]
        public void CircleExportedInMillimetresKeepsItsRadius()
        {
            ProjectAnalysisTests.NewProject();
            var cs = CS.Controller;
            Assert.True(cs.QuickAdd(new QuickRoundShape(new CircleShape(600 / 25.4), RebarSize.REBAR_30M, 8, 1.5, 0)));
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dxf");
            try
            {
                Assert.True(cs.ExportDxf(path, new ExportAll(1 / 25.4)));
                DXFSupport.Instance.GetCadObjects(path,
                    false, out _, false, out _, false, out _, false, out _, false, out _, false, out _, false, out _,
                    true, out var circles, false, out _, false, out _, false, out _, null, 72);

                var circle = Assert.Single(circles).Item1;
                Assert.Equal(0.0, circle.Centroid.DistanceTo(Point3D.Origin), 6);
                Assert.All(circle.CornerPoints, p => Assert.Equal(300.0, p.DistanceTo(Point3D.Origin), 6));
            }
            finally
            {
                File.Delete(path);
                cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
            }
        }

        /// <summary>
        /// The export dialog's answers when the user takes everything, on layer "Bars" for bars and
        /// "Boundaries" for areas.
        /// </summary>
        private class ExportAll : IDXFExportControl
        {
            public ExportAll(double unitFactor = 1.0) => UnitFactor = unitFactor;
            public void SetInitialCounts(int loadPoints, int rebars, int vertices, int beams, int linrSupports, int areas,
                                         int selLoadPoints, int selRebars, int selVertices, int selBeams, int seLineSupports, int selAreas) { }
            public bool CollectInput() => true;
            public bool UseSelectedItems => false;
            public bool ExportReinforcement => true;
            public bool ExportVertices => false;
            public bool ExportAreas => true;
            public string LoadPointLayer => "Bars";
            public string VertexLayer => "0";
            public string AreaLayer => "Boundaries";
            public double UnitFactor { get; }
            public bool SwapYandZ => false;
        }

        /// <summary>
        /// Export DXF as Model.ExportDxf calls it (bars as points on the point-support layer, the
        /// outlines as polygons and circle areas as circles on the area layer), read back as
        /// Model.ImportDxf asks for it: the same outline and the same number of bars.
        /// </summary>
        [Fact]
        public void ExportedOutlineAndBarsReadBackTheSame()
        {
            var outline = new Polygon3D(new Point3D(0, 0), new Point3D(12, 0), new Point3D(12, 20), new Point3D(0, 20));
            var bars = new List<IPoint3D> { new Point3D(2.5, 2.5), new Point3D(9.5, 2.5), new Point3D(9.5, 17.5), new Point3D(2.5, 17.5) };
            var circles = new List<Tuple<double, IPoint3D>> { Tuple.Create(3.0, (IPoint3D)new Point3D(30, 10)) };
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dxf");
            try
            {
                DXFSupport.Instance.WriteCADFile(path, bars, "0", new List<IPoint3D>(), "0", new List<IPoint3D>(), "0",
                    new List<ILine3D>(), "0", new List<ILine3D>(), "0", new List<IPolygon3D> { outline }, "Boundaries", circles);

                DXFSupport.Instance.GetCadFileCounts(path, out var layers, out Point3D pointLineCircle, out Point3D polylineEllipseSolid);
                Assert.Equal(new[] { "0", "Boundaries" }, layers.Select(l => l.Layer));
                Assert.Equal(4, pointLineCircle.X);
                Assert.Equal(1, pointLineCircle.Z);
                Assert.Equal(1, polylineEllipseSolid.X);

                DXFSupport.Instance.GetCadObjects(path,
                    false, out var loadPoints, true, out var pointSupports, false, out var vertices,
                    false, out var rebar, false, out var beams, false, out var lineSupports, false, out var walls,
                    true, out var circleAreas, true, out var ellipses, true, out var polylines, true, out var solids,
                    null, 36);

                Assert.Equal(bars.Count, pointSupports.Count);
                Assert.Empty(loadPoints);
                Assert.Empty(vertices);
                var read = Assert.Single(polylines);
                Assert.Equal("Boundaries", read.Item2);
                Assert.Equal(outline.CornerPoints.Select(p => (p.X, p.Y)), read.Item1.CornerPoints.Select(p => (p.X, p.Y)));
                var circle = Assert.Single(circleAreas);
                Assert.Equal(36, circle.Item1.CornerCount);
                Assert.Equal(30.0, circle.Item1.Centroid.X, 6);
            }
            finally
            {
                File.Delete(path);
            }
        }

        /// <summary>
        /// A drawing from another program: an LWPOLYLINE whose top side bulges into a half circle
        /// (bulge 1), on a layer that is read, beside a POINT on a layer that is left out.
        /// </summary>
        [Fact]
        public void BulgedPolylineBecomesArcPiecesAndOtherLayersAreSkipped()
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dxf");
            try
            {
                File.WriteAllLines(path, new[]
                {
                    "0", "SECTION", "2", "ENTITIES",
                    "0", "LWPOLYLINE", "8", "Outline", "90", "4", "70", "1",
                    "10", "0", "20", "0", "10", "10", "20", "0", "10", "10", "20", "10", "42", "1", "10", "0", "20", "10",
                    "0", "POINT", "8", "Other", "10", "5", "20", "5", "30", "0",
                    "0", "ENDSEC", "0", "EOF",
                });

                DXFSupport.Instance.GetCadObjects(path,
                    false, out _, true, out var points, false, out _,
                    false, out _, false, out _, false, out _, false, out _,
                    false, out _, false, out _, true, out var polylines, false, out _,
                    new List<string> { "Outline" }, 24);

                Assert.Empty(points);
                var polygon = Assert.Single(polylines).Item1;
                // 4 corners plus 11 arc points (24 pieces a full turn, 12 for the half circle).
                Assert.Equal(15, polygon.CornerCount);
                Assert.Equal(100.0 + Math.PI * 25.0 / 2.0, polygon.Area, 0.5);
                Assert.True(polygon.CornerPoints.Max(p => p.Y) > 14.9);
            }
            finally
            {
                File.Delete(path);
            }
        }

        /// <summary>
        /// Choosing a DWG drawing in Import DXF/DWG fails the command with the reader's message and
        /// leaves the project, and its undo levels, as they were.
        /// </summary>
        [Fact]
        public void DwgImportFailsWithItsMessageAndChangesNothing()
        {
            ProjectAnalysisTests.NewColumn();
            var cs = CS.Controller;
            var ui = new ControllerTests.TestUI();
            cs.SetUI(ui);
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dwg");
            try
            {
                File.WriteAllText(path, "AC1015\0\0\0\0\0");
                Assert.True(cs.Undo());
                Assert.False(cs.ImportDxf(path, DispatchProxy.Create<IDXFImportControl, ImportDefaults>()));
                Assert.Contains("DWG", Assert.Single(ui.Failures));
                Assert.Empty(cs.Project.Areas);
                Assert.False(cs.CanUndo);
            }
            finally
            {
                File.Delete(path);
                cs.CloseProject(ProjectFile.CloseOption.SilentForceClose);
                cs.SetUI(ValidationUI.Instance);
            }
        }

        /// <summary>
        /// An import dialog that answers every question with its type's default.
        /// </summary>
        public class ImportDefaults : DispatchProxy
        {
            protected override object Invoke(MethodInfo method, object[] args)
                => method.ReturnType.IsValueType && method.ReturnType != typeof(void) ? Activator.CreateInstance(method.ReturnType) : null;
        }
    }
}
