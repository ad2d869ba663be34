/*
 * Computes nominal aluminum member strengths as SpecCapacity results: axial compression, flexural
 * yield and rupture, local and lateral-torsional buckling, single-angle bending, shear and
 * torsion. Each result carries a label and detail values for reporting. Each public entry switches
 * on AluminumShape.ShapeType (or its Is* flags) and calls private helpers that read section
 * properties and the buckling constants B, C and D from the shape. Most buckling checks share one
 * three-zone pattern: a slenderness is compared with a yield limit and an elastic limit, giving a
 * yield stress, an inelastic straight-line stress or an elastic/post-buckling stress, with the
 * zone formulas passed in as lambdas so one routine serves several support cases. Plate stresses
 * become forces or moments through an area, a section modulus or the JbOverff flange/web
 * weighting. Where several limit states apply, the candidates go to
 * SpecCapacityComparer.Controlling; the class keeps no state between calls.
 */
using System;
using System.Linq;

using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;

using IXRARIX.Design.Results;

using IXRARIX.Core.Properties;

using static IXRARIX.Core.Utility.FunctionalExtensions;

namespace IXRARIX.Design.Members.Aluminum
{
    public static class ADM2015Eqns
    {
        #region Fcr

        /// <summary>
        /// Axial local-buckling stress of one element of the section. Sections whose taper measure
        /// h_tmax exceeds 2 get a zero stress with an explanatory label instead of a formula.
        /// Otherwise the support type from PlateBucklingCoefficient selects which set of zone
        /// formulas InelasticBuckling evaluates. isWeak makes Tspcrit use the flange ratio b_t
        /// instead of the web ratio h_tw, except on the curved path, which fixes it to true.
        /// </summary>
        private static (double Fcr, string Eqn) Fcr_NonSlender(AluminumShape a, bool isWeak)
        {
            if (a.h_tmax() > 2)
            {
                return (0, "h/t_w exceeds 2");
            }

            var plateEquation_kab = PlateBucklingCoefficient(a, isWeak);

            switch (plateEquation_kab)
            {
                case AluminumShape.ElementSupportType.OneEdge:
                    return Fcr_NonSlender_OneEdge(a, isWeak);
                case AluminumShape.ElementSupportType.BothEdges:
                    return Fcr_NonSlender_BothEdges(a, isWeak);
                case AluminumShape.ElementSupportType.BothEdges_Curved:
                    return Fcr_NonSlender_BothEdges_Curved(a);
                default:
                    throw new ArgumentOutOfRangeException(nameof(plateEquation_kab), string.Format(Resources.AddedANewEnumValue, nameof(AluminumShape.ElementSupportType)));
            }
        }

        /// <summary>
        /// Element supported on one edge, slenderness coefficient 5. Non-doubly-symmetric sections
        /// use the elastic limit C/5 and the Euler-type stress π²E/(5λ)², so the result is labelled
        /// elastic buckling. Doubly symmetric ones use the post-buckling limit k1·B/(5D) and the
        /// stress k2·√(B·E)/(5λ). In both sets the yield limit (B − Fcy)/(5D) is the slenderness at
        /// which the inelastic line B − 5Dλ equals Fcy, so the yield and inelastic zones meet
        /// without a jump.
        /// </summary>
        private static (double Fcr, string Eqn) Fcr_NonSlender_OneEdge(AluminumShape a, bool isWeak)
        {
            var k1 = a.PostBucklingK1(false);
            var k2 = a.PostBucklingK2(false);

            if (!a.IsDoublySymmetric)
            {
                return InelasticBuckling(a, AluminumShape.MemberAndStressType.AxialFlat_Compression, isWeak, a.IsDoublySymmetric,
                    (B, D) => (B - a.Fcy) / (5 * D),
                    (B, C, D) => C / 5,
                    (B, D, lambda) => B - 5 * D * lambda,
                    (B, lambda) => Math.Pow(Math.PI, 2) * a.E / Math.Pow(5 * lambda, 2));
            }

            return InelasticBuckling(a, AluminumShape.MemberAndStressType.AxialFlat_Compression, isWeak, a.IsDoublySymmetric,
                (B, D) => (B - a.Fcy) / (5 * D),
                (B, C, D) => k1 * B / (5 * D),
                (B, D, lambda) => B - 5 * D * lambda,
                (B, lambda) => k2 * Math.Sqrt(B * a.E) / (5 * lambda));
        }

        /// <summary>
        /// Element supported on both edges, coefficient 1.6, always evaluated with post-buckling,
        /// so the slender zone is k2·√(B·E)/(1.6λ). Example: with B = 40, Fcy = 30 and D = 0.25 the
        /// yield limit is (40 − 30)/(1.6·0.25) = 25, so any Tspcrit up to 25 returns Fcy.
        /// </summary>
        private static (double Fcr, string Eqn) Fcr_NonSlender_BothEdges(AluminumShape a, bool isWeak)
        {
            var k1 = a.PostBucklingK1(false);
            var k2 = a.PostBucklingK2(false);

            return InelasticBuckling(a, AluminumShape.MemberAndStressType.AxialFlat_Compression, isWeak, true,
                (B, D) => (B - a.Fcy) / (1.6 * D),
                (B, C, D) => k1 * B / (1.6 * D),
                (B, D, lambda) => B - 1.6 * D * lambda,
                (B, lambda) => k2 * Math.Sqrt(B * a.E) / (1.6 * lambda));
        }

        /// <summary>
        /// Curved element. Because the inelastic curve is B − D·√λ, setting it equal to Fcy gives
        /// the yield limit λ = ((B − Fcy)/D)², which is why that lambda squares the ratio. The
        /// elastic limit is C itself, and the slender zone is CurvedElastic, labelled elastic
        /// buckling since hasPostBuckling is false.
        /// </summary>
        private static (double Fcr, string Eqn) Fcr_NonSlender_BothEdges_Curved(AluminumShape a)
        {
            return InelasticBuckling(a, AluminumShape.MemberAndStressType.AxialCurved_Compression, true, false,
                (B, D) => Math.Pow((B - a.Fcy) / D, 2),
                (B, C, D) => C,
                CurvedInelastic,
                (B, lambda) => CurvedElastic(lambda, a.E));
        }

        /// <summary>
        /// Shared three-zone evaluator for the axial element formulas. It fetches B, C and D for
        /// the given stress type and computes the reduced slenderness once. It then compares that
        /// slenderness with yield(B, D) and afterwards with elastic(B, C, D). hasPostBuckling
        /// changes only the returned label, never the number.
        /// </summary>
        private static (double Fcr, string Eqn) InelasticBuckling(AluminumShape a, AluminumShape.MemberAndStressType type, bool isWeak,
            bool hasPostBuckling, Func<double, double, double> yield, Func<double, double, double, double> elastic,
            Func<double, double, double, double> inelastic, Func<double, double, double> postbuckling)
        {
            var B = a.BucklingConstantB(type);
            var C = a.BucklingConstantC(type);
            var D = a.BucklingConstantD(type);
            var OverTspcrit = Tspcrit(a, isWeak);

            // Order matters: yielding is tested first, then the elastic limit, leaving the band
            // between the two limits to the inelastic formula.
            if (OverTspcrit <= yield(B, D))
            {
                return (a.Fcy, "yielding");
            }
            else if (OverTspcrit >= elastic(B, C, D))
            {
                return (postbuckling(B, OverTspcrit), hasPostBuckling ? "post-buckling" : "elastic buckling");
            }
            else
            {
                return (inelastic(B, D, OverTspcrit), "inelastic buckling");
            }
        }

        /// <summary>
        /// Reduced element slenderness: b_t when isWeak, h_tw otherwise, scaled by 1 − 0.12·h_tmax.
        /// Example: a thickness ratio of 1.5 gives h_tmax = 0.5 and a factor of 0.94, so b_t = 10
        /// becomes 9.4. Fcr_NonSlender and Fcr_NonSlender_Flexure return early when h_tmax exceeds
        /// 2, so on those paths the factor stays at or above 0.76.
        /// </summary>
        private static double Tspcrit(AluminumShape a, bool isWeak)
        {
            var h_tmax = a.h_tmax();
            var reductionFactor = (1 - 0.12 * h_tmax);

            return isWeak ? reductionFactor * a.b_t : reductionFactor * a.h_tw;
        }

        #region Plate Bucklig k

        /// <summary>
        /// Thickness taper measure: the larger of (max/min − 1) over the flange and over the web
        /// thicknesses. A constant-thickness element gives 0, and a flange twice as thick at one
        /// end as at the other gives 1.
        /// </summary>
        private static double h_tmax(this AluminumShape a)
        {
            return Math.Max(a.Tfmax() / a.Tfmin() - 1, a.Twmax() / a.Twmin() - 1);
        }

        /// <summary>
        /// Maps the shape type, and for channels, I-shapes and zees also the axis, to an element
        /// support type. Angles and tees get OneEdge. Channels, I-shapes and zees get OneEdge when
        /// isWeak and BothEdges otherwise. Pipes get BothEdges_Curved and rectangular tubes
        /// BothEdges.
        /// </summary>
        private static AluminumShape.ElementSupportType PlateBucklingCoefficient(AluminumShape a, bool isWeak)
        {
            switch (a.Type)
            {
                case AluminumShape.ShapeType.Angle:
                case AluminumShape.ShapeType.Tee:
                    return AluminumShape.ElementSupportType.OneEdge;
                case AluminumShape.ShapeType.Channel:
                case AluminumShape.ShapeType.IShape:
                case AluminumShape.ShapeType.Zee:
                    if (isWeak)
                    {
                        return AluminumShape.ElementSupportType.OneEdge;
                    }
                    return AluminumShape.ElementSupportType.BothEdges;
                case AluminumShape.ShapeType.Pipe:
                    return AluminumShape.ElementSupportType.BothEdges_Curved;
                case AluminumShape.ShapeType.RectangularTube:
                    return AluminumShape.ElementSupportType.BothEdges;
                // Solid rectangles, circles and any other type hit
                // Debugging.CheckCondition(false), and OneEdge is returned so the call still
                // yields a value.
                case AluminumShape.ShapeType.Rectangle:
                case AluminumShape.ShapeType.Circle:
                default:
                    Debugging.CheckCondition(false);
                    return AluminumShape.ElementSupportType.OneEdge;
            }
        }

        /// <summary>
        /// Elastic local-buckling stress: the Euler-type formula for the element's support type on
        /// the same reduced slenderness, without post-buckling factors. Pn_LocalBuckling and LTB_I
        /// use it as FeLB for the local-overall interaction checks. Example (one edge): E = 10100
        /// and Tspcrit = 10 give π²·10100/50² ≈ 39.9.
        /// </summary>
        private static double Fe_LocalBuckling(AluminumShape a, bool isWeak)
        {
            var OverTspcrit = Tspcrit(a, isWeak);
            var plateEquation_kab = PlateBucklingCoefficient(a, isWeak);

            switch (plateEquation_kab)
            {
                case AluminumShape.ElementSupportType.OneEdge:
                    return Math.Pow(Math.PI, 2) * a.E / Math.Pow(5 * OverTspcrit, 2);
                case AluminumShape.ElementSupportType.BothEdges:
                    return Math.Pow(Math.PI, 2) * a.E / Math.Pow(1.6 * OverTspcrit, 2);
                case AluminumShape.ElementSupportType.BothEdges_Curved:
                    // Same expression as CurvedElastic(OverTspcrit, a.E).
                    return Math.Pow(Math.PI, 2) * a.E / (16 * OverTspcrit * Math.Pow(1 + Math.Sqrt(OverTspcrit) / 35, 2));
                default:
                    throw new ArgumentOutOfRangeException(nameof(plateEquation_kab), string.Format(Resources.AddedANewEnumValue, nameof(AluminumShape.ElementSupportType)));
            }
        }

        #endregion

        #endregion

        #region MnYield

        /// <summary>
        /// Flexural compression stress for the element chosen by shape, axis and moment sign. Pipes
        /// go to the curved-wall routine, and elements that PCS_Mnx_Use_Unstiffened marks as
        /// one-edge go to PCS_Mnx_OneEdge. All others go to the both-edges routine with a
        /// stress-gradient factor. The result is a stress that callers multiply by a section
        /// modulus or pass to JbOverff. As in the axial version, a taper measure above 2 yields
        /// zero.
        /// </summary>
        private static (double Fcr, string Eqn) Fcr_NonSlender_Flexure(AluminumShape a, bool isWeak, bool positiveM)
        {
            if (a.h_tmax() > 2)
            {
                return (0, "h/t_w exceeds 2");
            }

            if (a.IsPipe)
            {
                return PCS_Mnx_Pipe(a, isWeak);
            }
            else if (PCS_Mnx_Use_Unstiffened(a, isWeak, positiveM))
            {
                return PCS_Mnx_OneEdge(a, isWeak);
            }

            return PCS_Mnx_BothEdges(a, isWeak);
        }

        /// <summary>
        /// Both-edges flexural element under a stress gradient. The factor m scales both
        /// slenderness limits and the inelastic line according to StressRatio, and the yield zone
        /// is capped at 1.5·Fcy instead of Fcy.
        /// </summary>
        private static (double Mn, string Eqn) PCS_Mnx_BothEdges(AluminumShape a, bool isWeak)
        {
            var k1 = a.PostBucklingK1(true);

            var k2 = a.PostBucklingK2(true);

            var B = a.BucklingConstantB(AluminumShape.MemberAndStressType.BendingFlat_Compression);
            var D = a.BucklingConstantD(AluminumShape.MemberAndStressType.BendingFlat_Compression);

            var stressRatio = StressRatio(a, isWeak);
            // Stress-gradient factor. A ratio of −1, tested with a tolerance first, gives 0.65.
            // Ratios below −1 give 1.3/(1 − ratio), and any other ratio gives 1.15 + ratio/2.
            // Examples: −2 gives 1.3/3 ≈ 0.433 and −0.5 gives 0.9. For a doubly symmetric shape
            // StressRatio is −1, so m is 0.65.
            var m = DoubleUtility.Equals(stressRatio, -1d) ? 0.65 : stressRatio <= -1 ? 1.3 / (1 - stressRatio) : 1.15 + stressRatio / 2;

            var hOverTfw = Tspcrit_Flexure(a, isWeak);
            // lambda1 is where B − m·D·λ equals 1.5·Fcy, so the yield and inelastic zones meet;
            // lambda2 is the post-buckling threshold.
            var lambda1 = (B - 1.5 * a.Fcy) / (m * D);
            var lambda2 = k1 * B / (m * D);

            if (hOverTfw <= lambda1)
            {
                return (1.5 * a.Fcy, "yielding");
            }
            else if (hOverTfw >= lambda2)
            {
                return (k2 * Math.Sqrt(B * a.E) / (m * hOverTfw), "post-buckling");
            }
            else
            {
                return (B - m * D * hOverTfw, "inelastic buckling");
            }
        }

        /// <summary>
        /// Ratio of top to bottom fibre distance, with the bottom distance set negative, so a
        /// section symmetric about the axis gives −1. The defaults are ±Depth/2. Later checks
        /// overwrite earlier ones, so a tee always uses its y offset whatever the axis. Example: a
        /// tee with Depth 6 and y 2 gives 2/−4 = −0.5, which PCS_Mnx_BothEdges turns into m = 0.9.
        /// </summary>
        private static double StressRatio(AluminumShape shape, bool isWeak)
        {
            var bottom = -shape.Depth / 2;
            var top = shape.Depth / 2;

            if (shape.IsDoublySymmetric || shape.IsZee)
            {
                bottom = isWeak ? -shape.Width / 2 : -shape.Depth / 2;
                top = isWeak ? shape.Width / 2 : shape.Depth / 2;
            }

            // For a channel's weak axis the two distances are x and Width − x on either side of
            // the offset x.
            if (shape.IsChannel)
            {
                bottom = isWeak ? -shape.x : -shape.Depth / 2;
                top = isWeak ? shape.Width - shape.x : shape.Depth / 2;
            }

            if (shape.IsTee)
            {
                bottom = -(shape.Depth - shape.y);
                top = shape.y;
            }

            return top / bottom;
        }

        /// <summary>
        /// One-edge flexural element with coefficient k, which is 4 for angles and 3.5 otherwise.
        /// λ1 = (B − 1.5·Fcy)/(k·D) is where the inelastic line reaches 1.5·Fcy, and λ2 = C/k.
        /// Beyond λ2 the Euler-type stress π²E/(kλ)² applies with no post-buckling factor. Example:
        /// k = 3.5 and C = 60 treat any slenderness from about 17.1 upward as elastic.
        /// </summary>
        private static (double Mn, string Eqn) PCS_Mnx_OneEdge(AluminumShape a, bool isWeak)
        {
            var k = a.IsAngle ? 4 : 3.5;

            var B = a.BucklingConstantB(AluminumShape.MemberAndStressType.BendingFlat_Compression);
            var C = a.BucklingConstantC(AluminumShape.MemberAndStressType.BendingFlat_Compression);
            var D = a.BucklingConstantD(AluminumShape.MemberAndStressType.BendingFlat_Compression);

            var tOverHspcrit = Tspcrit_Flexure(a, isWeak);
            var lambda1 = (B - 1.5 * a.Fcy) / (k * D);
            var lambda2 = C / k;

            if (tOverHspcrit <= lambda1)
            {
                return (1.5 * a.Fcy, "yielding");
            }
            else if (tOverHspcrit >= lambda2)
            {
                return (Math.Pow(Math.PI, 2) * a.E / Math.Pow(k * tOverHspcrit, 2), "elastic buckling");
            }
            else
            {
                return (B - k * D * tOverHspcrit, "inelastic buckling");
            }
        }

        /// <summary>
        /// Curved wall in flexure. Walls up to the bending-stress C use the bending B and D
        /// directly. Walls at or beyond the axial C use CurvedElastic. Between the two bounds,
        /// CurvedInelastic runs with the axial B and D, not the bending ones.
        /// </summary>
        private static (double Fcr, string Eqn) PCS_Mnx_Pipe(AluminumShape a, bool isWeak)
        {
            var B = a.BucklingConstantB(AluminumShape.MemberAndStressType.BendingCurved_Compression);
            var C = a.BucklingConstantC(AluminumShape.MemberAndStressType.BendingCurved_Compression);
            var D = a.BucklingConstantD(AluminumShape.MemberAndStressType.BendingCurved_Compression);

            var B_axial = a.BucklingConstantB(AluminumShape.MemberAndStressType.AxialCurved_Compression);
            var C_axial = a.BucklingConstantC(AluminumShape.MemberAndStressType.AxialCurved_Compression);
            var D_axial = a.BucklingConstantD(AluminumShape.MemberAndStressType.AxialCurved_Compression);

            var OverTspcrit = Tspcrit_Flexure(a, isWeak);
            var bPipeCurveBound1 = C;
            var bPipeCurveBound2 = C_axial;

            // step 1
            if (OverTspcrit <= bPipeCurveBound1)
            {
                return (B - D * Math.Sqrt(OverTspcrit), "3.3.4.1-2, same as 3.5.2.2-6");
            }
            // step 3
            else if (OverTspcrit >= bPipeCurveBound2)
            {
                return (CurvedElastic(OverTspcrit, a.E), "elastic buckling");
            }
            else
            {
                // step 2
                return (CurvedInelastic(B_axial, D_axial, OverTspcrit), "3.3.4.1-1, same as 3.3.4.2-2 w/average coefficients\n (3.5.2.3-1)");
            }
        }

        /// <summary>
        /// Flexural slenderness. Angles take the larger of their two leg ratios with no taper
        /// reduction. For other shapes isWeak selects the flange ratio b_t, but the choice flips
        /// when x is the shape's weaker axis (Ix &lt; Iy). In that case isWeak false selects the
        /// flange. The same taper factor as Tspcrit is then applied.
        /// </summary>
        private static double Tspcrit_Flexure(AluminumShape a, bool isWeak)
        {
            if (a.IsAngle)
            {
                return Math.Max(a.b_t, a.h_tw);
            }

            var useFlange = IsXWeakAxis(a) ? !isWeak : isWeak;
            var reductionFactor = (1 - 0.12 * a.h_tmax());

            return useFlange ? reductionFactor * a.b_t : reductionFactor * a.h_tw;
        }

        /// <summary>
        /// Decides whether the flexural element takes the one-edge routine. Weak-axis I-shapes and
        /// zees, weak-axis channels under positive moment, and all angles return true. For a tee
        /// the nested test returns true unless xIsWeak, isWeak and positiveM are all true or all
        /// false; TeeFunc uses that same all-equal condition to add its flange term. Strong-axis
        /// I-shapes, channels and zees, weak-axis channels under negative moment, and rectangular
        /// tubes return false.
        /// </summary>
        private static bool PCS_Mnx_Use_Unstiffened(AluminumShape a, bool isWeak, bool positiveM)
        {
            if (isWeak && (a.IsIShape || a.IsZee))
            {
                return true;
            }

            if (a.IsTee)
            {
                var xIsWeak = IsXWeakAxis(a);
                if (xIsWeak || isWeak || positiveM)
                {
                    return !(xIsWeak && isWeak && positiveM);
                }
                return false;
            }

            if (a.IsChannel && isWeak)
            {
                return positiveM;
            }

            return a.IsAngle;
        }

        /// <summary>
        /// Inelastic stress for a curved wall, B − D·√λ, used for the middle zone of both the axial
        /// and flexural pipe checks.
        /// </summary>
        public static double CurvedInelastic(double B, double D, double lambda)
        {
            return B - (D * Math.Sqrt(lambda));
        }

        /// <summary>
        /// Elastic stress for a curved wall, π²E / (16·λ·(1 + √λ/35)²). Example: λ = 100 gives a
        /// denominator of 1600·(1 + 10/35)² ≈ 2645, so E = 10100 yields about 37.7.
        /// </summary>
        public static double CurvedElastic(double lambda, double E)
        {
            return (Math.Pow(Math.PI, 2) * E) / (16 * lambda * Math.Pow(1 + Math.Sqrt(lambda) / 35, 2));
        }

        #endregion

        #region Fcr ASD + LRFD compatability

        /// <summary>
        /// Axial compressive strength. Three SpecCapacity candidates go to
        /// SpecCapacityComparer.Controlling: member buckling at the governing slenderness,
        /// area-weighted local buckling, and local-overall interaction. The Kl_r arguments are
        /// slenderness ratios, and Klz is the effective length used in the torsional stress.
        /// Pn_LocalBuckling runs before the interaction candidate is built because it supplies FeLB
        /// through its out parameter.
        /// </summary>
        public static SpecCapacity Pcr(AluminumShape shape, double Kl_rx, double Kl_ry, double Kl_rz, double Klz)
        {
            var (KL_r, Fe, KL_r_EQN) = KL_ry_Max(shape, Kl_rx, Kl_ry, Kl_rz, Klz);
            var localBuckling = Pn_LocalBuckling(shape, out var FeLB);

            return SpecCapacityComparer.Controlling(new[]
            {
                Pn_MemberBuckling(shape, KL_r, Fe, KL_r_EQN),
                new SpecCapacity(localBuckling, ETUnit.FORCE_UNIT, "weighted local buckling"),
                Pn_LocalOverallInteraction(shape, FeLB, KL_r)
            });
        }

        /// <summary>
        /// Chooses the governing slenderness among the x-axis, y-axis and equivalent torsional
        /// values. A torsional stress is converted by inverting Fe = π²E/λ², giving λ = π·√(E/Fe).
        /// For example, E = 10100 and Fe = 40 give λ ≈ 49.9. A zero Fe means no torsional mode and
        /// enters as λ = 0. The entry with the largest KL_r is returned with its Fe, which is 0 for
        /// the axis entries, and its label.
        /// </summary>
        private static (double KL_r, double Fe, string Eqn) KL_ry_Max(AluminumShape a, double KL_rx, double KL_ry, double KL_rz, double KLz)
        {
            var (Fe, FeEqn) = Fe_Torsional(a, KL_rx, KL_ry, KL_rz, KLz);

            var xAxis = (KL_r: KL_rx, Fe: 0d, Eqn: "KL/r about x");
            var yAxis = (KL_r: KL_ry, Fe: 0d, Eqn: "KL/r about y");
            var torsional = DoubleUtility.IsZero(Fe)
                ? (KL_r: 0d, Fe: 0d, Eqn: "no torsional buckling")
                : (KL_r: Math.PI * Math.Sqrt(a.E / Fe), Fe: Fe, Eqn: FeEqn);

            return MoreLinq.MaxBy(MoreLinq.Enumerate(new[] { xAxis, yAxis, torsional }), x => x.KL_r);
        }

        /// <summary>
        /// Column buckling stress times gross area. λ1 is where Bc − Dc·λ equals Fcy, and at or
        /// above Cc the Euler stress is reduced by 0.85. In the inelastic band the straight line is
        /// scaled by a factor that runs from 1.0 at λ1 to 0.85 at Cc, so the band starts exactly at
        /// Fcy. eqn carries the slenderness label from KL_ry_Max.
        /// </summary>
        private static SpecCapacity Pn_MemberBuckling(AluminumShape a, double lambda, double Fe, string eqn)
        {
            var Bc = a.BucklingConstantB(AluminumShape.MemberAndStressType.BeamColumnFlange_Compression);
            var Cc = a.BucklingConstantC(AluminumShape.MemberAndStressType.BeamColumnFlange_Compression);
            var Dc = a.BucklingConstantD(AluminumShape.MemberAndStressType.BeamColumnFlange_Compression);
            var lambda1 = (Bc - a.Fcy) / Dc;

            double Fc;
            string FcEqn;

            if (lambda <= lambda1)
            {
                (Fc, FcEqn) = (a.Fcy, "yielding");
            }
            else if (lambda >= Cc)
            {
                (Fc, FcEqn) = (0.85 * Math.Pow(Math.PI, 2) * a.E / Math.Pow(lambda, 2), "elastic buckling");
            }
            else
            {
                (Fc, FcEqn) = ((Bc - Dc * lambda) * (0.85 + 0.15 * ((Cc - lambda) / (Cc - lambda1))), "inelastic buckling");
            }

            var result = new SpecCapacity(Fc * a.A, ETUnit.FORCE_UNIT, eqn)
                .WithDetail("lambda", ETUnit.UNITLESS_UNIT, lambda)
                .WithDetail("lambda_1", ETUnit.UNITLESS_UNIT, lambda1)
                .WithDetail("C_c", ETUnit.UNITLESS_UNIT, Cc)
                .WithDetail("F_c " + FcEqn, ETUnit.STRESS_UNIT, Fc);

            // F_e is reported only when a torsional entry governed, because the axis entries carry
            // Fe = 0.
            return FunctionalExtensions.MapIf(result, Fe > 0, sc => sc.WithDetail("F_e", ETUnit.STRESS_UNIT, Fe));
        }

        /// <summary>
        /// Local-overall interaction. When the elastic local stress FeLB is below Fcy, the stress
        /// is the blend (0.85π²E/λ²)^(1/3)·FeLB^(2/3); otherwise it is Fcy. Example: a member term
        /// of 27 and FeLB = 8 give 3·4 = 12. Solid shapes pass FeLB = Fcy from Pn_LocalBuckling, so
        /// they get Fcy.
        /// </summary>
        private static SpecCapacity Pn_LocalOverallInteraction(AluminumShape a, double FeLB, double lambda)
        {
            var Fc = FeLB < a.Fcy
                ? Math.Pow(0.85 * Math.Pow(Math.PI, 2) * a.E / Math.Pow(lambda, 2), 1.0 / 3) * Math.Pow(FeLB, 2.0 / 3)
                : a.Fcy;

            var result = new SpecCapacity(Fc * a.A, ETUnit.FORCE_UNIT, "local-overall buckling interaction")
                .WithDetail("F_c ", ETUnit.STRESS_UNIT, Fc);

            return FunctionalExtensions.MapIf(result, FeLB < a.Fcy, sc => sc.WithDetail("F_e", ETUnit.STRESS_UNIT, FeLB));
        }

        /// <summary>
        /// Elastic torsional or flexural-torsional buckling stress, chosen by symmetry class.
        /// Doubly symmetric shapes other than tubes and pipes get pure torsion. Tees and channels
        /// combine one flexural stress with torsion through FeFlexuralTorsional. Sections neither
        /// singly nor doubly symmetric solve the cubic. Non-positive lengths, H or ro, and every
        /// other shape, return 0 with a not-applicable label, which KL_ry_Max reads as no torsional
        /// mode.
        /// </summary>
        private static (double Fe, string Eqn) Fe_Torsional(AluminumShape a, double KL_rx, double KL_ry, double KL_rz, double KLz)
        {
            if (a.IsDoublySymmetric && !a.IsRectangularTube && !a.IsPipe)
            {
                if (AnyNotPositive(KLz))
                {
                    return (0, "torsional buckling not applicable");
                }
                return (FeTorsional(a, KLz), "torsional buckling");
            }

            if (a.IsTee)
            {
                // The tee's flexural stress uses the x slenderness when x is its weak axis and the
                // y slenderness otherwise.
                var KL_r = IsXWeakAxis(a) ? KL_rx : KL_ry;
                if (AnyNotPositive(KL_r, KLz, a.H, a.ro))
                {
                    return (0, "torsional buckling not applicable");
                }
                var Fey = FeFlexural(a.E, KL_r);
                var Fez = FeTorsional(a, KLz);
                return (FeFlexuralTorsional(Fey, Fez, a.H), "flexural-torsional buckling");
            }

            if (a.IsChannel)
            {
                if (AnyNotPositive(KL_rx, KLz, a.H, a.ro))
                {
                    return (0, "torsional buckling not applicable");
                }
                var Fex = FeFlexural(a.E, KL_rx);
                var Fez = FeTorsional(a, KLz);
                return (FeFlexuralTorsional(Fex, Fez, a.H), "flexural-torsional buckling");
            }

            if (!a.IsSinglySymmetric && !a.IsDoublySymmetric)
            {
                if (AnyNotPositive(KL_rx, KL_ry, KLz, a.ro))
                {
                    return (0, "torsional buckling not applicable");
                }
                // PrincipalShearCenter is asserted present before its X and Y are read below.
                Debugging.AssertObject(a.PrincipalShearCenter, "principal shear center required");
                var Fex = FeFlexural(a.E, KL_rx);
                var Fey = FeFlexural(a.E, KL_ry);
                var Fez = FeTorsional(a, KLz);
                return (FeFlexuralTorsional_Unsymmetric(Fex, Fey, Fez, a.PrincipalShearCenter.X, a.PrincipalShearCenter.Y, a.ro), "flexural-torsional buckling, unsymmetric section");
            }

            return (0, "torsional buckling not applicable");
        }

        /// <summary>
        /// Smaller root of H·Fe² − (Fe1 + Fez)·Fe + Fe1·Fez = 0. With H = 1 it reduces to min(Fe1,
        /// Fez). Example: Fe1 = 30 and Fez = 50 give 40·(1 − √0.0625) = 30.
        /// </summary>
        private static double FeFlexuralTorsional(double Fe1, double Fez, double H)
        {
            return (Fe1 + Fez) / (2 * H) * (1 - Math.Sqrt(1 - 4 * Fe1 * Fez * H / Math.Pow(Fe1 + Fez, 2)));
        }

        /// <summary>
        /// Root of the unsymmetric flexural-torsional cubic (Fe − Fex)(Fe − Fey)(Fe − Fez) − Fe²(Fe
        /// − Fey)(x0/ro)² − Fe²(Fe − Fex)(y0/ro)². The root is bracketed by stepping Fe through
        /// whole numbers from 1 until the sign differs from the value at 0. It is then refined by
        /// bisection to a bracket width of 0.001. Returns −1 when ro is not positive and −2 when
        /// any stress is not positive; the !(Fez &gt; 0) form also rejects NaN.
        /// </summary>
        private static double FeFlexuralTorsional_Unsymmetric(double Fex, double Fey, double Fez, double x0, double y0, double ro)
        {
            double Cubic(double Fe, double _Fex, double _Fey, double _Fez, double xr, double yr)
            {
                return (Fe - _Fex) * (Fe - _Fey) * (Fe - _Fez) - Math.Pow(Fe, 2) * (Fe - _Fex) * yr - Math.Pow(Fe, 2) * (Fe - _Fey) * xr;
            }

            if (ro <= 0)
            {
                return -1;
            }

            if (Fex <= 0 || Fey <= 0 || !(Fez > 0))
            {
                return -2;
            }

            var xRatio = Math.Pow(x0 / ro, 2);
            var yRatio = Math.Pow(y0 / ro, 2);

            // With all three stresses positive, f(0) = −Fex·Fey·Fez is negative, so the scan looks
            // for the first whole number where f turns positive.
            var fAtZero = Cubic(0, Fex, Fey, Fez, xRatio, yRatio);
            double fLow = 0;
            double low = 0;
            double high = 0;
            double Fe;

            // If no sign change or exact zero appears by Fe = 99999, low and high stay 0, the
            // bisection is skipped and 0 is returned. Example with x0 = y0 = 0, Fex = 30, Fey = 50
            // and Fez = 40: f(30) is exactly 0, so 30 is returned by the zero test.
            for (var n = 1; n < 100000; n++)
            {
                Fe = n;
                var f = Cubic(Fe, Fex, Fey, Fez, xRatio, yRatio);

                if (f * fAtZero < 0)
                {
                    low = Fe - 1;
                    fLow = Cubic(low, Fex, Fey, Fez, xRatio, yRatio);
                    high = Fe;
                    break;
                }

                if (DoubleUtility.IsZero(f))
                {
                    return Fe;
                }
            }

            // fLow is kept in step with low, so each midpoint is compared with the lower end's
            // sign; an exact zero at a midpoint ends the search early.
            while (high - low > 0.001)
            {
                Fe = (low + high) / 2;
                var fMid = Cubic(Fe, Fex, Fey, Fez, xRatio, yRatio);

                if (fMid * fLow < 0)
                {
                    high = Fe;
                }
                else
                {
                    if (DoubleUtility.IsZero(fMid))
                    {
                        return Fe;
                    }
                    low = Fe;
                    fLow = fMid;
                }
            }

            return (high + low) / 2;
        }

        /// <summary>
        /// True when the smallest value is zero within DoubleUtility's tolerance or negative, that
        /// is, unless every value is strictly positive.
        /// </summary>
        private static bool AnyNotPositive(params double[] values)
        {
            var min = DoubleUtility.Min(values);
            return DoubleUtility.IsZero(min) || min < 0;
        }

        private static double FeFlexural(double E, double KL_r)
        {
            return Math.Pow(Math.PI, 2) * E / Math.Pow(KL_r, 2);
        }

        /// <summary>
        /// Elastic torsional buckling stress (G·J + π²·E·Cw/KLz²)/(A·ro²). A missing warping
        /// constant counts as 0, leaving only G·J/(A·ro²).
        /// </summary>
        private static double FeTorsional(AluminumShape a, double KLz)
        {
            var Cw = a.Cw ?? 0;
            return (a.G * a.J + Math.Pow(Math.PI, 2) * a.E * Cw / Math.Pow(KLz, 2)) / (a.A * Math.Pow(a.ro, 2));
        }

        /// <summary>
        /// Area-weighted local buckling force, with the elastic local stress returned through FeLB.
        /// For open shapes and rectangular tubes, the web area takes the axial stress on h_tw and
        /// the flange area the stress on b_t; FeLB is the lower of the two elastic local stresses.
        /// Pipes apply the curved-wall stress to the whole area. Solid rectangles and circles set
        /// FeLB to Fcy and return Fcy·A.
        /// </summary>
        private static double Pn_LocalBuckling(AluminumShape a, out double FeLB)
        {
            switch (a.Type)
            {
                case AluminumShape.ShapeType.Channel:
                case AluminumShape.ShapeType.IShape:
                case AluminumShape.ShapeType.Angle:
                case AluminumShape.ShapeType.Tee:
                case AluminumShape.ShapeType.Zee:
                case AluminumShape.ShapeType.RectangularTube:
                {
                    var Aweb = a.Aweb();
                    var Aflange = a.Aflange();
                    // Any area not counted as web or flange is taken at full Fcy.
                    var Aother = a.A - Aweb - Aflange;

                    var FeStrong = Fe_LocalBuckling(a, false);
                    var FeWeak = Fe_LocalBuckling(a, true);
                    var FcWeb = Fcr_NonSlender(a, false).Fcr;
                    var FcFlange = Fcr_NonSlender(a, true).Fcr;
                    FeLB = Math.Min(FeStrong, FeWeak);

                    return FcWeb * Aweb + FcFlange * Aflange + a.Fcy * Aother;
                }
                case AluminumShape.ShapeType.Pipe:
                    FeLB = Fe_LocalBuckling(a, true);
                    return Fcr_NonSlender(a, true).Fcr * a.A;
                case AluminumShape.ShapeType.Rectangle:
                case AluminumShape.ShapeType.Circle:
                    FeLB = a.Fcy;
                    return FeLB * a.A;
                default:
                    throw new ArgumentOutOfRangeException(nameof(AluminumShape.Type), string.Format(Resources.AddedANewEnumValue, nameof(AluminumShape.ShapeType)));
            }
        }

        #endregion

        #region Chapter 6 Serviceability

        /// <summary>
        /// Flexural yield moment for the chosen axis. Three candidates go to
        /// SpecCapacityComparer.Controlling: plastic modulus times Fcy, 1.5·St·Fty and 1.5·Sc·Fcy.
        /// positiveM selects which side's section moduli count as tension and compression.
        /// LtbRectCircularSectionsOut reuses this with isWeak false as the yield end of its curve.
        /// </summary>
        public static SpecCapacity MnYield(AluminumShape shape, bool isWeak, bool positiveM)
        {
            var z = PlasticModulus(shape, isWeak);

            var mnYield = new SpecCapacity(z * shape.Fcy, ETUnit.MOMENT_UNIT, "Section Modulus: S=\\alpha * S_f_L, alpha factor of 1 from example")
                .WithDetail("S", ETUnit.SECTION_MODULUS_UNIT, z);

            var st = isWeak ? shape.SyTension(positiveM) : shape.SzTension(positiveM);
            var mnYield_tension = new SpecCapacity(1.5 * st * shape.Fty, ETUnit.MOMENT_UNIT, "1.5SF")
                .WithDetail("S_t", ETUnit.SECTION_MODULUS_UNIT, st);

            var sc = isWeak ? shape.SyCompression(positiveM) : shape.SzCompression(positiveM);
            var mnYield_compression = new SpecCapacity(1.5 * sc * shape.Fcy, ETUnit.MOMENT_UNIT, "1.5SF")
                .WithDetail("S_c", ETUnit.SECTION_MODULUS_UNIT, sc);

            return SpecCapacityComparer.Controlling(new[] { mnYield, mnYield_tension, mnYield_compression });
        }

        /// <summary>
        /// Rupture moment: plastic modulus times Ftu divided by kt; there is no heat-affected
        /// branch here.
        /// </summary>
        public static SpecCapacity MnRupture(AluminumShape shape, bool isWeak)
        {
            var z = PlasticModulus(shape, isWeak);
            var result = new SpecCapacity(z * shape.Ftu / shape.kt, ETUnit.MOMENT_UNIT, "Maximum tensile stress due to bending").WithDetail("S", ETUnit.SECTION_MODULUS_UNIT, z);
            return result;
        }

        /// <summary>
        /// Local-buckling moment by shape. FlexureProperties.Calc supplies the flange and web
        /// inertias and distances that JbOverff weights. It is computed for every shape, although
        /// ZeeFunc does not use it. Angles, solid rectangles and circles throw an IXRARIXException.
        /// </summary>
        public static SpecCapacity MnLB(AluminumShape shape, bool isWeak, bool positiveM)
        {
            var resPrimary = FlexureProperties.Calc(shape, isWeak, positiveM);

            switch (shape.Type)
            {
                case AluminumShape.ShapeType.Channel:
                    return ChannelFunc(shape, isWeak, positiveM, resPrimary);
                case AluminumShape.ShapeType.IShape:
                    return IShapeFunc(shape, isWeak, positiveM, resPrimary);
                case AluminumShape.ShapeType.Tee:
                    return TeeFunc(shape, isWeak, positiveM, resPrimary);
                case AluminumShape.ShapeType.Zee:
                    return ZeeFunc(shape, isWeak);
                case AluminumShape.ShapeType.Pipe:
                    return PipeFunc(shape, isWeak, positiveM, resPrimary);
                case AluminumShape.ShapeType.RectangularTube:
                    return RectTubeFunc(shape, isWeak, positiveM, resPrimary);
                default:
                    throw new Core.Utility.IXRARIXException("TODO: other shapes can use lateral torsion bracing");
            }
        }

        /// <summary>
        /// Channel: the web term always comes from the flexural routine. Strong-axis bending adds a
        /// flange term from the axial one-edge check on b_t, and weak-axis negative moment adds an
        /// axial both-edges term on h_tw. Weak-axis positive moment uses the web term alone.
        /// </summary>
        private static SpecCapacity ChannelFunc(AluminumShape a, bool isWeak, bool positiveM, FlexureProperties resPrimary)
        {
            var (Fweb, webEqn) = Fcr_NonSlender_Flexure(a, isWeak, positiveM);

            if (!isWeak)
            {
                var (Fflange, flangeEqn) = Fcr_NonSlender(a, true);
                return Wrap(resPrimary, Fflange, flangeEqn, Fweb, webEqn);
            }

            if (!positiveM)
            {
                var (Fflange, flangeEqn) = Fcr_NonSlender(a, false);
                return Wrap(resPrimary, Fflange, flangeEqn, Fweb, webEqn);
            }

            return Wrap(resPrimary, Fweb, webEqn);
        }

        /// <summary>
        /// I-shape: both stresses are computed. Weak-axis bending keeps only the flexural term,
        /// which PCS_Mnx_Use_Unstiffened sends to the one-edge routine. Strong-axis bending also
        /// adds the axial one-edge flange stress.
        /// </summary>
        private static SpecCapacity IShapeFunc(AluminumShape a, bool isWeak, bool positiveM, FlexureProperties resPrimary)
        {
            var (Fweb, webEqn) = Fcr_NonSlender_Flexure(a, isWeak, positiveM);
            var (Fflange, flangeEqn) = Fcr_NonSlender(a, true);

            if (isWeak)
            {
                return Wrap(resPrimary, Fweb, webEqn);
            }

            return Wrap(resPrimary, Fflange, flangeEqn, Fweb, webEqn);
        }

        /// <summary>
        /// Tee: when isWeak, xIsWeak and positiveM are all equal, which is the case
        /// PCS_Mnx_Use_Unstiffened sends to both-edges, an axial flange term is added to the stem
        /// term. Every other combination uses the single flexural term.
        /// </summary>
        private static SpecCapacity TeeFunc(AluminumShape a, bool isWeak, bool positiveM, FlexureProperties resPrimary)
        {
            var xIsWeak = IsXWeakAxis(a);

            if (isWeak == xIsWeak && xIsWeak == positiveM)
            {
                var (Fflange, flangeEqn) = Fcr_NonSlender(a, true);
                var (Fstem, stemEqn) = Fcr_NonSlender_Flexure(a, isWeak, positiveM);
                return Wrap(resPrimary, Fflange, flangeEqn, Fstem, stemEqn);
            }

            var (Fweb, webEqn) = Fcr_NonSlender_Flexure(a, isWeak, positiveM);
            return Wrap(resPrimary, Fweb, webEqn);
        }

        /// <summary>
        /// Zee: the flexural stress is always taken as weak-axis positive moment, so isWeak only
        /// picks S2plus or S1plus. The moment is stress times modulus, not a JbOverff weighting.
        /// </summary>
        private static SpecCapacity ZeeFunc(AluminumShape a, bool isWeak)
        {
            var s = isWeak ? a.S2plus : a.S1plus;
            var (capacity, eqn) = Fcr_NonSlender_Flexure(a, true, true);

            return new SpecCapacity(capacity * s, ETUnit.MOMENT_UNIT, "MnYield")
                .WithDetail("F_{web} (" + eqn + ")", ETUnit.STRESS_UNIT, capacity);
        }

        private static SpecCapacity PipeFunc(AluminumShape a, bool isWeak, bool positiveM, FlexureProperties resPrimary)
        {
            var (capacity, eqn) = Fcr_NonSlender_Flexure(a, isWeak, positiveM);
            return Wrap(resPrimary, capacity, eqn);
        }

        private static SpecCapacity RectTubeFunc(AluminumShape a, bool isWeak, bool positiveM, FlexureProperties resPrimary)
        {
            var (FflangeStrong, flangeStrongEqn) = Fcr_NonSlender(a, true);
            var (FflangeWeak, flangeWeakEqn) = Fcr_NonSlender(a, false);
            var (Fweb, webEqn) = Fcr_NonSlender_Flexure(a, isWeak, positiveM);

            if (isWeak)
            {
                return Wrap(resPrimary, FflangeWeak, flangeWeakEqn, Fweb, webEqn);
            }

            return Wrap(resPrimary, FflangeStrong, flangeStrongEqn, Fweb, webEqn);
        }

        /// <summary>
        /// Flange-and-web moment from JbOverff, reporting both stresses and distances. The web-only
        /// overload passes a zero flange stress, so the flange term drops out.
        /// </summary>
        private static SpecCapacity Wrap(FlexureProperties resPrimary, double Fflange, string flangeEqn, double Fweb, string webEqn)
        {
            return new SpecCapacity(JbOverff(Fflange, Fweb, resPrimary), ETUnit.MOMENT_UNIT, "In accordance with ADM 2015 equations")
                .WithDetail("F_{flange} (" + flangeEqn + ")", ETUnit.STRESS_UNIT, Fflange)
                .WithDetail("F_{web} (" + webEqn + ")", ETUnit.STRESS_UNIT, Fweb)
                .WithDetail("C_{cf}", ETUnit.LENGTH_SMALL_UNIT, resPrimary.Ccf)
                .WithDetail("C_{cw}", ETUnit.LENGTH_SMALL_UNIT, resPrimary.Ccw);
        }

        private static SpecCapacity Wrap(FlexureProperties resPrimary, double Fweb, string webEqn)
        {
            return new SpecCapacity(JbOverff(0, Fweb, resPrimary), ETUnit.MOMENT_UNIT, "In accordance with ADM 2015 equations")
                .WithDetail("F_{web} (" + webEqn + ")", ETUnit.STRESS_UNIT, Fweb)
                .WithDetail("C_{cw}", ETUnit.LENGTH_SMALL_UNIT, resPrimary.Ccw);
        }

        /// <summary>
        /// Sums stress·I/c for flange and web: fb·If/Ccf + fd·Iw/Ccw. When a stress is zero its
        /// divisor becomes 1, so a zero distance for that part cannot turn its term into 0/0.
        /// Example: 20·10/4 + 15·6/3 = 50 + 30 = 80.
        /// </summary>
        private static double JbOverff(double fb, double fd, FlexureProperties fb_s)
        {
            var fbZero = DoubleUtility.IsZero(fb) ? 1 : fb_s.Ccf;
            var fdZero = DoubleUtility.IsZero(fd) ? 1 : fb_s.Ccw;

            return fb * fb_s.If / fbZero + fd * fb_s.Iw / fdZero;
        }

        #endregion

        #region Chapter 7 Flexure

        /// <summary>
        /// Lateral-torsional buckling moment for unbraced length Lb and factor Cb. Cb and ry are
        /// asserted non-zero first because both appear in denominators in the routines below.
        /// Channels, I-shapes, tees and zees share LTB_I. Pipes and rectangular tubes use the
        /// closed-section slenderness, and solid rectangles have their own; other shapes throw.
        /// </summary>
        public static SpecCapacity MnLTB(AluminumShape shape, bool positiveM, double Lb, double Cb)
        {
            Debugging.AssertCondition(!DoubleUtility.IsZero(Cb), "Cb must not be zero");
            Debugging.AssertCondition(!DoubleUtility.IsZero(shape.ry), "r_y must not be zero");

            switch (shape.Type)
            {
                case AluminumShape.ShapeType.Channel:
                case AluminumShape.ShapeType.IShape:
                case AluminumShape.ShapeType.Tee:
                case AluminumShape.ShapeType.Zee:
                    return LTB_I(shape, positiveM, Lb, Cb);
                case AluminumShape.ShapeType.Pipe:
                case AluminumShape.ShapeType.RectangularTube:
                    return LTB_RectCircularSections(shape, positiveM, Lb, Cb);
                case AluminumShape.ShapeType.Rectangle:
                    return Ltb_FlatSecRectangularSect(shape, positiveM, Lb, Cb);
                default:
                    throw new Core.Utility.IXRARIXException("TODO: AluminumShape.ShapeType");
            }
        }

        /// <summary>
        /// Closed sections: slenderness 2.3·√(Lb·Sxc / (Cb·√(Iy·J))) fed into the shared curve.
        /// </summary>
        private static SpecCapacity LTB_RectCircularSections(AluminumShape a, bool positiveM, double Lb, double Cb)
        {
            var s_xc = a.SzCompression(positiveM);
            var xx_3 = 2.3 * Math.Sqrt(Lb * s_xc / (Cb * Math.Sqrt(a.Iy * a.J)));

            return LtbRectCircularSectionsOut(a, positiveM, xx_3, "7.3.3.1-14");
        }

        /// <summary>
        /// Solid rectangle: slenderness (2.3/Width)·√(Depth·Lb/Cb). Example: Depth 4, Lb 100, Cb 1
        /// and Width 1 give 2.3·20 = 46.
        /// </summary>
        private static SpecCapacity Ltb_FlatSecRectangularSect(AluminumShape a, bool positiveM, double Lb, double Cb)
        {
            var xx_2 = 2.3 * Math.Sqrt(a.Depth * Lb / Cb) / a.Width;
            return LtbRectCircularSectionsOut(a, positiveM, xx_2, "7.3.3.1-14.1");
        }

        /// <summary>
        /// Open shapes: the equivalent-slenderness result stands unless the elastic local stress
        /// FeLB is below the LTB stress Fb. Only then is the local-buckling interaction added as a
        /// second candidate. The negated comparison also returns the plain result when either value
        /// is NaN.
        /// </summary>
        private static SpecCapacity LTB_I(AluminumShape a, bool positiveM, double Lb, double Cb)
        {
            var ltb = LTB_I_EquivalentSlenderness(a, positiveM, Lb, Cb);
            var FeLB = Fe_LocalBuckling(a, true);
            // Fb is the LTB moment expressed as a stress on the compression section modulus, so it
            // can be compared with FeLB.
            var Fb = ltb.Capacity / a.SzCompression(positiveM);

            if (!(FeLB < Fb))
            {
                return ltb;
            }
            return SpecCapacityComparer.Controlling(ltb, LTB_I_LocalInteraction(a, positiveM, Lb, Cb));
        }

        /// <summary>
        /// Builds the elastic critical moment Me = Pe·(−|B1/2| + √(B1²/4 + 0.038·J·Lb²/Iy +
        /// Cw/Iy)), where Pe = Cb·π²·E·Iy/Lb². It then converts Me to λ = π·√(E·Sxc/Me). Because
        /// the elastic branch of LtbRectCircularSectionsOut is π²·E·Sxc/λ², that branch returns
        /// exactly Me when λ ≥ Cc. A missing Cw counts as 0.
        /// </summary>
        private static SpecCapacity LTB_I_EquivalentSlenderness(AluminumShape a, bool positiveM, double Lb, double Cb)
        {
            var halfB1 = -Math.Abs(a.B1 / 2);

            var Pe = Cb * Math.Pow(Math.PI, 2) * a.E * a.Iy / Math.Pow(Lb, 2);
            var torsionTerm = 0.038 * a.J * Math.Pow(Lb, 2) / a.Iy;
            var warpingTerm = (a.Cw ?? 0) / a.Iy;
            var Me = Pe * (halfB1 + Math.Sqrt(Math.Pow(halfB1, 2) + torsionTerm + warpingTerm));

            var Sxc = a.SzCompression(positiveM);
            var lambda = Math.PI * Math.Sqrt(a.E * Sxc / Me);

            return LtbRectCircularSectionsOut(a, positiveM, lambda, "lateral-torsional buckling, open section")
                .WithDetail("B_1", ETUnit.UNITLESS_UNIT, a.B1)
                .WithDetail("M_e", ETUnit.MOMENT_UNIT, Me)
                .WithDetail("-|B_1/2|", ETUnit.UNITLESS_UNIT, halfB1);
        }

        /// <summary>
        /// Interaction for open shapes: λ = Lb/(ry·√Cb) gives the member stress π²E/λ². It is
        /// blended as (member)^(1/3)·FeLB^(2/3) and multiplied by the compression section modulus.
        /// </summary>
        private static SpecCapacity LTB_I_LocalInteraction(AluminumShape a, bool positiveM, double Lb, double Cb)
        {
            var FeLB = Fe_LocalBuckling(a, true);
            var lambda = Lb / (a.ry * Math.Sqrt(Cb));

            return new SpecCapacity(Math.Pow(Math.Pow(Math.PI, 2) * a.E / Math.Pow(lambda, 2), 1.0 / 3) * Math.Pow(FeLB, 2.0 / 3) * a.SzCompression(positiveM),
                ETUnit.MOMENT_UNIT, "local buckling interaction");
        }

        /// <summary>
        /// Shared moment curve. Below Cc it runs from the strong-axis yield moment at λ = 0 to
        /// π²·E·Sxc/Cc² at λ = Cc. There it meets the elastic formula π²·E·Sxc/λ², so the curve has
        /// no jump. lambdaEqn only labels the slenderness source.
        /// </summary>
        private static SpecCapacity LtbRectCircularSectionsOut(AluminumShape a, bool positiveM, double lambda, string lambdaEqn)
        {
            var Cc = a.BucklingConstantC(AluminumShape.MemberAndStressType.BeamColumnFlange_Compression);
            var mnYield = MnYield(a, false, positiveM).Capacity;
            var Sxc = a.SzCompression(positiveM);

            SpecCapacity result;

            if (lambda < Cc)
            {
                result = new SpecCapacity(mnYield * (1 - lambda / Cc) + Math.Pow(Math.PI, 2) * a.E * lambda * Sxc / Math.Pow(Cc, 3), ETUnit.MOMENT_UNIT, "inelastic lateral-torsional buckling")
                    .WithDetail("M_{yield}", ETUnit.MOMENT_UNIT, mnYield);
            }
            else
            {
                result = new SpecCapacity(Math.Pow(Math.PI, 2) * a.E * Sxc / Math.Pow(lambda, 2), ETUnit.MOMENT_UNIT, "elastic lateral-torsional buckling");
            }

            return FunctionalExtensions.Map(result, sc => sc
                .WithDetail("lambda (" + lambdaEqn + ")", ETUnit.UNITLESS_UNIT, lambda)
                .WithDetail("C_c", ETUnit.UNITLESS_UNIT, Cc)
                .WithDetail("S_{xc}", ETUnit.SECTION_MODULUS_UNIT, Sxc));
        }

        #endregion

        #region Single Angle

        /// <summary>
        /// Single-angle moment: local buckling against yield for the weak axis, or against
        /// lateral-torsional buckling otherwise, passed to SpecCapacityComparer.Controlling.
        /// </summary>
        public static SpecCapacity MnSingleAngle(AluminumShape L, bool isWeak, bool positiveM, double Lb, double Cb)
        {
            return SpecCapacityComparer.Controlling(MnSingleAngle_LocalBuckling(L, isWeak, positiveM),
                isWeak ? MnSingleAngle_Yield(L, isWeak, positiveM) : MnSingleAngle_LTB(L, isWeak, positiveM, Lb, Cb));
        }

        /// <summary>
        /// Weak-axis negative moment yields null here. Every other case gives the flexural stress
        /// times the compression section modulus.
        /// </summary>
        private static SpecCapacity MnSingleAngle_LocalBuckling(AluminumShape a, bool isWeak, bool positiveM)
        {
            if (isWeak && !positiveM)
            {
                return null;
            }

            var s = isWeak ? a.SyCompression(positiveM) : a.SzCompression(positiveM);
            var (Fcr, eqn) = Fcr_NonSlender_Flexure(a, isWeak, positiveM);

            return new SpecCapacity(Fcr * s, ETUnit.MOMENT_UNIT, "single angle local buckling")
                .WithDetail("F_{web} (" + eqn + ")", ETUnit.STRESS_UNIT, Fcr);
        }

        /// <summary>
        /// Yield moment 1.5·F·S for the compression side (Fcy) and the tension side (Fty).
        /// MnSingleAngle_LTB divides the controlling value by 1.5 to get My.
        /// </summary>
        private static SpecCapacity MnSingleAngle_Yield(AluminumShape a, bool isWeak, bool positiveM)
        {
            var sc = isWeak ? a.SyCompression(positiveM) : a.SzCompression(positiveM);
            var st = isWeak ? a.SyTension(positiveM) : a.SzTension(positiveM);

            var compression = new SpecCapacity(1.5 * a.Fcy * sc, ETUnit.MOMENT_UNIT, "1.5 F S")
                .WithDetail("F_{cy}", ETUnit.STRESS_UNIT, a.Fcy)
                .WithDetail("S_c", ETUnit.SECTION_MODULUS_UNIT, sc);
            var tension = new SpecCapacity(1.5 * a.Fty * st, ETUnit.MOMENT_UNIT, "1.5 F S")
                .WithDetail("F_{ty}", ETUnit.STRESS_UNIT, a.Fty)
                .WithDetail("S_t", ETUnit.SECTION_MODULUS_UNIT, st);

            return SpecCapacityComparer.Controlling(compression, tension);
        }

        /// <summary>
        /// Single-angle LTB with Cb capped at 1.5. When Me ≤ My the moment is (0.92 −
        /// 0.17·Me/My)·Me. Above My, (1.92 − 1.17·√(My/Me))·My competes with 1.3·My. At Me = My
        /// both formulas give 0.75·My. With Me = 4·My the first gives about 1.335·My against
        /// 1.3·My.
        /// </summary>
        private static SpecCapacity MnSingleAngle_LTB(AluminumShape L, bool isWeak, bool positiveM, double Lb, double Cb)
        {
            var (Me, MeEqn) = Me_SingleAngle(L, Math.Min(Cb, 1.5), Lb);
            var My = MnSingleAngle_Yield(L, isWeak, positiveM).Capacity / 1.5;

            SpecCapacity result;

            if (Me <= My)
            {
                result = new SpecCapacity((0.92 - 0.17 * Me / My) * Me, ETUnit.MOMENT_UNIT, "single angle lateral-torsional buckling");
            }
            else
            {
                result = SpecCapacityComparer.Controlling(
                    new SpecCapacity((1.92 - 1.17 * Math.Sqrt(My / Me)) * My, ETUnit.MOMENT_UNIT, "single angle lateral-torsional buckling"),
                    new SpecCapacity(1.3 * My, ETUnit.MOMENT_UNIT, "single angle lateral-torsional buckling"));
            }

            return FunctionalExtensions.Map(result, sc => sc
                .WithDetail("M_e (" + MeEqn + ")", ETUnit.MOMENT_UNIT, Me)
                .WithDetail("M_y", ETUnit.MOMENT_UNIT, My)
                .WithDetail("B_1", ETUnit.UNITLESS_UNIT, L.B1));
        }

        /// <summary>
        /// Elastic critical moment of a single angle. Unequal legs (Depth ≠ Width within tolerance)
        /// use I2, B1, Tf and R2. Equal legs use Cb·0.46·E·Depth²·Tf²/Lb.
        /// </summary>
        private static (double Me, string Eqn) Me_SingleAngle(AluminumShape a, double Cb, double Lb)
        {
            if (!DoubleUtility.Equals(a.Depth, a.Width))
            {
                return (4.9 * a.E * a.I2 * Cb / Math.Pow(Lb, 2) * (Math.Sqrt(Math.Pow(a.B1, 2) + 0.052 * Math.Pow(Lb * a.Tf / a.Shape.R2, 2)) - a.B1), "M_e unequal leg");
            }

            return (Cb * 0.46 * a.E * Math.Pow(a.Depth, 2) * Math.Pow(a.Tf, 2) / Lb, "M_e equal leg");
        }

        /// <summary>
        /// Plastic modulus about the axis actually bent: ZSecX when BendsAboutX, else ZSecY.
        /// </summary>
        private static double PlasticModulus(AluminumShape a, bool isWeak)
        {
            return BendsAboutX(a, isWeak) ? a.ZSecX : a.ZSecY;
        }

        #endregion

        #region Shear

        /// <summary>
        /// Shear rupture by shape; solid rectangles use Vn_Flat with Fsu.
        /// </summary>
        public static SpecCapacity VnRupture(AluminumShape shape, bool isWeak)
        {
            switch (shape.Type)
            {
                case AluminumShape.ShapeType.Channel:
                case AluminumShape.ShapeType.IShape:
                case AluminumShape.ShapeType.Angle:
                case AluminumShape.ShapeType.Tee:
                case AluminumShape.ShapeType.Zee:
                    return VnRupture_Open(shape, isWeak);
                case AluminumShape.ShapeType.Pipe:
                    return VnRupture_Pipe(shape);
                case AluminumShape.ShapeType.RectangularTube:
                    return VnRupture_RectangularTube(shape, isWeak);
                case AluminumShape.ShapeType.Rectangle:
                    return Vn_Flat(shape, true);
                case AluminumShape.ShapeType.Circle:
                    return VnRupture_Round(shape);
                default:
                    throw new ArgumentOutOfRangeException(nameof(AluminumShape.Type), string.Format(Resources.AddedANewEnumValue, nameof(AluminumShape.ShapeType)));
            }
        }

        /// <summary>
        /// Rectangular tube: weak-axis shear acts on the flange area, strong-axis shear on the web
        /// shear area. Heat-affected sections use Fsu directly, and others divide by kt.
        /// </summary>
        private static SpecCapacity VnRupture_RectangularTube(AluminumShape a, bool isWeak)
        {
            var area = isWeak ? a.Aflange() : a.AwShear();

            var (Vn, eqn) = a.IsHeatAffected
                ? (a.Fsu * area, "F_su A (heat affected)")
                : (a.Fsu * area / a.kt, "F_su A / k_t");

            return new SpecCapacity(Vn, ETUnit.FORCE_UNIT, eqn)
                .WithDetail("F_s", ETUnit.STRESS_UNIT, a.Fsu)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, area);
        }

        /// <summary>
        /// Open shapes: ShearArea picks the web or flange area, and kt is replaced by 1 for
        /// heat-affected sections. The label comes from ShearRuptureEqn.
        /// </summary>
        private static SpecCapacity VnRupture_Open(AluminumShape a, bool isWeak)
        {
            var area = ShearArea(a, isWeak);
            var kt = a.IsHeatAffected ? 1 : a.kt;

            return new SpecCapacity(a.Fsu * area / kt, ETUnit.FORCE_UNIT, ShearRuptureEqn(a, isWeak))
                .WithDetail("F_s", ETUnit.STRESS_UNIT, a.Fsu)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, area);
        }

        /// <summary>
        /// Pipe: half the gross area is the shear area.
        /// </summary>
        private static SpecCapacity VnRupture_Pipe(AluminumShape a)
        {
            var (Vn, eqn) = a.IsHeatAffected
                ? (a.Fsu * a.A / 2, "F_su A / 2 (heat affected)")
                : (a.Fsu * a.A / (2 * a.kt), "F_su A / (2 k_t)");

            return new SpecCapacity(Vn, ETUnit.FORCE_UNIT, eqn)
                .WithDetail("F_{su}", ETUnit.STRESS_UNIT, a.Fsu)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, a.A);
        }

        private static SpecCapacity VnRupture_Round(AluminumShape a)
        {
            var (Vn, eqn) = a.IsHeatAffected
                ? (a.Fsu * a.A, "F_su A (heat affected)")
                : (a.Fsu * a.A / a.kt, "F_su A / k_t");

            return new SpecCapacity(Vn, ETUnit.FORCE_UNIT, eqn)
                .WithDetail("F_{su}", ETUnit.STRESS_UNIT, a.Fsu)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, a.A);
        }

        /// <summary>
        /// Shear yield or buckling by shape. length matters only through the pipe slenderness;
        /// solid rectangles and circles do not take it.
        /// </summary>
        public static SpecCapacity VnYield(AluminumShape shape, bool isWeak, double length)
        {
            switch (shape.Type)
            {
                case AluminumShape.ShapeType.Channel:
                case AluminumShape.ShapeType.IShape:
                case AluminumShape.ShapeType.Angle:
                case AluminumShape.ShapeType.Tee:
                case AluminumShape.ShapeType.Zee:
                    return VnYield_Open(shape, isWeak, length);
                case AluminumShape.ShapeType.Pipe:
                    return VnYield_Pipe(shape, isWeak, length);
                case AluminumShape.ShapeType.RectangularTube:
                    return VnYield_RectangularTube(shape, isWeak, length);
                case AluminumShape.ShapeType.Rectangle:
                    return Vn_Flat(shape, false);
                case AluminumShape.ShapeType.Circle:
                    return VnYield_Round(shape);
                default:
                    throw new ArgumentOutOfRangeException(nameof(AluminumShape.Type), string.Format(Resources.AddedANewEnumValue, nameof(AluminumShape.ShapeType)));
            }
        }

        private static SpecCapacity VnYield_Open(AluminumShape a, bool isWeak, double length)
        {
            var (Fs, eqn) = Fs_Open(a, isWeak, length);
            var area = ShearArea(a, isWeak);

            return new SpecCapacity(Fs * area, ETUnit.FORCE_UNIT, a.IsHeatAffected ? "shear yield, heat affected" : "shear yield")
                .WithDetail("F_s (" + eqn + ")", ETUnit.STRESS_UNIT, Fs)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, area);
        }

        /// <summary>
        /// Rectangular tube walls use coefficient 1.25: yield limit (Bs − Fsy)/(1.25·Ds), elastic
        /// limit Cs/1.25 and elastic stress π²E/(1.25λ)².
        /// </summary>
        private static SpecCapacity VnYield_RectangularTube(AluminumShape a, bool isWeak, double length)
        {
            var (Fs, eqn) = ShearBuckling(a, isWeak, length,
                (Bs, Ds) => (Bs - a.Fsy) / (1.25 * Ds),
                Cs => Cs / 1.25,
                (Bs, Ds, lambda) => Bs - 1.25 * Ds * lambda,
                lambda => Math.Pow(Math.PI, 2) * a.E / Math.Pow(1.25 * lambda, 2));

            var area = isWeak ? a.Aflange() : a.AwShear();

            return new SpecCapacity(Fs * area, ETUnit.FORCE_UNIT, a.IsHeatAffected ? "shear yield, heat affected" : "shear yield")
                .WithDetail("F_s (" + eqn + ")", ETUnit.STRESS_UNIT, Fs)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, area);
        }

        private static SpecCapacity VnYield_Pipe(AluminumShape a, bool isWeak, double length)
        {
            var (Fs, eqn) = ShearBuckling(a, isWeak, length,
                (Bs, Ds) => (1.3 * Bs - a.Fsy) / (1.63 * Ds),
                Cs => Cs / 1.25,
                (Bs, Ds, lambda) => 1.3 * Bs - 1.63 * Ds * lambda,
                lambda => 1.3 * Math.Pow(Math.PI, 2) * a.E / Math.Pow(1.25 * lambda, 2));

            var area = a.A / 2;

            return new SpecCapacity(Fs * area, ETUnit.FORCE_UNIT, a.IsHeatAffected ? "shear yield, heat affected" : "shear yield")
                .WithDetail("F_s (" + eqn + ")", ETUnit.STRESS_UNIT, Fs)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, area);
        }

        private static SpecCapacity VnYield_Round(AluminumShape a)
        {
            return new SpecCapacity(a.Fsy * a.A, ETUnit.FORCE_UNIT, "F_sy A")
                .WithDetail("F_s", ETUnit.STRESS_UNIT, a.Fsy)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, a.A);
        }

        /// <summary>
        /// Solid rectangle shear: 2/3 of Fsu for rupture or Fsy for yield, times the gross area.
        /// </summary>
        private static SpecCapacity Vn_Flat(AluminumShape a, bool rupture)
        {
            var Fs = ShearStrength(a, rupture);
            var mode = rupture ? "rupture" : "yield";

            return new SpecCapacity(2.0 / 3 * Fs * a.A, ETUnit.FORCE_UNIT, "2/3 F_s A")
                .WithDetail("F_s (" + mode + ")", ETUnit.STRESS_UNIT, Fs)
                .WithDetail("A", ETUnit.AREA_SMALL_UNIT, a.A);
        }

        /// <summary>
        /// Open-shape shear coefficient: 1.25 for strong-axis shear of shapes other than angles and
        /// tees, and 3 for angles, tees and every weak-axis case. ShearRuptureEqn numbers the same
        /// split as case 2 versus case 3.
        /// </summary>
        private static (double Fs, string Eqn) Fs_Open(AluminumShape a, bool isWeak, double length)
        {
            if (!(a.IsAngle || a.IsTee || isWeak))
            {
                return ShearBuckling(a, isWeak, length,
                    (Bs, Ds) => (Bs - a.Fsy) / (1.25 * Ds),
                    Cs => Cs / 1.25,
                    (Bs, Ds, lambda) => Bs - 1.25 * Ds * lambda,
                    lambda => Math.Pow(Math.PI, 2) * a.E / Math.Pow(1.25 * lambda, 2));
            }

            return ShearBuckling(a, isWeak, length,
                (Bs, Ds) => (Bs - a.Fsy) / (3 * Ds),
                Cs => Cs / 3,
                (Bs, Ds, lambda) => Bs - 3 * Ds * lambda,
                lambda => Math.Pow(Math.PI, 2) * a.E / Math.Pow(3 * lambda, 2));
        }

        /// <summary>
        /// Three-zone shear evaluator mirroring InelasticBuckling. A slenderness at or below
        /// yield(Bs, Ds) returns Fsy, at or above elasticLimit(Cs) the elastic stress, and
        /// otherwise the inelastic line. Example with coefficient 1.25, Bs = 20, Fsy = 15 and Ds =
        /// 0.1: the yield limit is 5/0.125 = 40.
        /// </summary>
        private static (double Fs, string Eqn) ShearBuckling(AluminumShape a, bool isWeak, double length,
            Func<double, double, double> yield, Func<double, double> elasticLimit,
            Func<double, double, double, double> inelastic, Func<double, double> elastic)
        {
            var Bs = a.BucklingConstantB(AluminumShape.MemberAndStressType.ShearFlat);
            var Cs = a.BucklingConstantC(AluminumShape.MemberAndStressType.ShearFlat);
            var Ds = a.BucklingConstantD(AluminumShape.MemberAndStressType.ShearFlat);
            var lambda = ShearSlenderness(a, length, isWeak);

            if (lambda <= yield(Bs, Ds))
            {
                return (a.Fsy, "yielding");
            }
            else if (lambda >= elasticLimit(Cs))
            {
                return (elastic(lambda), "elastic buckling");
            }
            else
            {
                return (inelastic(Bs, Ds, lambda), "inelastic buckling");
            }
        }

        private static double ShearStrength(AluminumShape a, bool rupture)
        {
            return rupture ? a.Fsu : a.Fsy;
        }

        /// <summary>
        /// Shear slenderness per shape: a flat width over thickness chosen by isWeak, or by the
        /// bent axis for tees. Pipes use 2.9·(Rm/t)^0.625·(L/Rm)^0.25 with Rm = (Depth − Tw)/2, the
        /// only case where length matters. Solid shapes throw.
        /// </summary>
        private static double ShearSlenderness(AluminumShape a, double length, bool isWeak)
        {
            switch (a.Type)
            {
                case AluminumShape.ShapeType.Channel:
                case AluminumShape.ShapeType.Zee:
                    return isWeak ? (a.Width - a.Tw) / a.Tf : (a.Depth - 2 * a.Tf) / a.Tw;
                case AluminumShape.ShapeType.IShape:
                    return isWeak ? (a.Width / 2 - a.Tw / 2) / a.Tf : (a.Depth - 2 * a.Tf) / a.Tw;
                case AluminumShape.ShapeType.Angle:
                    return isWeak ? (a.Width - a.Tw) / a.Tf : (a.Depth - a.Tf) / a.Tw;
                case AluminumShape.ShapeType.Tee:
                    return BendsAboutX(a, isWeak) ? (a.Depth - a.Tf) / a.Tw : (a.Width / 2 - a.Tw / 2) / a.Tf;
                case AluminumShape.ShapeType.Pipe:
                {
                    // Example: Depth 6 and Tw 0.25 give Rm = 2.875.
                    var Rm = (a.Depth - a.Tw) / 2;
                    return 2.9 * Math.Pow(Rm / a.Tw, 0.625) * Math.Pow(length / Rm, 0.25);
                }
                case AluminumShape.ShapeType.RectangularTube:
                    return isWeak ? (a.Width - 2 * a.Tw) / a.Tf : (a.Depth - 2 * a.Tf) / a.Tw;
                case AluminumShape.ShapeType.Rectangle:
                case AluminumShape.ShapeType.Circle:
                    throw new Core.Utility.IXRARIXException("shear buckling is not defined for solid sections");
                default:
                    throw new ArgumentOutOfRangeException(nameof(AluminumShape.Type), string.Format(Resources.AddedANewEnumValue, nameof(AluminumShape.ShapeType)));
            }
        }

        /// <summary>
        /// Shear area. Tees follow the bent axis, with the web shear area when bending about x.
        /// Other shapes use the flange area for weak-axis shear and the web shear area otherwise.
        /// </summary>
        private static double ShearArea(AluminumShape shape, bool isWeak)
        {
            if (shape.IsTee)
            {
                return BendsAboutX(shape, isWeak) ? shape.AwShear() : shape.Aflange();
            }

            return isWeak ? shape.Aflange() : shape.AwShear();
        }

        /// <summary>
        /// Label such as shear rupture case 3.2 for a heat-affected angle. The first digit follows
        /// the Fs_Open coefficient split and the second the heat-affected flag.
        /// </summary>
        private static string ShearRuptureEqn(AluminumShape shape, bool isWeak)
        {
            var section = shape.IsAngle || shape.IsTee || isWeak ? 3 : 2;
            var heatCase = shape.IsHeatAffected ? 2 : 1;

            return string.Format("shear rupture case {0}.{1}", section, heatCase);
        }

        /// <summary>
        /// True when the bent axis is x, that is, when isWeak matches whether x is the weak axis.
        /// Example: with Ix &gt; Iy, isWeak false means bending about x.
        /// </summary>
        private static bool BendsAboutX(AluminumShape a, bool isWeak)
        {
            return isWeak == IsXWeakAxis(a);
        }

        /// <summary>
        /// x is the weak axis only when Ix is strictly smaller; equal inertias count as x being the
        /// stronger axis.
        /// </summary>
        private static bool IsXWeakAxis(AluminumShape a)
        {
            return a.Shape.Ix < a.Shape.Iy;
        }

        #endregion

        #region Torsion

        /// <summary>
        /// Torsional rupture by shape; solid rectangles share Tn_Flat with the yield check.
        /// </summary>
        public static SpecCapacity TnRupture(AluminumShape shape)
        {
            switch (shape.Type)
            {
                case AluminumShape.ShapeType.Channel:
                case AluminumShape.ShapeType.IShape:
                case AluminumShape.ShapeType.Angle:
                case AluminumShape.ShapeType.Tee:
                case AluminumShape.ShapeType.Zee:
                    return TnRupture_Open(shape);
                case AluminumShape.ShapeType.Pipe:
                    return TnRupture_Pipe(shape);
                case AluminumShape.ShapeType.RectangularTube:
                    return TnRupture_RectangularTube(shape);
                case AluminumShape.ShapeType.Rectangle:
                    return Tn_Flat(shape, true);
                case AluminumShape.ShapeType.Circle:
                    return TnRupture_Round(shape);
                default:
                    throw new ArgumentOutOfRangeException(nameof(AluminumShape.Type), string.Format(Resources.AddedANewEnumValue, nameof(AluminumShape.ShapeType)));
            }
        }

        /// <summary>
        /// Pipe: Fsu, divided by kt unless heat affected, times J over half the depth.
        /// </summary>
        private static SpecCapacity TnRupture_Pipe(AluminumShape a)
        {
            var temp_AawOrAt = a.IsHeatAffected ? 1 : a.kt;
            var Fs = a.Fsu / temp_AawOrAt;

            return new SpecCapacity(Fs * a.J / (0.5 * a.Depth), ETUnit.MOMENT_UNIT, "3.4.11.2-6, shear flow method for sectional properties of a pipe")
                .WithDetail("F_s", ETUnit.STRESS_UNIT, Fs);
        }

        /// <summary>
        /// Rectangular tube: rupture stress times the torsional modulus W.
        /// </summary>
        private static SpecCapacity TnRupture_RectangularTube(AluminumShape a)
        {
            var temp_AawOrAt = a.IsHeatAffected ? 1 : a.kt;
            var Fs = a.Fsu / temp_AawOrAt;
            var W = TorsionalModulus_RectangularTube(a);

            return new SpecCapacity(Fs * W, ETUnit.MOMENT_UNIT, "F_s W")
                .WithDetail("F_s", ETUnit.STRESS_UNIT, Fs)
                .WithDetail("W", ETUnit.SECTION_MODULUS_UNIT, W);
        }

        /// <summary>
        /// Solid round bar: 0.262·Fsu·Depth³, divided by kt unless heat affected.
        /// </summary>
        private static SpecCapacity TnRupture_Round(AluminumShape a)
        {
            var (kt, eqn) = a.IsHeatAffected ? (1d, "heat affected") : (a.kt, "not heat affected");

            return new SpecCapacity(0.262 * a.Fsu * Math.Pow(a.Depth, 3) / kt, ETUnit.MOMENT_UNIT, eqn)
                .WithDetail("F_s", ETUnit.STRESS_UNIT, a.Fsu);
        }

        /// <summary>
        /// Open shapes: Fsu·J divided by the thicker of flange and web.
        /// </summary>
        private static SpecCapacity TnRupture_Open(AluminumShape a)
        {
            var t = Math.Max(a.Tf, a.Tw);

            return new SpecCapacity(a.Fsu * a.J / t, ETUnit.MOMENT_UNIT, "F_s J / t")
                .WithDetail("F_{su}", ETUnit.STRESS_UNIT, a.Fsu);
        }

        /// <summary>
        /// Torsional yield or buckling by shape; length feeds the pipe shear slenderness.
        /// </summary>
        public static SpecCapacity TnYield(AluminumShape shape, double length)
        {
            switch (shape.Type)
            {
                case AluminumShape.ShapeType.Channel:
                case AluminumShape.ShapeType.IShape:
                case AluminumShape.ShapeType.Angle:
                case AluminumShape.ShapeType.Tee:
                case AluminumShape.ShapeType.Zee:
                    return TnYield_Open(shape, length);
                case AluminumShape.ShapeType.Pipe:
                    return TnYield_Pipe(shape, length);
                case AluminumShape.ShapeType.RectangularTube:
                    return TnYield_RectangularTube(shape, length);
                case AluminumShape.ShapeType.Rectangle:
                    return Tn_Flat(shape, false);
                case AluminumShape.ShapeType.Circle:
                    return TnYield_Round(shape);
                default:
                    throw new ArgumentOutOfRangeException(nameof(AluminumShape.Type), string.Format(Resources.AddedANewEnumValue, nameof(AluminumShape.ShapeType)));
            }
        }

        /// <summary>
        /// Pipe torsion uses the 1.25 shear coefficients on the pipe slenderness, which does not
        /// depend on isWeak, then the same J/(0.5·Depth) conversion as rupture.
        /// </summary>
        private static SpecCapacity TnYield_Pipe(AluminumShape a, double length)
        {
            var (Fs, eqn) = ShearBuckling(a, false, length,
                (Bs, Ds) => (Bs - a.Fsy) / (1.25 * Ds),
                Cs => Cs / 1.25,
                (Bs, Ds, lambda) => Bs - 1.25 * Ds * lambda,
                lambda => Math.Pow(Math.PI, 2) * a.E / Math.Pow(1.25 * lambda, 2));

            return new SpecCapacity(Fs * a.J / (0.5 * a.Depth), ETUnit.MOMENT_UNIT, "3.4.11.2-6, shear flow method for sectional properties of a pipe")
                .WithDetail("F_s (" + eqn + ")", ETUnit.STRESS_UNIT, Fs);
        }

        /// <summary>
        /// Rectangular tube: both wall directions are checked with the 1.25 coefficients. The lower
        /// stress and its label are kept, then multiplied by W.
        /// </summary>
        private static SpecCapacity TnYield_RectangularTube(AluminumShape a, double length)
        {
            var strong = ShearBuckling(a, false, length,
                (Bs, Ds) => (Bs - a.Fsy) / (1.25 * Ds),
                Cs => Cs / 1.25,
                (Bs, Ds, lambda) => Bs - 1.25 * Ds * lambda,
                lambda => Math.Pow(Math.PI, 2) * a.E / Math.Pow(1.25 * lambda, 2));
            var weak = ShearBuckling(a, true, length,
                (Bs, Ds) => (Bs - a.Fsy) / (1.25 * Ds),
                Cs => Cs / 1.25,
                (Bs, Ds, lambda) => Bs - 1.25 * Ds * lambda,
                lambda => Math.Pow(Math.PI, 2) * a.E / Math.Pow(1.25 * lambda, 2));

            var (Fs, eqn) = MoreLinq.MinBy(MoreLinq.Enumerate(new[] { strong, weak }), x => x.Fs);
            var W = TorsionalModulus_RectangularTube(a);

            return new SpecCapacity(Fs * W, ETUnit.MOMENT_UNIT, "F_s W")
                .WithDetail("F_s (" + eqn + ")", ETUnit.STRESS_UNIT, Fs)
                .WithDetail("W", ETUnit.SECTION_MODULUS_UNIT, W);
        }

        private static SpecCapacity TnYield_Round(AluminumShape a)
        {
            // Solid round bar: 0.196·Fsy·Depth³; the heat-affected flag only changes the label.
            return new SpecCapacity(.196 * a.Fsy * Math.Pow(a.Depth, 3), ETUnit.MOMENT_UNIT, a.IsHeatAffected ? "heat-affected" : "not heat affected").WithDetail("F_{sy}", ETUnit.STRESS_UNIT, a.Fsy);
        }

        /// <summary>
        /// Open shapes: the lower of the two Fs_Open stresses, times J over the thicker of flange
        /// and web.
        /// </summary>
        private static SpecCapacity TnYield_Open(AluminumShape a, double length)
        {
            var strong = Fs_Open(a, false, length);
            var weak = Fs_Open(a, true, length);

            var (Fs, eqn) = MoreLinq.MinBy(MoreLinq.Enumerate(new[] { strong, weak }), x => x.Fs);
            var t = Math.Max(a.Tf, a.Tw);

            return new SpecCapacity(Fs * a.J / t, ETUnit.MOMENT_UNIT, "F_s J / t")
                .WithDetail("F_s (" + eqn + ")", ETUnit.STRESS_UNIT, Fs);
        }

        /// <summary>
        /// Solid rectangle: the chosen strength times J over the smaller cross-section dimension.
        /// </summary>
        private static SpecCapacity Tn_Flat(AluminumShape a, bool rupture)
        {
            var t = Math.Min(a.Depth, a.Width);
            var Fs = ShearStrength(a, rupture);
            var mode = rupture ? "rupture" : "yield";

            return new SpecCapacity(Fs * a.J / t, ETUnit.MOMENT_UNIT, "F_s J / t")
                .WithDetail("F_s (" + mode + ")", ETUnit.STRESS_UNIT, Fs);
        }

        /// <summary>
        /// Torsional modulus 2·t·b·h − 4.5·t³·(4 − π), with h and b reduced by one thickness and Tf
        /// used for every wall. Example: Depth 4, Width 2 and t 0.25 give h = 3.75, b = 1.75 and W
        /// ≈ 3.281 − 0.060 = 3.221.
        /// </summary>
        private static double TorsionalModulus_RectangularTube(AluminumShape a)
        {
            var t = a.Tf;
            var h = a.Depth - t;
            var b = a.Width - t;

            return 2 * t * b * h - 4.5 * Math.Pow(t, 3) * (4 - Math.PI);
        }

        #endregion
    }

}
