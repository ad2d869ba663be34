/*
 * Checks aluminum members for tension, compression, bending, shear and torsion, and for their
 * interaction, returning CheckUnity results that compare each demand with a factored capacity. Two
 * shared instances pick ASD or LRFD factoring through isAsd. Each limit-state method takes a
 * nominal strength from the shape or from ADM2015Eqns, scales it by PhiOrOmega or
 * PhiOrOmegaRupture, and records the factor used as a detail. The public checks merge their limit
 * states with CheckUnityComparer.Worst, and the combined checks call those public checks and add
 * their ratios into one interaction value.
 */
#pragma warning disable 162
using IXRARIX.Core.Collections;
using IXRARIX.Design.Members.Model;
using IXRARIX.Design.Results;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using System;
using System.Linq;
using System.Runtime.CompilerServices;

namespace IXRARIX.Design.Members.Aluminum
{
	public partial class ADM2015Spec
	{
		/// <summary>
		/// The two shared instances differ only in the bool they are built with: true for ASD and
		/// false for LRFD.
		/// </summary>
		public static readonly ADM2015Spec ASD = new ADM2015Spec(true);
		public static readonly ADM2015Spec LRFD = new ADM2015Spec(false);

		/// <summary>
		/// Chooses, for every check on this instance, between the ASD factors (one over a safety
		/// factor) and the fixed LRFD factors, and which detail label gets attached.
		/// </summary>
		private readonly bool isAsd;

		/// <summary>
		/// Yield-type factor applied to nominal strengths. With ASD it is the inverse of mAsdYield,
		/// so about 0.606 for ordinary structures and about 0.541 for bridge-type ones. With LRFD
		/// it is 0.9 whatever the parameters.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private double PhiOrOmega(AluminumParameters sp)
		{
			if (isAsd) { return 1 / mAsdYield(sp); }
			else { return 0.9; }
		}

		/// <summary>
		/// Rupture-type factor. With ASD it is the inverse of mAsdRupture, about 0.513, or about
		/// 0.455 for bridge-type structures. With LRFD it is 0.75.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private double PhiOrOmegaRupture(AluminumParameters sp)
		{
			if (isAsd) { return 1 / mAsdRupture(sp); }
			else { return 0.75; }
		}

		/// <summary>
		/// The ASD yield safety factor depends only on whether the parameters mark a bridge-type
		/// structure.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static double mAsdYield(AluminumParameters sp)
		{
			if (sp.IsBridgeTypeStructure) { return 1.85; }
			else { return 1.65; }
		}

		/// <summary>
		/// The ASD rupture safety factor is larger than the yield one in both cases, so rupture
		/// capacities are cut more.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static double mAsdRupture(AluminumParameters sp)
		{
			if (sp.IsBridgeTypeStructure) { return 2.2; }
			else { return 1.95; }
		}

		/// <summary>
		/// Tension is governed by whichever of gross yield or rupture CheckUnityComparer.Worst
		/// picks.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CheckUnity CheckTension(AluminumShape shape, AluminumParameters sp, double Fx)
		{
			return CheckUnityComparer.Worst(
				CheckTensionYield(shape, sp, Fx),
				CheckTensionRupture(shape, sp, Fx)
			);
		}

		/// <summary>
		/// The capacity is the factor times Fty times gross area A. For example, with ASD on a
		/// non-bridge structure it is A·Fty/1.65.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckTensionYield(AluminumShape shape, AluminumParameters sp, double Fx)
		{
			return new CheckUnity(
				Fx,
				PhiOrOmega(sp) * shape.Fty * shape.A,
				ETUnit.FORCE_UNIT,
				"tensionYield")
				.WithDetail("Fty", shape.Fty, ETUnit.STRESS_UNIT)
				.WithDetail("A", shape.A, ETUnit.AREA_SMALL_UNIT)
				.Map(u => isAsd
					? u.WithDetail("mAsdYield", mAsdYield(sp), ETUnit.UNITLESS_UNIT)
					: u.WithDetail("PhiOrOmega", PhiOrOmega(sp), ETUnit.UNITLESS_UNIT));
		}

		/// <summary>
		/// The rupture capacity divides by kt, so a kt above 1 lowers it. The ASD detail here
		/// carries the rupture factor under the label mAsdYield.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckTensionRupture(AluminumShape shape, AluminumParameters sp, double Fx)
		{
			return new CheckUnity(
				Fx,
				PhiOrOmegaRupture(sp) * shape.Ftu * shape.A / shape.kt,
				ETUnit.FORCE_UNIT,
				"tensionRupture")
				.WithDetail("Ftu", shape.Ftu, ETUnit.STRESS_UNIT)
				.WithDetail("A", shape.A, ETUnit.AREA_SMALL_UNIT)
				.WithDetail("kt", shape.kt, ETUnit.UNITLESS_UNIT)
				.Map(u => isAsd
					? u.WithDetail("mAsdYield", mAsdRupture(sp), ETUnit.UNITLESS_UNIT)
					: u.WithDetail("PhiOrOmega", PhiOrOmegaRupture(sp), ETUnit.UNITLESS_UNIT));
		}

		/// <summary>
		/// Builds slenderness ratios KL/r about both axes and passes them to ADM2015Eqns.Pcr.
		/// Unlike the other checks, this result carries no factor detail.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CheckUnity CheckCompression(AluminumShape shape, AluminumParameters sp, double Fx, double KLz, double KLy)
		{
			double kl_rz = KLz / shape.rz;
			double kl_ry = KLy / shape.ry;

			// Despite its name, this holds the larger of the two effective lengths, not a ratio.
			// For angles it is divided by R2 to get the slenderness about that axis.
			var maxAngleSlenderness = Math.Max(KLz, KLy);
			// Formula predicated on slenderness ratio of a single angle member.
			double kl_r2 = shape.IsAngle ? maxAngleSlenderness / shape.Shape.R2 : 0.0;

			var pcr = ADM2015Eqns.Pcr(shape, kl_rz, kl_ry, kl_r2, maxAngleSlenderness);

			double phiOrOmega = PhiOrOmega(sp);
			return new CheckUnity(Fx, phiOrOmega, pcr);
		}

		/// <summary>
		/// Angles go through the single-angle strength alone. Other shapes take the worst of yield,
		/// rupture, local buckling and lateral-torsional buckling. The sign of Mz selects the
		/// positive or negative moment case.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CheckUnity CheckStrongBending(AluminumShape shape, AluminumParameters sp, double Mz, double Lb, double Cb)
		{
			return shape.IsAngle
				? CheckSingleAngleBending(shape, sp, Mz, false, Mz > 0.0, Lb, Cb)
				: CheckUnityComparer.Worst(
                    CheckBendingYield(shape, sp, Mz, false, Mz > 0.0),
                    CheckBendingRupture(shape, sp, Mz, false),
                    CheckLocalBuckling(shape, sp, Mz, false, Mz > 0.0),
                    CheckLateralTorsionalBuckling(shape, sp, Mz, Mz > 0, Lb, Cb)
                );
		}

		/// <summary>
		/// Weak-axis bending has no lateral-torsional buckling check. For angles it passes Cb as
		/// 1.0 because no gradient factor is supplied for this axis.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CheckUnity CheckWeakBending(AluminumShape shape, AluminumParameters sp, double My, double Lb)
		{
			return shape.IsAngle
				? CheckSingleAngleBending(shape, sp, My, true, My > 0.0, Lb, 1.0)
				: CheckUnityComparer.Worst(
                    CheckBendingYield(shape, sp, My, true, My > 0.0),
                    CheckBendingRupture(shape, sp, My, true),
                    CheckLocalBuckling(shape, sp, My, true, My > 0.0)
                );
		}

		/// <summary>
		/// The isWeak and isPositive flags pick which section modulus or moment case
		/// ADM2015Eqns.MnYield uses.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckBendingYield(AluminumShape shape, AluminumParameters sp, double M, bool isWeak, bool isPositive)
		{
			return new CheckUnity(
				M,
				PhiOrOmega(sp),
				ADM2015Eqns.MnYield(shape, isWeak, isPositive)
			).Map(u => isAsd
				? u.WithDetail("mAsdYield", mAsdYield(sp), ETUnit.UNITLESS_UNIT)
				: u.WithDetail("PhiOrOmega", PhiOrOmega(sp), ETUnit.UNITLESS_UNIT));
		}

		/// <summary>
		/// Rupture uses the rupture factor and needs no moment sign.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckBendingRupture(AluminumShape shape, AluminumParameters sp, double M, bool isWeak)
		{
			return new CheckUnity(
				M,
				PhiOrOmegaRupture(sp),
				ADM2015Eqns.MnRupture(shape, isWeak)
			).Map(u => isAsd
				? u.WithDetail("mAsdYield", mAsdRupture(sp), ETUnit.UNITLESS_UNIT)
				: u.WithDetail("PhiOrOmega", PhiOrOmegaRupture(sp), ETUnit.UNITLESS_UNIT));
		}

		/// <summary>
		/// Circles and rectangles get null here instead of a local buckling result.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckLocalBuckling(AluminumShape shape, AluminumParameters sp, double M, bool isWeak, bool isPositive)
		{
			if (shape.IsCircle || shape.IsRectangle)
			{
				return null;
			}
			else
			{
				return new CheckUnity(
					M,
					PhiOrOmega(sp),
					ADM2015Eqns.MnLB(shape, isWeak, isPositive)
				).Map(u => isAsd
					? u.WithDetail("mAsdYield", mAsdYield(sp), ETUnit.UNITLESS_UNIT)
					: u.WithDetail("PhiOrOmega", PhiOrOmega(sp), ETUnit.UNITLESS_UNIT));
			}
		}

		/// <summary>
		/// Returns null when the unbraced length is zero or the two principal moments of inertia
		/// are equal, so no lateral-torsional buckling result is produced in those cases.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckLateralTorsionalBuckling(AluminumShape shape, AluminumParameters sp, double M, bool isPositive, double Lb, double Cb)
		{
			if (DoubleUtility.IsZero(Lb) || DoubleUtility.Equals(shape.I1, shape.I2))
			{
				return null;
			}

			return new CheckUnity(
				M,
				PhiOrOmega(sp),
				ADM2015Eqns.MnLTB(shape, isPositive, Lb, Cb)
			)
			.Map(u => isAsd
				? u.WithDetail("mAsdYield", mAsdYield(sp), ETUnit.UNITLESS_UNIT)
				: u.WithDetail("PhiOrOmega", PhiOrOmega(sp), ETUnit.UNITLESS_UNIT));
		}

		/// <summary>
		/// Angles take a single combined nominal moment from MnSingleAngle, which includes the
		/// unbraced length and Cb, in place of the separate checks used for other shapes.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckSingleAngleBending(AluminumShape shape, AluminumParameters sp, double M, bool isWeak, bool isPositive, double Lb, double Cb)
		{
			return new CheckUnity(
				M,
				PhiOrOmega(sp),
				ADM2015Eqns.MnSingleAngle(shape, isWeak, isPositive, Lb, Cb)
			).Map(u => isAsd
				? u.WithDetail("mAsdYield", mAsdYield(sp), ETUnit.UNITLESS_UNIT)
				: u.WithDetail("PhiOrOmega", PhiOrOmega(sp), ETUnit.UNITLESS_UNIT));
		}

		/// <summary>
		/// Gives the moment gradient factor 12.5·Mmax / (2.5·Mmax + 3·MA + 4·MB + 3·MC) on absolute
		/// values, capped at 3.0. It returns 1.0 for equal Iy and Iz, tees, angles, zees,
		/// rectangles and zero Mmax.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static double CalculateCb(AluminumShape shape, double Mmax, double MA, double MB, double MC)
		{
			if (DoubleUtility.Equals(shape.Iy, shape.Iz)) { return 1.0; }

			if (shape.IsTee) { return 1.0; }

			if (shape.IsAngle || shape.IsZee) { return 1.0; }

			if (shape.Type == AluminumShape.ShapeType.Rectangle) { return 1.0; }

			double Cb;

			// For singly symmetric shapes, the formula is used only when the compression flange's
			// share of Iy lies strictly between 0.1 and 0.9.
			if (shape.IsSinglySymmetric)
			{
				double _Iratio = CompressionFlangeIy(shape) / shape.Iy;

				if (_Iratio <= 0.1 || _Iratio >= 0.9)
				{
					return 1.0;
				}
			}

			if (DoubleUtility.IsZero(Mmax))
			{
				return 1.0;
			}

			// Example: Mmax = 100, MA = 50, MB = 100, MC = 50 gives 1250 / (250 + 150 + 400 +
			// 150), about 1.316. Equal moments everywhere give exactly 1.0.
			var Numerator = 12.5 * Math.Abs(Mmax);
			var Denominator = 2.5 * Math.Abs(Mmax) + 3.0 * Math.Abs(MA) + 4.0 * Math.Abs(MB) + 3.0 * Math.Abs(MC);

			Cb = Math.Min(Numerator / Denominator, 3.0);

			// A factor this small can only come from quarter-point moments far above Mmax. It
			// falls back to 1.0.
			if (Cb <= 0.001) { return 1.0; }

			return Cb;
		}

		/// <summary>
		/// Gives the compression flange's moment of inertia about the y axis for channel-type
		/// shapes, used only in CalculateCb's singly symmetric ratio.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static double CompressionFlangeIy(AluminumShape shape)
		{
			if (shape.IsTaperedChannel)
			{
				double tipThickness = ShapeProperties.Tfmin(shape);
				double rootThickness = ShapeProperties.Tfmin(shape);
				double width = shape.Width;
				// Distance from the flange tip to the centroid of a trapezoid of the given width
				// and end thicknesses.
				double centroid = width * (2 * tipThickness + rootThickness) / (3 * (tipThickness + rootThickness));

				// Trapezoid moment of inertia about its own centroid, plus a parallel-axis term
				// using half the flange area and the offset between the flange centroid and
				// shape.x.
				return Math.Pow(width, 3)
					* (tipThickness * tipThickness + 4 * tipThickness * rootThickness + rootThickness * rootThickness)
					/ (36 * (tipThickness + rootThickness))
					+ ShapeProperties.Aflange(shape) / 2 * (width - centroid - shape.x) * (width - centroid - shape.x);
			}

			if (shape.IsChannel)
			{
				double tf = shape.Tf;
				double width = shape.Width;
				// A rectangular flange, tf·w³/12, plus the same parallel-axis shift measured from
				// mid-width.
				return tf * Math.Pow(width, 3) / 12 + ShapeProperties.Aflange(shape) / 2 * (width / 2 - shape.x) * (width / 2 - shape.x);
			}

			// Other shapes flag a failed condition and return 0.0. In CalculateCb that ratio is at
			// most 0.1, so Cb comes out as 1.0.
			Debugging.CheckCondition(false);
			return 0.0;
		}

		/// <summary>
		/// isWeak picks the shear direction. shearLength goes only to the yield strength.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CheckUnity CheckShear(AluminumShape shape, AluminumParameters sp, double V, bool isWeak, double shearLength)
		{
			return CheckUnityComparer.Worst(
					CheckShearRupture(shape, sp, V, isWeak),
					CheckShearYield(shape, sp, V, isWeak, shearLength)
				);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckShearRupture(AluminumShape shape, AluminumParameters sp, double V, bool isWeak)
		{
			return new CheckUnity(
				V,
				PhiOrOmegaRupture(sp),
				ADM2015Eqns.VnRupture(shape, isWeak)
			).Map(u => isAsd
				? u.WithDetail("mAsdYield", mAsdRupture(sp), ETUnit.UNITLESS_UNIT)
				: u.WithDetail("PhiOrOmega", PhiOrOmegaRupture(sp), ETUnit.UNITLESS_UNIT));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckShearYield(AluminumShape shape, AluminumParameters sp, double V, bool isWeak, double shearLength)
		{
			return new CheckUnity(
				V,
				PhiOrOmega(sp),
				ADM2015Eqns.VnYield(shape, isWeak, shearLength)
			).Map(u => isAsd
				? u.WithDetail("mAsdYield", mAsdYield(sp), ETUnit.UNITLESS_UNIT)
				: u.WithDetail("PhiOrOmega", PhiOrOmega(sp), ETUnit.UNITLESS_UNIT));
		}

		/// <summary>
		/// Torsionally open sections and rectangles still get a result, but with the
		/// torsionCheckOpenSection warning attached.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CheckUnity CheckTorsion(AluminumShape shape, AluminumParameters sp, double T, double torsionLength)
		{
			return CheckUnityComparer.Worst(
					CheckTorsionRupture(shape, sp, T),
					CheckTorsionYield(shape, sp, T, torsionLength)
				)
				.MapIf(shape.IsTorsionallyOpen || shape.IsRectangle, u => u.WithWarning("torsionCheckOpenSection"));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckTorsionRupture(AluminumShape shape, AluminumParameters sp, double T)
		{
			return new CheckUnity(
				T,
				PhiOrOmegaRupture(sp),
				ADM2015Eqns.TnRupture(shape)
			).Map(u => isAsd
				? u.WithDetail("mAsdYield", mAsdRupture(sp), ETUnit.UNITLESS_UNIT)
				: u.WithDetail("PhiOrOmega", PhiOrOmegaRupture(sp), ETUnit.UNITLESS_UNIT));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckTorsionYield(AluminumShape shape, AluminumParameters sp, double T, double torsionLength)
		{
			return new CheckUnity(
				T,
				PhiOrOmega(sp),
				ADM2015Eqns.TnYield(shape, torsionLength)
			).Map(u => isAsd
				? u.WithDetail("mAsdYield", mAsdYield(sp), ETUnit.UNITLESS_UNIT)
				: u.WithDetail("PhiOrOmega", PhiOrOmega(sp), ETUnit.UNITLESS_UNIT));
		}

		/// <summary>
		/// An axial force of zero or more is checked as tension, a negative one as compression. The
		/// three ratios are added linearly and labelled checkCombinedSpec for both ASD and LRFD.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CheckUnity CheckCombined(AluminumShape shape, AluminumParameters sp, BracingLengths lengths,
			double Cbz, double Fx, double Mz, double My)
		{
			CheckUnity Fba = CheckStrongBending(shape, sp, Mz, lengths.Lbz, Cbz);
			CheckUnity Fby = CheckWeakBending(shape, sp, My, lengths.Ly);

			CheckUnity Fat;

			if (Fx >= 0.0)
			{
				Fat = CheckTension(shape, sp, Fx);  // Tension member
			}
			else
			{
				Fat = CheckCompression(shape, sp, Fx, lengths.KLz, lengths.KLy);  // Compression member
			}

			return new CheckUnity(
				(double)Fat + (double)Fba + (double)Fby,
				"checkCombinedSpec")
				.WithDetail("FaFatio", (double)Fat, ETUnit.UNITLESS_UNIT)
				.WithDetail("FbaFlex", (double)Fba, ETUnit.UNITLESS_UNIT)
				.WithDetail("FbyWeakbending", (double)Fby, ETUnit.UNITLESS_UNIT);
		}

		/// <summary>
		/// Pipes and circular shapes use the resultant-based round interaction. All other shapes
		/// use the per-axis general one.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CheckUnity CheckElementsCombined(AluminumShape shape, AluminumParameters sp, BracingLengths lengths,
			double Cbz, double Fx, double Mz, double My, double Vy, double Vz, double T)
		{
			if (!shape.IsPipe && !shape.IsCircle)
			{
				return CheckElementsCombinedGeneral(shape, sp, lengths, Cbz, Fx, Mz, My, Vy, Vz, T);
			}
			return CheckElementsCombinedRound(shape, sp, lengths, Cbz, Fx, Mz, My, Vy, Vz, T);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckElementsCombinedGeneral(AluminumShape shape, AluminumParameters sp, BracingLengths lengths,
			double Cbz, double Fx, double Mz, double My, double Vy, double Vz, double T)
		{
			// Tensile forces are clamped to zero, so only compression feeds this interaction.
			var _CheckUnity = CheckCompression(shape, sp, Math.Min(Fx, 0.0), lengths.KLz, lengths.KLy);
			var _CheckUnity1 = CheckStrongBending(shape, sp, Mz, lengths.Lbz, Cbz);
			var _CheckUnity2 = CheckWeakBending(shape, sp, My, lengths.Ly);
			var _CheckUnity3 = CheckShear(shape, sp, Vy, false, lengths.MemberLength);
			var _CheckUnity4 = CheckShear(shape, sp, Vz, true, lengths.MemberLength);
			var _CheckUnity5 = CheckTorsion(shape, sp, T, lengths.MemberLength);

			double _Shear;
			// Rectangular tubes square only the shear direction that Worst picks. Other shapes add
			// the squares of both shear ratios.
			if (shape.IsRectangularTube)
			{
				_Shear = Math.Pow((double)CheckUnityComparer.Worst(_CheckUnity3, _CheckUnity4), 2);
			}
			else
			{
				_Shear = Math.Pow((double)_CheckUnity3, 2) + Math.Pow((double)_CheckUnity4, 2);
			}

			double _Strong = Math.Pow((double)_CheckUnity1, 2);
			double _Weak = Math.Pow((double)_CheckUnity2, 2);
			double _Torsion = Math.Pow((double)_CheckUnity5, 2);

			// The axial ratio enters linearly and the others squared. For example, 0.3 axial, 0.5
			// strong, 0.2 weak, shears 0.3 and 0.4, and torsion 0.1 give 0.3 + 0.25 + 0.04 + 0.09
			// + 0.16 + 0.01 = 0.85.
			double _Ratio = (double)_CheckUnity + _Strong + _Weak + _Shear + _Torsion;

			// Takes the Warning of the first entry in the array, which is the compression check,
			// and attaches it to the combined result.
			string FirstOrDefaultCheckWarning = MoreLinq.Enumerate(
				new CheckUnity[] { _CheckUnity, _CheckUnity1, _CheckUnity2, _CheckUnity3, _CheckUnity4, _CheckUnity5 })
				.Select(u => u.Warning)
				.FirstOrDefault();

			// The label depends on the design method: checkCombinedAISC for ASD and
			// checkCombinedSpec for LRFD.
			return new CheckUnity(
				_Ratio,
				isAsd
				? "checkCombinedAISC"
				: "checkCombinedSpec")
				.WithDetail("FaFatio", (double)_CheckUnity, ETUnit.UNITLESS_UNIT)
				.WithDetail("FbaFlex", _Strong, ETUnit.UNITLESS_UNIT)
				.WithDetail("FbyWeakbending", _Weak, ETUnit.UNITLESS_UNIT)
				.WithDetail("FvShear", _Shear, ETUnit.UNITLESS_UNIT)
				.WithDetail("FtTorsion", _Torsion, ETUnit.UNITLESS_UNIT)
				.WithWarning(FirstOrDefaultCheckWarning);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private CheckUnity CheckElementsCombinedRound(AluminumShape shape, AluminumParameters sp, BracingLengths lengths,
			double Cbz, double Fx, double Mz, double My, double Vy, double Vz, double T)
		{
			// Round sections use the vector resultant of the two components. For example, My = 3
			// and Mz = 4 give a moment of 5, checked as strong-axis bending.
			double _M = Math.Sqrt(My * My + Mz * Mz);
			double _V = Math.Sqrt(Vy * Vy + Vz * Vz);

			var _CheckUnity = CheckCompression(shape, sp, Math.Min(Fx, 0.0), lengths.KLz, lengths.KLy);
			var _CheckUnity2 = CheckStrongBending(shape, sp, _M, lengths.Lbz, Cbz);
			var _CheckUnity4 = CheckShear(shape, sp, _V, false, lengths.MemberLength);
			var _CheckUnity3 = CheckTorsion(shape, sp, T, lengths.MemberLength);

			double _Fv = Math.Pow((double)_CheckUnity4, 2);
			double _Ft = Math.Pow((double)_CheckUnity3, 2);

			// Here the bending ratio enters linearly, while shear and torsion are squared.
			var unity = (double)_CheckUnity + (double)_CheckUnity2 + _Fv + _Ft;

			// As in the general case, the warning comes from the first array entry, the
			// compression check.
			var FirstOrDefaultCheckWarning = MoreLinq.Enumerate(
				new CheckUnity[] { _CheckUnity, _CheckUnity2, _CheckUnity4, _CheckUnity3 })
				.Select(u => u.Warning)
				.FirstOrDefault();

			return new CheckUnity(unity,
				isAsd
				? "checkCombinedAISC"
				: "checkCombinedSpec")
				.WithDetail("FaFatio", (double)_CheckUnity, ETUnit.UNITLESS_UNIT)
				.WithDetail("FbaFlex", (double)_CheckUnity2, ETUnit.UNITLESS_UNIT)
				.WithDetail("FvShear", _Fv, ETUnit.UNITLESS_UNIT)
				.WithDetail("FtTorsion", _Ft, ETUnit.UNITLESS_UNIT)
				.WithWarning(FirstOrDefaultCheckWarning);
		}
    }

#pragma warning restore 162
}
