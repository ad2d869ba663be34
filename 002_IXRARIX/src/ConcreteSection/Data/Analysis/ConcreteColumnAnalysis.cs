/*
 * Computes strength and stiffness results for a meshed reinforced concrete column section. Run
 * validates the input, picks a strength-reduction spec and builds an interaction surface with it.
 * It slices that surface into X, Y and pure-bending diagrams, whose probe and balance points feed
 * CrackedResults. A second analysis without reduction solves each load and supplies the initial
 * stiffness, whose modulus drives SimpleConcreteAnalysis for the uncracked transformed-section
 * properties. Everything is packed into the nested Result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Engineering;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;
using IXRARIX.Core.ShapeCalculator;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Materials;
using IXRARIX.Design.Members.Concrete;

namespace IXRARIX.ConcreteSection.Data.Analysis
{
    public static class ConcreteColumnAnalysis
    {
        /// <summary>
        /// When validation fails, Run returns a message string instead of a Result, and the string
        /// becomes the Return&lt;Result&gt;. checkCancel is called before the geometry work and
        /// before each load, and it is also handed to both AlternateAnalysis instances.
        /// </summary>
        public static Return<Result> Run(IMeshArea rShape, MeshData meshData, IEnumerable<Reinforcement> rebar,
                                         double concreteFpc, IEnumerable<SectionLoad> loads, int numSlices, int numPointsPerSlice, double EPSO,
                                         double EPSU, double ultimateFactor, double gamma, FailureStrain failureStrain,
                                         StrengthReduction design, ConfinementReinfType transverseReinf, double relTol, double absFTol,
                                         double absMtol, Action checkCancel)
        {
            // A boundary needs at least three corners to enclose an area, so two or fewer stop the
            // run before any mesh work.
            if (rShape.Boundary.CornerCount < 3)
            {
                return "Boundary corner count must be greater than two.";
            }

            // Equal strains are rejected as well, so EPSU must be strictly greater than EPSO.
            if (EPSU <= EPSO)
            {
                return "Ultimate strain (epsu) must be larger than crushing strain (epso).";
            }

            checkCancel.Invoke();
            // dmin and dmax come from the boundary's bounding box, so a 12 by 24 box gives dmin 12
            // and dmax 24. ACI and CSA receive dmin, and Euro receives dmax.
            var box = rShape.Boundary.GetBounds();
            var dmin = Math.Min(box.Height(), box.Width());
            var dmax = Math.Max(box.Height(), box.Width());
            var spec = SpecLimits.NoSpec;

            switch (design)
            {
                case StrengthReduction.None:
                    spec = SpecLimits.NoSpec;
                    break;
                // The first argument is the largest Fy/E ratio over the mesh elements that carry
                // steel. LINQ Max throws InvalidOperationException if no element has steel. The
                // rebar sums give the total bar area and the total of area times Fy.
                case StrengthReduction.ACI:
                    spec = new ACISpec(meshData.Mesh.Elements
                                               .Select(e => e.Steel)
                                               .Where(s => s != null)
                                               .Select(s => s.Fy / s.E)
                                               .Max(),
                                       concreteFpc, rShape.Boundary.Area,
                                       rebar.Sum(r => r.Section.Area),
                                       rebar.Sum(r => r.Section.Area * r.Steel.Fy), transverseReinf, dmin);
                    break;
                case StrengthReduction.CSA:
                    spec = new CSASpec(concreteFpc, rShape.Boundary.Area,
                                       rebar.Sum(r => r.Section.Area),
                                       rebar.Sum(r => r.Section.Area * r.Steel.Fy), transverseReinf, dmin);
                    break;
                case StrengthReduction.Euro:
                    spec = new EuroSpec(dmax);
                    break;
                // Any StrengthReduction value not handled above throws instead of falling back to
                // NoSpec.
                default:
                    throw new IXRARIXException("Did you add a new specification?");
            }

            // The analysis with the chosen spec produces only the diagrams and cracked values.
            var analysis = new AlternateAnalysis(rShape, meshData.Mesh, concreteFpc, EPSO, EPSU, ultimateFactor, gamma,
                                                 failureStrain, spec, numSlices, numPointsPerSlice, relTol,
                                                 absFTol, absMtol, checkCancel);
            var surface = analysis.BuildSurface().Item;
            var diagrams = new List<IDiagram> { surface };
            var mxDiagram = InteractionSlicer.MX(surface);
            diagrams.Add(mxDiagram);
            var (NBalMaxX, MXMax) = mxDiagram.MaxBalancePoint();
            var (NBalMinX, MXMin) = mxDiagram.MinBalancePoint();
            var myDiagram = InteractionSlicer.MY(surface);
            diagrams.Add(myDiagram);
            var (NBalMaxY, MYMax) = myDiagram.MaxBalancePoint();
            var (NBalMinY, MYMin) = myDiagram.MinBalancePoint();
            var pureBending = InteractionSlicer.PureBending(surface);
            diagrams.Add(pureBending);

            // Probes the MX and pure-bending diagrams with Intersect, using 1000 or -1000 on one
            // argument and 0 on the other. The negative MX probe passes through Math.Abs, so that
            // value is non-negative.
            var cracked = new CrackedResults
                (
                    InteractionSlicer.Intersect(0.0, 1000, mxDiagram).Y, Math.Abs(InteractionSlicer.Intersect(0, -1000, mxDiagram).Y),
                    InteractionSlicer.Intersect(1000, 0, pureBending).X, InteractionSlicer.Intersect(-1000, 0, pureBending).X,
                    InteractionSlicer.Intersect(0, 1000, pureBending).Y, InteractionSlicer.Intersect(0, -1000, pureBending).Y,
                    MXMax, NBalMaxX, MXMin, NBalMinX, MYMax, NBalMaxY,
                    MYMin, NBalMinY
                );

            var results = new List<LoadResult>();
            var warnings = new List<string>();

            // Built with SpecLimits.NoSpec, so load results and initial stiffness use unreduced
            // capacities whatever design option was chosen.
            var specNoSpec = new AlternateAnalysis(rShape, meshData.Mesh, concreteFpc, EPSO, EPSU, ultimateFactor,
                                                   gamma,
                                                   failureStrain, SpecLimits.NoSpec, numSlices, numPointsPerSlice,
                                                   relTol, absFTol, absMtol, checkCancel);

            // The unreduced surface is built only when there is at least one load, and the same
            // surface is reused for every load.
            if (loads.Any())
            {
                var Item = specNoSpec.BuildSurface();
                foreach (var load in loads)
                {
                    checkCancel.Invoke();
                    var result = specNoSpec.SolveIt(load, Item);
                    // A null result skips the load and adds a warning naming its case, so results
                    // can hold fewer entries than loads.
                    if (result != null)
                    {
                        results.Add(result);
                    }
                    else
                    {
                        warnings.Add("Could not locate the NA for: " + load.CaseName);
                    }
                }
            }

            // InitialK is read even when there are no loads. Its E_Initial becomes the concrete
            // modulus for the uncracked section.
            var k = specNoSpec.InitialK();
            var simple = SimpleConcreteAnalysis(k.E_Initial, meshData, concreteFpc);
            return new Result(simple, cracked, k, results, diagrams, warnings);
        }

        /// <summary>
        /// Rebuilds each mesh element with MeshMat, so elements with steel keep the steel modulus
        /// and the rest use e. SCalculator then receives these areas with e as its modulus.
        /// </summary>
        private static UncrackedResults SimpleConcreteAnalysis(double e, MeshData meshData, double concreteFpc)
        {
            var qq = new List<IMeshArea>();
            foreach (var element in meshData.Mesh.Elements)
            {
                var newE = new MeshArea(0, "e",
                                        new Polygon3D(element.CornerPoints),
                                        new MeshMat(element.Steel, e), 1.0);
                qq.Add(newE);
            }

            var calc = new SCalculator(qq, e);
            double Aprime_x = calc.area_x();
            double Aprime_y = calc.area_y();
            double Aprime = calc.area();
            // The centroid is the first moment divided by the area, so Aprime_x 600 and Aprime 100
            // give x_out 6.
            double x_out = Aprime_x / Aprime;
            double y_out = Aprime_y / Aprime;
            // The origin moves to the centroid first, so Ix, Iy and Ixy are centroidal values.
            calc.setNewOrigin(0.0, x_out, y_out);
            double Ix = calc.Ix();
            double Iy = calc.Iy();
            double Ixy = calc.Ixy();

            // Each inertia is divided by the largest distance from the centroid along angles 0,
            // pi, -pi/2 and pi/2 radians. Ix pairs with 0 and pi, and Iy pairs with the two
            // half-pi angles.
            var num = calc.locateMaxDistance(0.0, x_out, y_out);
            var ixSectL = Ix / num;
            var num2 = calc.locateMaxDistance(3.1415926535897931, x_out, y_out);
            var ixSectR = Ix / num2;
            var num3 = calc.locateMaxDistance(-1.5707963267948966, x_out, y_out);
            var iySectL = Iy / num3;
            var num4 = calc.locateMaxDistance(1.5707963267948966, x_out, y_out);
            var iySectR = Iy / num4;
            // With concreteFpc 4, fr is 7.5 × sqrt(4000) / 1000 ≈ 0.474. Each moment is fr times a
            // section modulus, with mDown taken from the -pi/2 modulus and mUp from the pi/2 one.
            var fr = 7.5 * Math.Sqrt(concreteFpc * 1000.0) / 1000.0;
            var mRight = fr * ixSectR;
            var mLeft = fr * ixSectL;
            var mDown = fr * iySectL;
            var mUp = fr * iySectR;
            // The first argument is 29000 divided by e, for example 29000 / 3625 = 8.
            return new UncrackedResults(29000.0 / e, Aprime, x_out, y_out, Ix, Iy, Ixy, ixSectL, ixSectR, iySectL, iySectR, fr, mLeft,
                                        mRight, mUp, mDown);
        }

        /// <summary>
        /// Holds Run's output. The three sequences pass through ToImmutableOrEmpty, while the three
        /// result objects are stored as given, without assertions.
        /// </summary>
        public class Result
        {
            private readonly UncrackedResults mUncrackedResults;
            private readonly CrackedResults mCrackedResults;
            private readonly InitialStiffness mInitialStiffness;
            private readonly IReadOnlyList<LoadResult> mLoadResults;
            private readonly IReadOnlyList<IDiagram> mDiagrams;
            private readonly IReadOnlyList<string> mWarnings;

            public UncrackedResults UncrackedResults => mUncrackedResults;

            public CrackedResults CrackedResults => mCrackedResults;

            public InitialStiffness InitialStiffness => mInitialStiffness;

            public IReadOnlyList<LoadResult> LoadResults => mLoadResults;

            public IReadOnlyList<IDiagram> Diagrams => mDiagrams;

            public IReadOnlyList<string> Warnings => mWarnings;

            public Result(UncrackedResults uc, CrackedResults cr, InitialStiffness initialStiffness,
                          IEnumerable<LoadResult> results, IEnumerable<IDiagram> diagrams,
                          IEnumerable<string> warnings)
            {
                mUncrackedResults = uc;
                mCrackedResults = cr;
                mInitialStiffness = initialStiffness;
                mLoadResults = results.ToImmutableOrEmpty();
                mDiagrams = diagrams.ToImmutableOrEmpty();
                mWarnings = warnings.ToImmutableOrEmpty();
            }
        }

        /// <summary>
        /// Material for the uncracked mesh. E is the steel modulus when the element has steel and
        /// the given concrete modulus otherwise, Nu is fixed at 1.0 and Gamma at 0.0.
        /// </summary>
        private class MeshMat : IMeshMaterial
        {
            private readonly Steel mSteel;
            private readonly double mConcE;

            public MeshMat(Steel steel, double eConc)
            {
                mSteel = steel;
                mConcE = eConc;
            }

            public double E => mSteel?.E ?? mConcE;

            public double Nu => 1.0;

            public double Gamma => 0.0;
        }
    }
}
