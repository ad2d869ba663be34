/*
 * Produces steel member design checks as CheckUnity results through one shared LRFD instance of
 * ISteelSpec. Each public check gets a SpecCapacity from the nested static Calculations class and
 * pairs it with the demand and a resistance factor of 0.9. Angles, double angles, tees with IxGeo
 * below IyGeo, and all torsion checks are passed on to AISC2010Spec.LRFD instead. Calculations
 * first classifies flange and web elements as compact, noncompact or slender from
 * width-to-thickness limits. It then finds compressive resistance from flexural, torsional and
 * local buckling, and bending resistance from section and lateral-torsional capacities. Combined
 * checks run the axial check and both bending checks first, then merge their unity values; no
 * state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Engineering;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Model;
using IXRARIX.Design.Results;
using System.Collections.Immutable;

namespace IXRARIX.Design.Members.Steel
{
	/// <summary>
	/// Implements ISteelSpec, so callers can swap it for other specifications such as AISC2010Spec,
	/// which several methods here call directly.
	/// </summary>
	public class CISC2014Spec : ISteelSpec
	{
		/// <summary>
		/// The only instance, because the constructor is private; every caller shares this object,
		/// which holds no fields.
		/// </summary>
		public static readonly CISC2014Spec LRFD = new CISC2014Spec();

		private CISC2014Spec()
		{

		}

		/// <summary>
		/// Capacity is shear area times shear stress from Calculations.ShearCapacity; isWeak picks
		/// which plate (flanges or web) supplies the area and the slenderness ratio.
		/// </summary>
		public CheckUnity CheckShear(SteelShape shape, double shearForce, bool isWeak)
		{
			SpecCapacity capacity = Calculations.ShearCapacity(shape, isWeak);
			return new CheckUnity(shearForce, 0.9, capacity);
		}

		/// <summary>
		/// The direction flag is passed on as isWeak, so true selects the weak-axis shear area and
		/// ratio in ShearArea and ShearStress.
		/// </summary>
		public CheckUnity CheckShearAngle(SteelShape angle, double shearForce, bool isGeoYDirection)
		{
			return this.CheckShear(angle, shearForce, isGeoYDirection);
		}

		public CheckUnity CheckTension(SteelShape shape, double tensionForce)
		{
			// The 0.9 factor is already in P, so this CheckUnity gets a finished capacity instead
			// of a separate phi; for example, Fy 50 and Area 10 give P = 450.
			double P = 0.9 * shape.Fy * shape.Area;
			return new CheckUnity(tensionForce, P, ETUnit.FORCE_UNIT, "CL 13.2.1(a): 0.9 * Fy * Ag");
		}

		public CheckUnity CheckCompression(SteelShape shape, double compression, double KLz, double KLy, double KLtor, bool checkContrainedFTB)
		{
			// The controlling capacity is the lowest governing result of flexural, torsional and
			// local buckling, and the 0.9 factor is applied through CheckUnity.
			SpecCapacity capacity = Calculations.CompressiveCapacity(shape, KLz, KLy, KLtor);
			return new CheckUnity(compression, 0.9, capacity);
		}

		public CheckUnity CheckStrongBending(SteelShape shape, double Mz, double Fx, double Lb, double Cb)
		{
			// Angles and double angles return early through the AISC path, so this factor and the
			// Calculations path apply only to the remaining shape types.
			double phi = 0.9;
			if (shape.IsAngle || shape.IsDoubleAngle)
				return AISC2010Spec.LRFD.CheckStrongBending(shape, Mz, Fx, Lb, Cb);
			// A tee whose geometric x moment of inertia is the smaller one is bent about its weak
			// geometric axis here, so it also goes to the AISC rules.
			if (shape.IsTee && shape.IxGeo < shape.IyGeo)
				return AISC2010Spec.LRFD.CheckStrongBending(shape, Mz, Fx, Lb, Cb);
			SpecCapacity capacity = Calculations.StrongBendingCapacity(shape, Mz, Fx, Lb, Cb);
			// A NaN capacity is flagged for debugging but not blocked; the CheckUnity is still
			// built from it.
			Debugging.AssertObject(capacity, "SpecCapacity 'capacity' is NaN!");
			return new CheckUnity(Mz, phi, capacity);
		}

		public CheckUnity CheckWeakBending(SteelShape shape, double My, double Fx, double Lb)
		{
			// Weak-axis bending has no Cb argument; Calculations.WeakBendingCapacity fixes Cb at
			// 1.0 and never adds a lateral-torsional capacity.
			double phi = 0.9;
			if (shape.IsAngle || shape.IsDoubleAngle)
				return AISC2010Spec.LRFD.CheckWeakBending(shape, My, Fx, Lb);
			if (shape.IsTee && shape.IxGeo < shape.IyGeo)
				return AISC2010Spec.LRFD.CheckWeakBending(shape, My, Fx, Lb);
			SpecCapacity capacity = Calculations.WeakBendingCapacity(shape, My, Fx, Lb);
			Debugging.AssertObject(capacity, "SpecCapacity 'capacity' is NaN!");
			return new CheckUnity(My, phi, capacity);
		}

		/// <summary>
		/// Pipes and shapes that are neither doubly nor singly symmetric keep Cb = 1.0, as does a
		/// case where all four moments are zero (d2 = 0).
		/// </summary>
		public double CalculateCb(SteelShape shape, double Mmax, double MA, double MB, double MC, bool ignored)
		{
			double Cb = 1.0;
			if (shape.IsPipe)
				return Cb;
			if (!shape.IsDoublySymmetric && !shape.IsOnlySinglySymmetric)
				return Cb;
			// Cb = 4|Mmax| / sqrt(Mmax² + 4MA² + 7MB² + 4MC²). Example: a uniform moment M
			// everywhere gives sqrt(16M²) = 4|M|, so Cb = 1.0.
			double d2 = Math.Sqrt(Mmax * Mmax + 4.0 * MA * MA + 7.0 * MB * MB + 4.0 * MC * MC);
			if (d2 > 0.0)
			{
				Cb = 4.0 * Math.Abs(Mmax) / d2;
				// The result is passed by reference with the bounds 1.0 and 2.5, so a steep moment
				// gradient cannot return more than 2.5.
				DoubleUtility.CorrectForRangeAlways(ref Cb, 1.0, 2.5);
			}
			return Cb;
		}

		public CheckUnity CheckCombined(SteelShape shape, double Fx, double Mz, double My, BracingLengths bracing, double Cbz, bool checkContrainedFTB)
		{
			// A zero axial force counts as tension, so a pure-bending member is checked with
			// CombinedTension.
			bool isCompression = Fx < 0.0;
			// Compression arrives as a negative Fx and is passed on with its sign, which
			// ClassifyWeb later uses to find the compressive ratio.
			CheckUnity checkAxial = ((!(Fx < 0.0)) ? this.CheckTension(shape, Fx) : this.CheckCompression(shape, Fx, bracing.KLz, bracing.KLy, bracing.KLtor, checkContrainedFTB));
			CheckUnity checkBendingStrong = this.CheckStrongBending(shape, Mz, Fx, bracing.Lbz, Cbz);
			// The weak-axis check gets bracing.Ly as its unbraced length; the strong-axis check
			// uses bracing.Lbz together with the given Cbz.
			CheckUnity checkBendingWeak = this.CheckWeakBending(shape, My, Fx, bracing.Ly);
			// Both combinations take the three finished checks, so their demands and capacities
			// must already be computed before this call.
			return (!isCompression) ? Calculations.CombinedTension(shape, checkAxial, checkBendingStrong, checkBendingWeak) : Calculations.CombinedCompression(shape, checkAxial, checkBendingStrong, checkBendingWeak);
		}

		public CheckUnity CheckCombinedTorsion(SteelShape shape, double unityP, double unityMz, double unityMy, double unityVz, double unityVy, double Tx, double? phi1, double? phi2, double? phi3, double L)
		{
			// All torsion checks reuse the AISC 2010 implementation unchanged, including the
			// optional phi values and the length.
			return AISC2010Spec.LRFD.CheckCombinedTorsion(shape, unityP, unityMz, unityMy, unityVz, unityVy, Tx, phi1, phi2, phi3, L);
		}

		public CheckUnity CheckTorsionShear(SteelShape shape, double Tx, double? phi1, double? phi3, double L)
		{
			return AISC2010Spec.LRFD.CheckTorsionShear(shape, Tx, phi1, phi3, L);
		}

		public CheckUnity CheckTorsionNormal(SteelShape shape, double phi2)
		{
			return AISC2010Spec.LRFD.CheckTorsionNormal(shape, phi2);
		}

		public CompositeGeometry CalculateCompsiteGeometry(CompositeBeamParameters cb)
		{
			return null;
		}

		public CheckUnity CheckCompositeBending(SteelShape shape, CompositeBeamParameters cb, double Mz, double Lb, double L)
		{
			return new CheckUnity(Mz, ETUnit.MOMENT_UNIT, "CL I3:2a", "Strong Axis Bending - wet");
		}

		public CompositeDetails CalculateCompositeBendingDetails(SteelShape shape, CompositeBeamParameters cb, double L, double Mz, double phiMn)
		{
			return null;
		}

		public double CalculateCompositeI(SteelShape shape, CompositeBeamParameters cb, double span)
		{
			return shape.Iz;
		}

		public CheckUnity CheckCompositeWetBending(SteelShape shape, CompositeBeamParameters cb, double span)
		{
			return new CheckUnity(2.0, ETUnit.MOMENT_UNIT, "CL I3:2a", "Strong Axis Bending - wet");
		}

		public bool NeedsSeismicCheck(SteelParameters sp)
		{
			return false;
		}

		public CheckUnity CheckSeismicCompact(SteelShape shape, SteelParameters sp, bool hasFlexure, double Pu, IXRARIX.Core.Engineering.Framing framing)
		{
			return null;
		}

		// internal static implementation helpers
		private static class Calculations
		{
			/// <summary>
			/// Selects the constants shared by LimitValue and ElasticLocalStress, so both functions
			/// must be kept in step for a given element kind.
			/// </summary>
			private enum LimitFormula
			{
				Flange,
				Web,
				Leg,
				Stem,
				Pipe
			}

			/// <summary>
			/// Element kinds used only for classification in ClassifyElement; each one maps to its
			/// own pair of compact and noncompact limits.
			/// </summary>
			private enum ElementType
			{
				Flange,
				Outstand,
				TubeWall,
				WebInFlexure,
				WebWithAxial,
				Circular
			}

			/// <summary>
			/// The declared order matters: Governing picks the higher underlying value, so Slender
			/// outranks Noncompact, which outranks Compact.
			/// </summary>
			private enum SectionClass
			{
				Compact,
				Noncompact,
				Slender
			}

			/// <summary>
			/// Reports whether any plate is over its local-buckling limit. LocalBucklingCapacity
			/// uses this to decide whether a reduced-stress compression capacity is needed at all.
			/// </summary>
			private static bool HasSlenderElement(SteelShape shape)
			{
				switch (shape.Type)
				{
					case SteelShape.ShapeType.Tee:
						if (shape.b_t > SlendernessLimit(shape, true))
							return true;
						return shape.h_tw > SlendernessLimit(shape, false);
					case SteelShape.ShapeType.Pipe:
						// Pipes compare Depth / Tf with the pipe limit 23000 / Fy, not b_t.
						return shape.Depth / shape.Tf > SlendernessLimit(shape, false);
					case SteelShape.ShapeType.RectangularTube:
						if (shape.b_t > SlendernessLimit(shape, false))
							return true;
						return shape.h_tw > SlendernessLimit(shape, false);
					case SteelShape.ShapeType.Channel:
					case SteelShape.ShapeType.IShape:
						if (shape.b_t > SlendernessLimit(shape, true))
							return true;
						return shape.h_tw > SlendernessLimit(shape, false);
					case SteelShape.ShapeType.Angle:
					case SteelShape.ShapeType.DoubleAngle:
						if (shape.b_t > SlendernessLimit(shape, false))
							return true;
						return shape.h_tw > SlendernessLimit(shape, false);
					case SteelShape.ShapeType.Rectangle:
					case SteelShape.ShapeType.Circle:
						// Solid rectangles and circles have no thin plates, so they never count as
						// slender.
						return false;
					default:
						throw new NotImplementedException("Unknown category in CalcL2()");
				}
			}

			/// <summary>
			/// Fy is multiplied by 6.896551724137931 before the limits are formed;
			/// ElasticLocalStress multiplies by 0.145, the reciprocal, to undo that scaling.
			/// </summary>
			private static double SlendernessLimit(SteelShape shape, bool isFlange)
			{
				double Fy = shape.Fy * 6.896551724137931;
				switch (shape.Type)
				{
					case SteelShape.ShapeType.Angle:
					case SteelShape.ShapeType.DoubleAngle:
						return LimitValue(LimitFormula.Leg, Fy);
					case SteelShape.ShapeType.Tee:
						if (isFlange)
							return LimitValue(LimitFormula.Flange, Fy);
						return LimitValue(LimitFormula.Stem, Fy);
					case SteelShape.ShapeType.Channel:
					case SteelShape.ShapeType.IShape:
						if (isFlange)
							return LimitValue(LimitFormula.Flange, Fy);
						return LimitValue(LimitFormula.Web, Fy);
					case SteelShape.ShapeType.Pipe:
						return LimitValue(LimitFormula.Pipe, Fy);
					case SteelShape.ShapeType.RectangularTube:
						return LimitValue(LimitFormula.Web, Fy);
					case SteelShape.ShapeType.Rectangle:
					case SteelShape.ShapeType.Circle:
						// A limit of 1E+30 means any real ratio passes for solid sections.
						return 1E+30;
					default:
						throw new NotImplementedException("Unknown category in CalcL2()");
				}
			}

			/// <summary>
			/// Example: shape.Fy 50 scales to 344.83, whose square root is 18.57, so the Flange
			/// limit is 10.77, Web 36.07, Leg 13.46 and Stem 18.31; Pipe is 23000 / 344.83 = 66.7,
			/// with no square root.
			/// </summary>
			private static double LimitValue(LimitFormula formula, double Fy)
			{
				switch (formula)
				{
					case LimitFormula.Flange:
						return 200.0 / Math.Sqrt(Fy);
					case LimitFormula.Web:
						return 670.0 / Math.Sqrt(Fy);
					case LimitFormula.Leg:
						return 250.0 / Math.Sqrt(Fy);
					case LimitFormula.Stem:
						return 340.0 / Math.Sqrt(Fy);
					case LimitFormula.Pipe:
						return 23000.0 / Fy;
					default:
						throw new NotImplementedException("Invalid limit index in CalcL2()");
				}
			}

			/// <summary>
			/// Gives the elastic buckling stress of the flange or the web at its actual ratio;
			/// LocalBucklingCapacity takes the lowest of these and Fy as an effective yield stress.
			/// </summary>
			private static double LocalBucklingStress(SteelShape shape, bool isFlange)
			{
				switch (shape.Type)
				{
					case SteelShape.ShapeType.Channel:
					case SteelShape.ShapeType.IShape:
						if (isFlange)
							return ElasticLocalStress(LimitFormula.Flange, shape.b_t);
						return ElasticLocalStress(LimitFormula.Web, shape.h_tw);
					case SteelShape.ShapeType.Angle:
					case SteelShape.ShapeType.DoubleAngle:
						if (isFlange)
							return ElasticLocalStress(LimitFormula.Leg, shape.b_t);
						return ElasticLocalStress(LimitFormula.Leg, shape.h_tw);
					case SteelShape.ShapeType.Tee:
						if (isFlange)
							return ElasticLocalStress(LimitFormula.Flange, shape.b_t);
						return ElasticLocalStress(LimitFormula.Stem, shape.h_tw);
					case SteelShape.ShapeType.Pipe:
						// The pipe uses b_t here, not the Depth / Tf ratio that HasSlenderElement
						// tests.
						return ElasticLocalStress(LimitFormula.Pipe, shape.b_t);
					case SteelShape.ShapeType.RectangularTube:
						if (isFlange)
							return ElasticLocalStress(LimitFormula.Web, shape.b_t);
						return ElasticLocalStress(LimitFormula.Web, shape.h_tw);
					default:
						// Solid shapes fall through to Fy, so they never reduce the effective
						// yield stress.
						return shape.Fy;
				}
			}

			/// <summary>
			/// When the ratio equals the limit, the stress is Fy. Example: ratio 10.77 with the
			/// Flange constant gives (200 / 10.77)² = 344.8, times 0.145 = 50. Larger ratios give
			/// proportionally less.
			/// </summary>
			private static double ElasticLocalStress(LimitFormula formula, double ratio)
			{
				switch (formula)
				{
					case LimitFormula.Flange:
						return Math.Pow(200.0 / ratio, 2.0) * 0.14500000000000002;
					case LimitFormula.Web:
						return Math.Pow(670.0 / ratio, 2.0) * 0.14500000000000002;
					case LimitFormula.Leg:
						return Math.Pow(250.0 / ratio, 2.0) * 0.14500000000000002;
					case LimitFormula.Stem:
						return Math.Pow(340.0 / ratio, 2.0) * 0.14500000000000002;
					case LimitFormula.Pipe:
						return 23000.0 / ratio * 0.14500000000000002;
					default:
						throw new NotImplementedException("Invalid limit index in CalcL2()");
				}
			}

			/// <summary>
			/// Classifies the whole section for one bending axis and moment sign, with the more
			/// slender of flange and web governing.
			/// </summary>
			private static SectionClass Classify(SteelShape shape, double axialForce, bool isWeak, bool isPositive)
			{
				return Governing(ClassifyFlange(shape, isWeak, isPositive), ClassifyWeb(shape, axialForce, isWeak, isPositive));
			}

			private static SectionClass Governing(SectionClass first, SectionClass second)
			{
				// An enum's GetHashCode follows its underlying value, so MaxBy returns the worse
				// of the two classes by the SectionClass order.
				return MoreLinq.MaxBy(new SectionClass[2] { first, second }, (SectionClass c) => c.GetHashCode());
			}

			private static SectionClass ClassifyFlange(SteelShape shape, bool isWeak, bool isPositive)
			{
				double Fy = shape.Fy * 6.896551724137931;
				switch (shape.Type)
				{
					case SteelShape.ShapeType.Channel:
					case SteelShape.ShapeType.IShape:
						{
							ElementType elementType = isWeak ? ElementType.Outstand : ElementType.Flange;
							return ClassifyElement(shape.b_t, elementType, Fy);
						}
					case SteelShape.ShapeType.Angle:
					case SteelShape.ShapeType.DoubleAngle:
						// Angle legs are judged by whichever of b_t or h_tw is larger.
						return ClassifyElement(Math.Max(shape.b_t, shape.h_tw), ElementType.Flange, Fy);
					case SteelShape.ShapeType.Tee:
						// Precedence makes this (IxGeo > IyGeo) == isWeak. When it holds, the
						// flange is classified as an outstand; otherwise a positive moment makes
						// the flange Compact and a negative one uses the Flange limits.
						if (shape.IxGeo > shape.IyGeo == isWeak)
							return ClassifyElement(shape.b_t, ElementType.Outstand, Fy);
						if (isPositive)
							return SectionClass.Compact;
						return ClassifyElement(shape.b_t, ElementType.Flange, Fy);
					case SteelShape.ShapeType.Pipe:
						return ClassifyElement(shape.b_t, ElementType.Circular, Fy);
					case SteelShape.ShapeType.RectangularTube:
						return ClassifyElement(shape.b_t, ElementType.TubeWall, Fy);
					case SteelShape.ShapeType.Rectangle:
					case SteelShape.ShapeType.Circle:
						return SectionClass.Compact;
					default:
						throw new IXRARIXException("How did you get here?");
				}
			}

			private static SectionClass ClassifyWeb(SteelShape shape, double axialForce, bool isWeak, bool isPositive)
			{
				// Only compression (negative force) reduces the web limits; a tension force gives
				// an axialRatio of 0.
				double compression = axialForce < 0.0 ? -axialForce : 0.0;
				// axialRatio is the compression over 0.9 × Area × Fy. Example: 225 on an area of
				// 10 with Fy 50 gives 0.5.
				double axialRatio = compression / (0.9 * shape.Area * shape.Fy);
				double Fy = shape.Fy * 6.896551724137931;
				switch (shape.Type)
				{
					case SteelShape.ShapeType.Channel:
					case SteelShape.ShapeType.IShape:
						if (isWeak)
							return ClassifyElement(shape.h_tw, ElementType.WebInFlexure, Fy);
						return ClassifyElement(shape.h_tw, ElementType.WebWithAxial, Fy, axialRatio);
					case SteelShape.ShapeType.Angle:
					case SteelShape.ShapeType.DoubleAngle:
						return ClassifyElement(Math.Max(shape.b_t, shape.h_tw), ElementType.Flange, Fy);
					case SteelShape.ShapeType.Tee:
						// This mirrors the tee flange rule: the stem is graded as an outstand only
						// for the other axis under positive moment, and is Compact otherwise.
						if (shape.IxGeo > shape.IyGeo == isWeak)
							return SectionClass.Compact;
						if (isPositive)
							return ClassifyElement(shape.h_tw, ElementType.Outstand, Fy);
						return SectionClass.Compact;
					case SteelShape.ShapeType.Pipe:
						return ClassifyElement(shape.b_t, ElementType.Circular, Fy);
					case SteelShape.ShapeType.RectangularTube:
						// Tubes use h_tw here and b_t in ClassifyFlange, so both wall pairs are
						// graded with the same TubeWall limits.
						return ClassifyElement(shape.h_tw, ElementType.TubeWall, Fy);
					case SteelShape.ShapeType.Rectangle:
					case SteelShape.ShapeType.Circle:
						return SectionClass.Compact;
					default:
						throw new IXRARIXException("How did you get here?");
				}
			}

			private static SectionClass ClassifyElement(double ratio, ElementType elementType, double Fy, double axialRatio = 0.0)
			{
				double sqrtFy = Math.Sqrt(Fy);
				switch (elementType)
				{
					case ElementType.Flange:
						// Fy here is already scaled, and every limit except Circular divides by
						// its square root.
						return ClassFromLimits(ratio, 170.0 / sqrtFy, 200.0 / sqrtFy);
					case ElementType.Outstand:
						return ClassFromLimits(ratio, 170.0 / sqrtFy, 340.0 / sqrtFy);
					case ElementType.TubeWall:
						return ClassFromLimits(ratio, 525.0 / sqrtFy, 670.0 / sqrtFy);
					case ElementType.WebInFlexure:
					case ElementType.WebWithAxial:
						// Both web types share these limits. Example: at axialRatio 0.5 they
						// become 1181.5 / sqrt(Fy) and 1282.5 / sqrt(Fy), down from 1700 and 1900
						// at zero axial force.
						return ClassFromLimits(ratio, 1700.0 * (1.0 - 0.61 * axialRatio) / sqrtFy, 1900.0 * (1.0 - 0.65 * axialRatio) / sqrtFy);
					case ElementType.Circular:
						// Circular limits divide by Fy itself, not by its square root.
						return ClassFromLimits(ratio, 18000.0 / Fy, 66000.0 / Fy);
					default:
						return SectionClass.Slender;
				}
			}

			/// <summary>
			/// A ratio exactly on a limit falls into the better class, because both tests use
			/// &lt;=.
			/// </summary>
			private static SectionClass ClassFromLimits(double ratio, double compactLimit, double noncompactLimit)
			{
				if (ratio <= compactLimit)
				{
					return SectionClass.Compact;
				}
				else if (ratio <= noncompactLimit)
				{
					return SectionClass.Noncompact;
				}
				else
				{
					return SectionClass.Slender;
				}
			}

			public static SpecCapacity CompressiveCapacity(SteelShape shape, double KLz, double KLy, double KLtor)
			{
				// Each mode computes its own capacity. TorsionalBucklingCapacity returns null for
				// shapes that are not torsionally open, and LocalBucklingCapacity returns null
				// when no element is slender.
				SpecCapacity flexural = FlexuralBucklingCapacity(shape, KLz, KLy);
				SpecCapacity torsional = TorsionalBucklingCapacity(shape, KLz, KLy, KLtor);
				SpecCapacity local = LocalBucklingCapacity(shape, KLz, KLy, KLtor);
				// SpecCapacityComparer.Controlling chooses among the three candidates, including
				// any null ones.
				return SpecCapacityComparer.Controlling(new SpecCapacity[] { flexural, torsional, local });
			}

			private static SpecCapacity FlexuralBucklingCapacity(SteelShape shape, double KLz, double KLy)
			{
				double slendernessZ = KLz / shape.Rz;
				double slendernessY = KLy / shape.Ry;
				// The larger slenderness gives the smaller Euler stress. With both lengths zero,
				// Fe becomes +Infinity, lambda becomes 0 and the capacity is Area × Fy.
				double fe = EulerStress(shape.E, slendernessZ, slendernessY);
				double capacity = CompressiveResistance(shape.Fy, fe, shape.Area);
				string text = ((!shape.IsAngle) ? "Doubly Symmetric Am 4.1-4:13th ed" : "L-Shapes AM 4.1-4:13th ed");
				// The Fe detail is attached only when Fe is finite, so infinite-length cases carry
				// just the capacity.
				return FunctionalExtensions.MapIf<SpecCapacity>(new SpecCapacity(capacity, ETUnit.FORCE_UNIT, text), !DoubleUtility.IsNanOrInfinity(fe), sc => sc.WithDetail("Fe", ETUnit.STRESS_UNIT, fe));
			}

			private static SpecCapacity TorsionalBucklingCapacity(SteelShape shape, double KLz, double KLy, double KLtor)
			{
				if (!shape.IsTorsionallyOpen)
					return null;
				double fe = TorsionalBucklingStress(shape, KLz, KLy, KLtor);
				return FunctionalExtensions.MapIf<SpecCapacity>(new SpecCapacity(CompressiveResistance(shape.Fy, fe, shape.Area), ETUnit.FORCE_UNIT, "Except for AM 4.2-2"), !DoubleUtility.IsNanOrInfinity(fe), sc => sc.WithDetail("Fe", ETUnit.STRESS_UNIT, fe));
			}

			private static SpecCapacity LocalBucklingCapacity(SteelShape shape, double KLz, double KLy, double KLtor)
			{
				if (!HasSlenderElement(shape))
					return null;
				double flangeStress = LocalBucklingStress(shape, true);
				double webStress = LocalBucklingStress(shape, false);
				// The effective yield stress is the lowest of the two elastic local stresses and
				// Fy, so a section with no slender plate would still use Fy.
				double effectiveFy = DoubleUtility.Min(new double[] { flangeStress, webStress, shape.Fy });
				double slendernessZ = KLz / shape.Rz;
				double slendernessY = KLy / shape.Ry;
				double flexuralFe = EulerStress(shape.E, slendernessZ, slendernessY);
				double torsionalFe = TorsionalBucklingStress(shape, KLz, KLy, KLtor);
				// The lower of the flexural and torsional Euler stresses governs. A negative code
				// from SolveTorsionalFlexuralStress makes Fy / Fe negative, the square root NaN,
				// and the test below false.
				double fe = Math.Min(flexuralFe, torsionalFe);
				double capacity = CompressiveResistance(effectiveFy, fe, shape.Area);
				// A NaN or non-positive capacity fails this test and falls through to the "N/A"
				// capacity.
				if (capacity > 0.0)
					return FunctionalExtensions.MapIf<SpecCapacity>(new SpecCapacity(capacity, ETUnit.FORCE_UNIT, "3.26.1").WithDetail("Fy,eff", ETUnit.STRESS_UNIT, effectiveFy), !DoubleUtility.IsNanOrInfinity(fe), sc => sc.WithDetail("Fe", ETUnit.STRESS_UNIT, fe));
				return new SpecCapacity("N/A", ETUnit.FORCE_UNIT, "PemFlag3 negative (=-1)");
			}

			private static double CompressiveResistance(double Fy, double Fe, double area)
			{
				double lambda = Math.Sqrt(Fy / Fe);
				// Column curve A·Fy·(1 + λ^2.68)^(-1/1.34), where λ = sqrt(Fy / Fe). Example: λ =
				// 1 gives 2^-0.746 ≈ 0.596, so the capacity is 0.596·A·Fy.
				return area * Fy * Math.Pow(1.0 + Math.Pow(lambda, 2.68), -1.0 / 1.34);
			}

			private static double EulerStress(double E, double slenderness1, double slenderness2)
			{
				// Callers pass 0 for one argument to get the Euler stress about a single axis.
				double num = Math.Max(slenderness1, slenderness2);
				return Math.PI * Math.PI * E / (num * num);
			}

			private static double TorsionalBucklingStress(SteelShape shape, double KLz, double KLy, double KLtor)
			{
				double? cw = shape.Cw;
				if (!cw.HasValue)
					throw new IXRARIXException("Cw have to have a value");
				double slendernessX;
				double slendernessY;
				// Slenderness ratios are mapped to the geometric x and y axes, so Fex and Fey
				// follow IxGeo and IyGeo rather than the z/y naming of the KL inputs.
				SlendernessRatios(shape, KLz, KLy, out slendernessX, out slendernessY);
				double Fex = EulerStress(shape.E, slendernessX, 0.0);
				double Fey = EulerStress(shape.E, 0.0, slendernessY);
				double piSquaredE = Math.PI * Math.PI * shape.E;
				cw = shape.Cw;
				// Fez = (π²·E·Cw / KLtor² + G·J) / (A·ro²). A zero KLtor makes the warping term
				// infinite.
				double Fez = (piSquaredE * cw.Value / Math.Pow(KLtor, 2.0) + shape.G * shape.J) * (1.0 / (shape.Area * Math.Pow(shape.ro, 2.0)));
				List<double> stresses = new List<double> { Fex, Fey, Fez };
				if (shape.IsDoublySymmetric)
					return Enumerable.Min(stresses);
				if (shape.IsOnlySinglySymmetric)
				{
					double H = shape.H;
					// Closed-form singly symmetric torsional-flexural stress, using the shape's H
					// factor together with Fey and Fez; Fex does not enter.
					return (Fey + Fez) / (2.0 * H) * (1.0 - Math.Sqrt(1.0 - 4.0 * Fey * Fez * H / Math.Pow(Fey + Fez, 2.0)));
				}
				if (Enumerable.Any(stresses, (double x) => DoubleUtility.IsNanOrInfinity(x)))
					return double.PositiveInfinity;
				double x0 = shape.PrincipalShearCenter.X;
				double y0 = shape.PrincipalShearCenter.Y;
				return SolveTorsionalFlexuralStress(Fex, Fey, Fez, x0, y0, shape.ro);
			}

			/// <summary>
			/// Finds the lowest root of the cubic in TorsionalFlexuralPolynomial. It scans
			/// whole-number stresses from 1 for the first sign change, then bisects that unit
			/// interval.
			/// </summary>
			private static double SolveTorsionalFlexuralStress(double Fex, double Fey, double Fez, double x0, double y0, double ro)
			{
				// Negative return values are error codes (-1 for a non-positive ro, -2 for a
				// non-positive Euler stress), not stresses.
				if (ro <= 0.0)
					return -1.0;
				// Written as !(Fez > 0.0), so a NaN Fez also returns -2.
				if (Fex <= 0.0 || Fey <= 0.0 || !(Fez > 0.0))
					return -2.0;
				double alphaX = Math.Pow(x0 / ro, 2.0);
				double alphaY = Math.Pow(y0 / ro, 2.0);
				// With all three Euler stresses positive, the polynomial at zero is -Fex·Fey·Fez,
				// which is negative, so the scan looks for the first positive value.
				double valueAtZero = TorsionalFlexuralPolynomial(0.0, Fex, Fey, Fez, alphaX, alphaY);
				double lower = 0.0;
				double upper = 0.0;
				double valueAtLower = 0.0;
				const int maxStress = 100000;
				// The scan stops below 100000. If no sign change is found, lower and upper stay 0,
				// the bisection is skipped and the result is 0.
				for (int stress = 1; stress < maxStress; stress++)
				{
					double value = TorsionalFlexuralPolynomial(stress, Fex, Fey, Fez, alphaX, alphaY);
					if (value * valueAtZero < 0.0)
					{
						lower = stress - 1.0;
						valueAtLower = TorsionalFlexuralPolynomial(lower, Fex, Fey, Fez, alphaX, alphaY);
						upper = stress;
						break;
					}
					// An exact root at a whole number is returned at once, since bisection would
					// need a sign change.
					if (DoubleUtility.IsZero(value))
						return stress;
				}
				const double tolerance = 0.001;
				// Bisection keeps valueAtLower in step with lower, so each step halves the bracket
				// until it is no wider than 0.001.
				while (upper - lower > tolerance)
				{
					double mid = (lower + upper) / 2.0;
					double valueAtMid = TorsionalFlexuralPolynomial(mid, Fex, Fey, Fez, alphaX, alphaY);
					if (valueAtMid * valueAtLower < 0.0)
					{
						upper = mid;
					}
					else
					{
						if (DoubleUtility.IsZero(valueAtMid))
							return mid;
						lower = mid;
						valueAtLower = valueAtMid;
					}
				}
				return (upper + lower) / 2.0;
			}

			/// <summary>
			/// Cubic (Fe−Fex)(Fe−Fey)(Fe−Fez) − Fe²(Fe−Fex)αy − Fe²(Fe−Fey)αx. With the shear
			/// centre at the centroid (αx = αy = 0) its roots are just Fex, Fey and Fez, so the
			/// solver returns the smallest.
			/// </summary>
			private static double TorsionalFlexuralPolynomial(double Fe, double Fex, double Fey, double Fez, double alphaX, double alphaY)
			{
				double num = Fe;
				double num2 = num * num;
				return (num - Fex) * (num - Fey) * (num - Fez) - num2 * (num - Fex) * alphaY - num2 * (num - Fey) * alphaX;
			}

			private static void SlendernessRatios(SteelShape shape, double KLz, double KLy, out double slendernessX, out double slendernessY)
			{
				if (shape.IxGeo >= shape.IyGeo)
				{
					slendernessX = KLz / shape.Rz;
					slendernessY = KLy / shape.Ry;
					return;
				}
				slendernessX = KLy / shape.Ry;
				slendernessY = KLz / shape.Rz;
			}

			public static SpecCapacity StrongBendingCapacity(SteelShape shape, double Mz, double Fx, double Lb, double Cb)
			{
				// A zero or negative moment is treated as negative for classification and
				// lateral-torsional selection.
				return BendingCapacity(shape, Mz > 0.0, Fx, Lb, Cb, false);
			}

			public static SpecCapacity WeakBendingCapacity(SteelShape shape, double My, double Fx, double Lb)
			{
				// Cb is fixed at 1.0 and isWeak is true, so BendingCapacity skips the
				// lateral-torsional check for weak-axis bending.
				return BendingCapacity(shape, My > 0.0, Fx, Lb, 1.0, true);
			}

			private static SpecCapacity BendingCapacity(SteelShape shape, bool isPositive, double Fx, double Lb, double Cb, bool isWeak)
			{
				// The flange and web classes are kept apart because SectionBendingCapacity handles
				// slender flanges and slender webs differently.
				SectionClass flangeClass = ClassifyFlange(shape, isWeak, isPositive);
				SectionClass webClass = ClassifyWeb(shape, Fx, isWeak, isPositive);
				SectionClass sectionClass = Governing(flangeClass, webClass);
				SpecCapacity result = SectionBendingCapacity(shape, flangeClass, webClass, isWeak);
				SpecCapacity other = (!isWeak ? LateralTorsionalCapacity(shape, isPositive, sectionClass, Lb, Cb, isWeak) : null);
				// The section capacity and, for strong-axis bending, the lateral-torsional
				// capacity are compared; other is null for weak-axis bending or when no
				// lateral-torsional mode applies.
				return SpecCapacityComparer.Controlling(result, other);
			}

			private static SpecCapacity SectionBendingCapacity(SteelShape shape, SectionClass flangeClass, SectionClass webClass, bool isWeak)
			{
				SectionClass governing = Governing(flangeClass, webClass);
				switch (governing)
				{
					case SectionClass.Compact:
						// Compact sections reach the plastic moment and noncompact ones the
						// first-yield moment from the minimum elastic modulus.
						return new SpecCapacity(PlasticMoment(shape, isWeak), ETUnit.MOMENT_UNIT, "Yield Moment 5.3.8: eQU.5.1-1");
					case SectionClass.Noncompact:
						return new SpecCapacity(YieldMoment(shape, isWeak), ETUnit.MOMENT_UNIT, "Inelastic LTB of Unbraced Length 5.3.7(i): eQU.5.2-1");
					case SectionClass.Slender:
						// Two slender elements give zero capacity. A slender flange alone uses
						// SlenderSectionMoment, while a slender web with a non-slender flange
						// gives zero.
						if (flangeClass == SectionClass.Slender)
						{
							if (webClass == SectionClass.Slender)
								return new SpecCapacity(0.0, ETUnit.MOMENT_UNIT, "Inelastic and Elastic LTB of Unbraced Length");
							return SlenderSectionMoment(shape, isWeak);
						}
						if (webClass == SectionClass.Slender)
							return new SpecCapacity(0.0, ETUnit.MOMENT_UNIT, "Lateral Torsional Buckling for Slender Shapes 5.3.7(ii): (AM 5.2-10)");
						return SlenderSectionMoment(shape, isWeak);
					default:
						throw new IXRARIXException("Unknown section class");
				}
			}

			private static SpecCapacity LateralTorsionalCapacity(SteelShape shape, bool isPositive, SectionClass sectionClass, double Lb, double Cb, bool isWeak)
			{
				// A zero unbraced length means continuous bracing, so no lateral-torsional
				// candidate is produced and the section capacity alone controls.
				if (DoubleUtility.IsZero(Lb))
				{
					return null;
				}
				double Mp = PlasticMoment(shape, isWeak);
				double My = YieldMoment(shape, isWeak);
				double Mr = ReducedYieldMoment(shape, isWeak);
				// Closed and solid sections are not checked for lateral-torsional buckling here.
				if (shape.IsRectangle || shape.IsRound || shape.IsRectTube || shape.IsPipe)
				{
					return null;
				}
				if (shape.IsDoublySymmetric && sectionClass == SectionClass.Compact)
				{
					// Compact doubly symmetric members are checked against Mp; a noncompact or
					// slender doubly symmetric member, or any channel, goes to GeneralLtb with My.
					return DoublySymmetricLtb(shape, Mp, Lb, Cb);
				}
				if (shape.IsDoublySymmetric || shape.IsChannel)
				{
					return GeneralLtb(shape, sectionClass, isWeak, My, Lb, Cb);
				}
				if (!shape.IsOnlySinglySymmetric || isWeak)
				{
					return new SpecCapacity(0.0, ETUnit.MOMENT_UNIT, "TO DO...");
				}
				// Singly symmetric sections such as tees use the reduced moment 0.7·My as the
				// limit between elastic and interpolated behaviour.
				return MonosymmetricLtb(shape, Mr, Lb, Cb, sectionClass);
			}

			private static double PlasticMoment(SteelShape shape, bool isWeak)
			{
				if (!shape.IsAngle)
					return PlasticModulus(shape, isWeak) * shape.Fy;
				return AnglePlasticMoment(shape, isWeak);
			}

			private static double AnglePlasticMoment(SteelShape shape, bool isWeak)
			{
				// Angles take the plastic moment as 1.5 times the first-yield moment instead of
				// using a plastic modulus.
				return 1.5 * YieldMoment(shape, isWeak);
			}

			private static double YieldMoment(SteelShape shape, bool isWeak)
			{
				if (!isWeak)
					return shape.SzMinimum * shape.Fy;
				return shape.SyMinimum * shape.Fy;
			}

			private static double ReducedYieldMoment(SteelShape shape, bool isWeak)
			{
				return 0.7 * YieldMoment(shape, isWeak);
			}

			private static double PlasticModulus(SteelShape shape, bool isWeak)
			{
				// The plastic modulus is chosen by which geometric axis is stronger, so for a
				// shape with IyGeo above IxGeo strong-axis bending uses ZSecY.
				if (shape.IxGeo > shape.IyGeo)
					return isWeak ? shape.ZSecY : shape.ZSecX;
				return isWeak ? shape.ZSecX : shape.ZSecY;
			}

			/// <summary>
			/// Builds a reduced copy of the parametric shape whose width equals the limiting
			/// width-to-thickness ratio times Tf, and takes the minimum elastic modulus of that
			/// copy times Fy.
			/// </summary>
			private static SpecCapacity SlenderSectionMoment(SteelShape shape, bool isWeak)
			{
				const double ShapeLimit = 60.0;
				string method = "LTB Elastic Buckling 5.3.7(iii)(b))";
				// Example: shape.Fy 50 gives flangeRatio 200 / 18.57 = 10.77, so an I-shape with
				// Tf 0.5 is reduced to a Width of 5.39.
				double flangeRatio = 200.0 / Math.Sqrt(shape.Fy * 6.896551724137931);
				double wallRatio = 670.0 / Math.Sqrt(shape.Fy * 6.896551724137931);
				// The clone is edited, not the original, so the member's own shape is left
				// unchanged.
				BaseParametricShape effective = (shape.Shape as IParametricBase).CloneAsParametric();
				switch (shape.Type)
				{
					case SteelShape.ShapeType.RectangularTube:
						{
							effective.Width = wallRatio * shape.Tf;
							if (!effective.HasValidDimensions)
								break;
							IRectangularTube tube = effective as IRectangularTube;
							double sx = isWeak ? Math.Min(tube.S2Minus, tube.S2Plus) : Math.Min(tube.S1Minus, tube.S1Plus);
							return new SpecCapacity(sx * shape.Fy, ETUnit.MOMENT_UNIT, method).WithDetail("Se", ETUnit.SECTION_MODULUS_UNIT, sx);
						}
					case SteelShape.ShapeType.IShape:
						{
							effective.Width = flangeRatio * shape.Tf;
							if (!effective.HasValidDimensions)
								break;
							I_IShape i_shape = effective as I_IShape;
							// Half the reduced width over the flange thickness must not exceed 60.
							// In the example above it is 5.39, so the reduced modulus is used.
							if (0.5 * i_shape.Width / i_shape.FlangeThickness > ShapeLimit)
								break;
							double sx = isWeak ? Math.Min(i_shape.S2Minus, i_shape.S2Plus) : Math.Min(i_shape.S1Minus, i_shape.S1Plus);
							return new SpecCapacity(sx * shape.Fy, ETUnit.MOMENT_UNIT, method).WithDetail("Se", ETUnit.SECTION_MODULUS_UNIT, sx);
						}
					case SteelShape.ShapeType.Angle:
					case SteelShape.ShapeType.DoubleAngle:
						// Angles should never reach this method, because the public bending checks
						// send them to the AISC rules first.
						throw new IXRARIXException("Angle ShouldHave Special LTB method");
					case SteelShape.ShapeType.Tee:
						{
							effective.Width = flangeRatio * shape.Tf;
							if (!effective.HasValidDimensions)
								break;
							ITee tee = effective as ITee;
							if (0.5 * tee.Width / tee.FlangeThickness > ShapeLimit)
								break;
							double sx = isWeak ? Math.Min(tee.S2Minus, tee.S2Plus) : Math.Min(tee.S1Minus, tee.S1Plus);
							return new SpecCapacity(sx * shape.Fy, ETUnit.MOMENT_UNIT, method).WithDetail("Se", ETUnit.SECTION_MODULUS_UNIT, sx);
						}
					case SteelShape.ShapeType.Channel:
						{
							effective.Width = flangeRatio * shape.Tf;
							if (!effective.HasValidDimensions)
								break;
							IChannel chan = effective as IChannel;
							// Channels test the full reduced width, not half of it, against the
							// same limit of 60.
							if (chan.Width / chan.FlangeThickness > ShapeLimit)
								break;
							double sx = isWeak ? Math.Min(chan.S2Minus, chan.S2Plus) : Math.Min(chan.S1Minus, chan.S1Plus);
							return new SpecCapacity(sx * shape.Fy, ETUnit.MOMENT_UNIT, method).WithDetail("Se", ETUnit.SECTION_MODULUS_UNIT, sx);
						}
					case SteelShape.ShapeType.Pipe:
					case SteelShape.ShapeType.Rectangle:
					case SteelShape.ShapeType.Circle:
						break;
					default:
						throw new IXRARIXException("How did you get here?");
				}
				// Pipes, solids and every invalid or over-limit reduced shape end here with zero
				// capacity.
				return new SpecCapacity(0.0, ETUnit.MOMENT_UNIT, "Shape is too slender: Mrx = 0 (" + method + ")");
			}

			private static SpecCapacity DoublySymmetricLtb(SteelShape shape, double Mp, double Lb, double Cb)
			{
				double Mu = ElasticCriticalMoment(shape, Cb, Lb);
				// Example with Mp = 100: an elastic moment of 67 or less is used directly; a
				// moment of 200 goes to InelasticLtb and gives 1.15·100·(1 − 0.14) = 98.9.
				if (Mu <= 0.67 * Mp)
					return new SpecCapacity(Mu, ETUnit.MOMENT_UNIT, "LTB Elastic Buckling for Doubly Symmetric Shapes 5.3.7(iii): eQU.5.6-4").WithDetail("LTB-CR", ETUnit.MOMENT_UNIT, Mu);
				return InelasticLtb(Mu, Mp, "Except for 5.3.7(iiii)(c))").WithDetail("LTB-CR", ETUnit.MOMENT_UNIT, Mu);
			}

			private static SpecCapacity GeneralLtb(SteelShape shape, SectionClass sectionClass, bool isWeak, double My, double Lb, double Cb)
			{
				double Mu = ElasticCriticalMoment(shape, Cb, Lb);
				double Mr;
				// For slender sections, the reduced-section moment replaces My as the upper bound
				// in InelasticLtb.
				if (sectionClass == SectionClass.Slender)
					Mr = SlenderSectionMoment(shape, isWeak).Capacity;
				else
					Mr = My;
				// The elastic/inelastic switch compares Mu with 0.67·My even when Mr is the
				// slender-section moment.
				if (Mu > 0.67 * My)
					return InelasticLtb(Mu, Mr, "5.3.11.iv.b: Eqn. 2.23.r1.7-2))").WithDetail("LTB-CR", ETUnit.MOMENT_UNIT, Mu);
				return new SpecCapacity(Mu, ETUnit.MOMENT_UNIT, "5.3.11.iv.b: Eqn. 2.23.r1.7-1)").WithDetail("LTB-CR", ETUnit.MOMENT_UNIT, Mu);
			}

			private static SpecCapacity InelasticLtb(double Mu, double Mp, string method)
			{
				// A critical moment within 0.001 of zero yields zero, which avoids dividing by Mu.
				double val = DoubleUtility.NotZeroWithTolerance(Mu, 0.001) ? 1.15 * Mp * (1.0 - 0.28 * Mp / Mu) : 0.0;
				// The result is capped at the given moment. At Mu = 0.67·Mp the formula gives
				// about 0.669·Mp, so the two branches nearly meet.
				return new SpecCapacity(Math.Min(val, Mp), ETUnit.MOMENT_UNIT, method);
			}

			private static SpecCapacity MonosymmetricLtb(SteelShape shape, double Mr, double Lb, double Cb, SectionClass sectionClass)
			{
				double? cw = shape.Cw;
				// A missing Cw is only flagged here; MonosymmetricCriticalMoment then throws.
				Debugging.AssertCondition(cw.HasValue, "Required Value is Null: Torsional Properties");
				double Mu = MonosymmetricCriticalMoment(shape, Cb, Lb);
				// Written as !(Mu > Mr), so a NaN critical moment takes the elastic branch and
				// becomes the capacity.
				if (!(Mu > Mr))
					return new SpecCapacity(Mu, ETUnit.MOMENT_UNIT, "Lateral Torsional Buckling for Slender Shapes 5.3.7(ii): eQU.5.6-1").WithDetail("LTB-CR", ETUnit.MOMENT_UNIT, Mu);
				return InterpolatedLtb(shape, Mr, Lb, Cb, sectionClass).WithDetail("LTB-CR", ETUnit.MOMENT_UNIT, Mu);
			}

			private static SpecCapacity InterpolatedLtb(SteelShape shape, double Myr, double Lb, double Cb, SectionClass sectionClass)
			{
				double Mp;
				// Noncompact, slender and all tee sections start the interpolation from first
				// yield (SzMinimum × Fy) instead of ZSecX × Fy.
				if (sectionClass != SectionClass.Compact || shape.IsTee)
					Mp = shape.SzMinimum * shape.Fy;
				else
					Mp = shape.ZSecX * shape.Fy;
				double rt = CompressionFlangeRadius(shape);
				double lp = 1.1 * rt * Math.Sqrt(shape.E / shape.Fy);
				// lr is the unbraced length at which the monosymmetric critical moment drops to
				// Myr, searched between 0.001 and 12000.
				double lr = Bisect(length => MonosymmetricCriticalMoment(shape, Cb, length) - Myr, 0.001, 12000.0, 0.001);
				double ratio = (Lb - lp) / (lr - lp);
				// Straight-line interpolation from Mp at lp to Myr at lr. For Lb below lp the
				// ratio is negative and the Min returns Mp; beyond lr the value drops below Myr.
				return new SpecCapacity(Math.Min(Mp - (Mp - Myr) * ratio, Mp), ETUnit.MOMENT_UNIT, "Lateral Torsional Buckling for Shapes Bent About Their Major Axis - Amplified First-order Elastic Analysis: 5.3.11(iii)");
			}

			private static double ElasticCriticalMoment(SteelShape shape, double Cb, double Lb)
			{
				double? cw = shape.Cw;
				if (!cw.HasValue)
					throw new IXRARIXException("Cw have to have a value");
				// Lengths of 0.01 or less, or NaN, return zero critical moment instead of dividing
				// by a near-zero length.
				if (!(Lb > 0.01))
					return 0.0;
				double factor = Cb * Math.PI / Lb;
				double torsion = shape.E * shape.Iy * shape.G * shape.J;
				double warping = Math.Pow(Math.PI * shape.E / Lb, 2.0) * shape.Iy;
				// Mcr = Cb·(π / Lb)·sqrt(E·Iy·G·J + (π·E / Lb)²·Iy·Cw), the St. Venant and warping
				// terms under one root.
				return factor * Math.Sqrt(torsion + warping * cw.Value);
			}

			private static double MonosymmetricCriticalMoment(SteelShape shape, double Cb, double L)
			{
				double? cw = shape.Cw;
				if (!cw.HasValue)
				{
					throw new IXRARIXException("Cw have to have a value");
				}
				double num = Math.PI * Math.PI;
				// The leading term ω·π²·E·Iy / (2L²) carries Cb through MonosymmetricOmega, which
				// may change it for tees and channels.
				double num3 = MonosymmetricOmega(shape, Cb) * num * shape.E * shape.Iy / (2.0 * L * L);
				double betaX = MonosymmetryParameter(shape);
				double num2 = shape.G * shape.J * L * L / (num * shape.E * shape.Iy);
				double arg2 = num2 + cw.Value / shape.Iy;
				// Adds βx to the root; a positive βx raises the critical moment and a negative one
				// lowers it.
				return num3 * (betaX + Math.Sqrt(betaX * betaX + 4.0 * arg2));
			}

			private static double MonosymmetryParameter(SteelShape shape)
			{
				double num = Math.Pow(shape.Width, 3.0) * shape.Tf / 12.0;
				// βx = 0.9(d − tf)(2·Iflange / Iy − 1)(1 − (Iy / Iz)²), where Iflange is one
				// flange's b³·tf / 12. When the flange holds about half of Iy, the middle factor
				// and βx are near zero.
				return 0.9 * (shape.Depth - shape.Tf) * (2.0 * num / shape.Iy - 1.0) * (1.0 - Math.Pow(shape.Iy / shape.Iz, 2.0));
			}

			private static double MonosymmetricOmega(SteelShape shape, double Cb)
			{
				// Only tees and channels change Cb; every other shape uses Cb as given.
				if (!shape.IsTee && !shape.IsChannel)
					return Cb;
				double flangeI = Math.Pow(shape.Width, 3.0) * shape.Tf / 12.0;
				double num = Cb * (0.5 + 2.0 * Math.Pow(flangeI / shape.Iy, 2.0));
				if (shape.IsTee)
				{
					// For tees the factor is capped at 1.0. Example: Iflange = Iy and Cb = 1 give
					// 2.5, which is cut to 1.0.
					return Math.Min(num, 1.0);
				}
				return num;
			}

			/// <summary>
			/// rt = b / sqrt(12(1 + Aw / (3·Af))), with Af = b·tf and Aw = web height × tw. With no
			/// web area this reduces to b / sqrt(12), about 0.289·b.
			/// </summary>
			private static double CompressionFlangeRadius(SteelShape shape)
			{
				double webHeight;
				if (shape.IsTee)
					webHeight = shape.Depth - shape.Shape.CentroidY - shape.Tf;
				else
					webHeight = 0.5 * (shape.Depth - 2.0 * shape.Tf);
				double num2 = webHeight * shape.Tw;
				double num3 = shape.Width * shape.Tf;
				return shape.Width / Math.Sqrt(12.0 * (1.0 + num2 / (3.0 * num3)));
			}

			/// <summary>
			/// Bisection that tracks lower and mid rather than lower and upper. It needs a sign
			/// change between the bounds; if none is found, mid keeps moving up and converges to
			/// the upper bound.
			/// </summary>
			private static double Bisect(Func<double, double> function, double lower, double upper, double tolerance)
			{
				double valueAtLower = function(lower);
				double mid = (lower + upper) / 2.0;
				double valueAtMid = function(mid);
				double width;
				do
				{
					if (valueAtLower * valueAtMid < 0.0)
					{
						upper = mid;
						mid = (lower + mid) / 2.0;
						// width is half the current bracket, so the loop ends once that half-width
						// reaches the tolerance.
						width = Math.Abs(mid - lower);
					}
					else
					{
						valueAtLower = valueAtMid;
						lower = mid;
						mid = (mid + upper) / 2.0;
						width = Math.Abs(upper - mid);
					}
					valueAtMid = function(mid);
				}
				while (width > tolerance);
				return mid;
			}

			public static SpecCapacity ShearCapacity(SteelShape shape, bool isWeak)
			{
				// Capacity = shear area × shear stress; both are attached as details.
				double capA = ShearArea(shape, isWeak);
				string method;
				double fcr2 = ShearStress(shape, isWeak, out method);
				double val = capA * fcr2;
				return new SpecCapacity(val, ETUnit.FORCE_UNIT, method).WithDetail("A", ETUnit.AREA_SMALL_UNIT, capA).WithDetail("FCR", ETUnit.STRESS_UNIT, fcr2);
			}

			private static double ShearArea(SteelShape shape, bool isWeak)
			{
				switch (shape.Type)
				{
					case SteelShape.ShapeType.Channel:
					case SteelShape.ShapeType.IShape:
						if (isWeak)
							return 2.0 * shape.Width * shape.Tf;
						return shape.Depth * shape.Tw;
					case SteelShape.ShapeType.Angle:
						if (isWeak)
							return shape.Width * shape.Tf;
						return shape.Depth * shape.Tw;
					case SteelShape.ShapeType.DoubleAngle:
						// Spacing must have a value for a double angle, because its Value is read
						// directly.
						if (isWeak == (shape.IxGeo > shape.IyGeo))
						{
							double? spacing = shape.Spacing;
							return (shape.Width - spacing.Value) * shape.Tf;
						}
						// The strong-direction shear area takes half of Depth × Tw.
						return shape.Depth * shape.Tw / 2.0;
					case SteelShape.ShapeType.Tee:
						if (isWeak == (shape.IxGeo > shape.IyGeo))
							return shape.Width * shape.Tf;
						return shape.Depth * shape.Tw;
					case SteelShape.ShapeType.Pipe:
						// Half of a pipe's area carries shear.
						return shape.Area / 2.0;
					case SteelShape.ShapeType.RectangularTube:
						{
							double side = isWeak ? shape.Width : shape.Depth;
							// Tubes count both webs, each the side minus 3t deep and one wall
							// thick. Example: side 200 and t 10 give 2 x 170 x 10 = 3400.
							return 2.0 * (side - 3.0 * shape.Tw) * shape.Tw;
						}
					case SteelShape.ShapeType.Rectangle:
					case SteelShape.ShapeType.Circle:
						// Solid sections use their full area.
						return shape.Area;
					default:
						throw new NotImplementedException("Unknown shape type for shear area");
				}
			}

			private static double ShearStress(SteelShape shape, bool isWeak, out string method)
			{
				method = "5.3.10: Inelastic Lateral-Torsional Buckling: Slender Shapes";
				// Strong-axis shear uses the web ratio h_tw and weak-axis shear uses b_t.
				// Rectangles use the larger ratio, and shapes with IxGeo below IyGeo swap the two.
				double ratio = isWeak ? shape.b_t : shape.h_tw;
				if (shape.IsRectangle)
				{
					ratio = Math.Max(shape.b_t, shape.h_tw);
				}
				else if (shape.IxGeo < shape.IyGeo)
				{
					ratio = isWeak ? shape.h_tw : shape.b_t;
				}
				double sqrtFy = Math.Sqrt(shape.Fy * 6.896551724137931);
				// Example: shape.Fy 50 gives sqrtFy 18.57, so yielding (0.66 × 50 = 33) holds up
				// to a ratio of 54.6. The inelastic range reaches 77.3, and a ratio of 60 gives
				// 670 × 18.57 / 60 / 6.8966 = 30.1.
				if (ratio <= 1014.0 / sqrtFy)
				{
					return 0.66 * shape.Fy;
				}
				if (ratio <= 1435.0 / sqrtFy)
				{
					return 670.0 * sqrtFy / ratio / 6.896551724137931;
				}
				// Elastic range, which falls with the square of the ratio; all three ranges keep
				// the same method text.
				return 961200.0 / Math.Pow(ratio, 2.0) / 6.896551724137931;
			}

			public static CheckUnity CombinedCompression(SteelShape shape, CheckUnity unityPu, CheckUnity unityMzu, CheckUnity unityMyu)
			{
				// The axial demand (negative for compression) goes to the web classification, and
				// each moment's sign picks the flange rule.
				SectionClass strongClass = Classify(shape, unityPu.Demand, false, unityMzu.Demand > 0.0);
				SectionClass weakClass = Classify(shape, unityPu.Demand, true, unityMyu.Demand > 0.0);
				// Compact I-shapes scale that axis's bending unity by 0.85; all other cases keep
				// 1.0.
				double factorZ = (shape.IsIShape && strongClass == SectionClass.Compact) ? 0.85 : 1.0;
				double factorY = (shape.IsIShape && weakClass == SectionClass.Compact) ? 0.85 : 1.0;
				string method = (shape.IsIShape && (strongClass == SectionClass.Compact || weakClass == SectionClass.Compact)) ? "Overall: Class 1 I-Section" : "Overall";
				double pu = (double)unityPu;
				double mzu = (double)unityMzu;
				double myu = (double)unityMyu;
				CheckUnity checkUnity = new CheckUnity(pu + factorZ * mzu + factorY * myu, method).WithDetail("Pr", pu, ETUnit.UNITLESS_UNIT).WithDetail("Mzr Portion", factorZ * mzu, ETUnit.UNITLESS_UNIT).WithDetail("Myr Portion", factorY * myu, ETUnit.UNITLESS_UNIT);
				CheckUnity checkUnity2 = new CheckUnity(mzu + myu, method).WithDetail("Mzr Portion", mzu, ETUnit.UNITLESS_UNIT).WithDetail("Myr Portion", myu, ETUnit.UNITLESS_UNIT);
				return CheckUnityComparer.Worst(checkUnity, checkUnity2);
			}

			public static CheckUnity CombinedTension(SteelShape shape, CheckUnity unityPu, CheckUnity unityMzu, CheckUnity unityMyu)
			{
				// Two interaction forms are built and CheckUnityComparer.Worst chooses between
				// them: the full sum and one in which tension relieves strong-axis bending.
				return CheckUnityComparer.Worst(CombinedTensionOverall(shape, unityPu, unityMzu.Demand, unityMyu.Demand), CombinedTensionReduced(shape, unityMzu, unityMyu, unityPu.Demand));
			}

			private static CheckUnity CombinedTensionOverall(SteelShape shape, CheckUnity unityPu, double Mzru, double Myru)
			{
				// A positive tension demand reaches ClassifyWeb, which gives no axial reduction of
				// the web limits.
				SectionClass strongFlange = ClassifyFlange(shape, false, Mzru > 0.0);
				SectionClass strongWeb = ClassifyWeb(shape, unityPu.Demand, false, Mzru > 0.0);
				SectionClass weakFlange = ClassifyFlange(shape, true, Myru > 0.0);
				SectionClass weakWeb = ClassifyWeb(shape, unityPu.Demand, true, Myru > 0.0);
				double capacityZr = SectionBendingCapacity(shape, strongFlange, strongWeb, false).Capacity;
				double capacityYr = SectionBendingCapacity(shape, weakFlange, weakWeb, true).Capacity;
				// Moment ratios by size, whatever the sign, against unfactored section capacity.
				double portionZ = Math.Abs(Mzru) / capacityZr;
				double portionY = Math.Abs(Myru) / capacityYr;
				string method = "Overall: IXRARIX-Revised";
				// The axial unity uses the double conversion of the tension check, so it already
				// includes its 0.9 factor.
				return new CheckUnity((double)unityPu + portionZ + portionY, method).WithDetail("Pr", (double)unityPu, ETUnit.UNITLESS_UNIT).WithDetail("Mzr Portion", portionZ, ETUnit.UNITLESS_UNIT).WithDetail("Myr Portion", portionY, ETUnit.UNITLESS_UNIT);
			}

			private static CheckUnity CombinedTensionReduced(SteelShape shape, CheckUnity unityMzu, CheckUnity unityMyu, double Pru)
			{
				// Compact sections use the plastic modulus and are labelled "YNA"; the others use
				// SzMinimum and are labelled "ZNA".
				Tuple<double, string> modulus = (Classify(shape, Pru, false, unityMzu.Demand > 0.0) == SectionClass.Compact)
					? Tuple.Create(PlasticModulus(shape, false), "YNA")
					: Tuple.Create(shape.SzMinimum, "ZNA");
				// Tension lowers the strong-axis unity by Pru·modulus / (capacity × Area), and the
				// result cannot go below zero. Example: unity 0.6, Pru 100, modulus 50, capacity
				// 1000 and Area 10 give 0.6 − 0.5 = 0.1.
				double capB = Math.Max((double)unityMzu - Pru * modulus.Item1 / (unityMzu.Capacity * shape.Area), 0.0);
				// The weak-axis unity is added without reduction.
				return new CheckUnity(capB + (double)unityMyu, modulus.Item2).WithDetail("Mzr Portion", capB, ETUnit.UNITLESS_UNIT).WithDetail("Myr Portion", (double)unityMyu, ETUnit.UNITLESS_UNIT);
			}
		}
	}
}
