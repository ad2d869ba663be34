using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Mesher;
using IXRARIX.Data.Materials;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Design.Members.Concrete;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Analysis
{
    public class ColumnAnalysisTests
    {
        private const double Mm = 1 / 25.4;

        // A 400 x 600 mm column of 4 ksi concrete (E 3605 ksi) with four 25M bars of Grade 60 steel
        // at 60 mm from both faces, meshed to the default refinement of 500, analysed with the
        // default criteria (εo 0.002, εu 0.0038, K 1, γ 0.15, failure at εu, 20 slices of 100 points,
        // tolerances 3 %, 1 kip, 12 kip-in) and ACI 318-19 reductions for a tied column.
        //
        /// <summary>
        /// The column's four 25M bars (400W), 140 mm and 240 mm from the centre lines.
        /// </summary>
        internal static List<Reinforcement> FourBars() =>
            new[] { (-140, -240), (140, -240), (140, 240), (-140, 240) }
                .Select((p, i) => new Reinforcement("R" + (i + 1), new Point3D(p.Item1 * Mm, p.Item2 * Mm), new ReinforcementSection(ShapeDatabase.DB.FindShape("25M"), Steel.Default)))
                .ToList();

        // Hand values (kip, in): Ag = 15.748 × 23.622 = 372.0 in²; As = 4 π (12.6 mm)² = 3.092 in².
        // Uncracked: Ec = 1.8088 f'c / εo = 3617.6 ksi, n = 29000 / Ec = 8.016, A = Ag + (n - 1) As =
        // 393.70 in², centroid at the centre, Ix = b h³/12 + (n - 1) As (240 mm)² = 19235 in⁴.
        // Axial: P0 = 0.85 f'c (Ag - As) + fy As = 1439.8 kip; the diagram's cap is 0.65 × 0.80 P0.
        // Pure bending about X by the ACI stress block (0.85 f'c over β1 c, εcu 0.003, both layers
        // elastic-plastic): Mn = 1897.5 kip-in, tension-controlled, φMn = 1707.8; the parabolic law
        // of the analysis lands within 2 % of it.
        [Fact]
        public void SectionResultsMatchHandValues()
        {
            double b = 400 * Mm, h = 600 * Mm;
            var outline = new Polygon3D(new Point3D(-b / 2, -h / 2), new Point3D(b / 2, -h / 2), new Point3D(b / 2, h / 2), new Point3D(-b / 2, h / 2));
            var concrete = new MeshArea(1, "B1", outline, Concrete.Default, 1);
            var bars = FourBars();
            var mesh = new MeshData(MeshController.Mesh(concrete, bars.SelectMany(r => r.MeshAreas()), pt => outline.Area / 500, () => { }));
            var loads = new[] { new SectionLoad(200, 600, 200, 1, "inside", ""), new SectionLoad(200, 4000, 0, 2, "outside", "") };

            var run = ConcreteColumnAnalysis.Run(concrete, mesh, bars, 4.0, loads, 20, 100, 0.002, 0.0038, 1, 0.15, FailureStrain.Epsu,
                                                 StrengthReduction.ACI, ConfinementReinfType.Ties, 0.03, 1, 12, () => { });
            var result = run.Item;

            double As = 4 * Math.PI * Math.Pow(12.6 * Mm, 2);
            double n = 29000 / (1.8088 * 4 / 0.002);
            var uncracked = result.UncrackedResults;
            Assert.Equal(n, uncracked.n, 9);
            Assert.InRange(uncracked.Area / (b * h + (n - 1) * As), 0.9999, 1.0001);
            Assert.Equal(0, uncracked.Xcg, 6);
            Assert.Equal(0, uncracked.Ycg, 6);
            Assert.InRange(uncracked.Ix / (b * h * h * h / 12 + (n - 1) * As * Math.Pow(240 * Mm, 2)), 0.999, 1.001);

            double p0 = 0.85 * 4 * (b * h - As) + 60 * As;
            Assert.Equal(0.65 * 0.80 * p0, result.CrackedResults.Po, 6);
            Assert.InRange(result.CrackedResults.Mox / 1707.8, 0.98, 1.02);

            var inside = Assert.Single(result.LoadResults);
            Assert.Equal("inside", inside.Load.CaseName);
            Assert.InRange(Math.Abs(inside.ErrorMx), 0, 12);
            Assert.Equal("Could not locate the NA for: outside", Assert.Single(result.Warnings));
        }
    }
}
