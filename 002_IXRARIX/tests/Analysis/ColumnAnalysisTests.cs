using System;
using System.Linq;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Mesher;
using IXRARIX.Data.Materials;
using IXRARIX.Design.Members.Concrete;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Analysis
{
    public class ColumnAnalysisTests
    {
        private const double Mm = 1 / 25.4;

        // A 400 x 600 mm column of 4 ksi concrete with four 25 mm bars of Grade 60 steel at 60 mm
        // from both faces, meshed to the default refinement of 500 elements, and analysed with the
        // default criteria (εo 0.002, εu 0.0038, K 1, γ 0.15, failure at εu, 20 slices of 100 points)
        // and ACI 318-19 reductions for a tied column, as ConcreteColumnAnalysis sets them up.
        //
        // Hand values (kip, in): Ag = 15.748 × 23.622 = 372.0; As = 4 bars of the meshed 16-gon.
        // P0 = 0.85 f'c (Ag - As) + fy As; the diagram's axial capacity is φ 0.80 P0 with φ 0.65.
        // Pure bending about X by the ACI stress block (0.85 f'c over β1 c, εcu 0.003, steel
        // elastic-plastic, both layers): Mn ≈ 1825 kip-in; tension-controlled, so φMn ≈ 1642. The
        // parabolic law of the analysis lands within 2 % of it.
        [Fact]
        public void InteractionDiagramMatchesHandValues()
        {
            double b = 400 * Mm, h = 600 * Mm;
            var outline = new Polygon3D(new Point3D(-b / 2, -h / 2), new Point3D(b / 2, -h / 2), new Point3D(b / 2, h / 2), new Point3D(-b / 2, h / 2));
            var concrete = new MeshArea(1, "B1", outline, Concrete.Default, 1);
            var bars = new[] { (-140, -240), (140, -240), (140, 240), (-140, 240) }
                .Select((p, i) => (IMeshArea)new MeshArea(10 + i, "R" + i, new Polygon3D(12.5 * Mm, 16, new Point3D(p.Item1 * Mm, p.Item2 * Mm)), Steel.Default, 1))
                .ToList();
            var mesh = MeshController.Mesh(concrete, bars, pt => outline.Area / 500, () => { });

            double fc = Concrete.Default.Fc, fy = Steel.Default.Fy;
            double ag = outline.Area, As = bars.Sum(r => r.Boundary.Area);
            var aci = new ACISpec(fy / Steel.Default.E, fc, ag, As, As * fy, ConfinementReinfType.Ties, b);
            var analysis = new AlternateAnalysis(concrete, mesh, fc, 0.002, 0.0038, 1, 0.15, FailureStrain.Epsu, aci, 20, 100, 0.03, 1, 12, () => { });
            var surface = analysis.BuildSurface().Item;

            double p0 = 0.85 * fc * (ag - As) + fy * As;
            var mx = InteractionSlicer.MX(surface);
            Assert.Equal(0.65 * 0.80 * p0, InteractionSlicer.Intersect(0, 1000, mx).Y, 6);
            // Pure tension: every bar yields, phi 0.9.
            Assert.Equal(-0.9 * fy * As, InteractionSlicer.Intersect(0, -1000, mx).Y, 3);

            double phiMn = InteractionSlicer.Intersect(1000, 0, InteractionSlicer.PureBending(surface)).X;
            Assert.InRange(phiMn / (0.9 * 1825.0), 0.98, 1.02);
        }
    }
}
