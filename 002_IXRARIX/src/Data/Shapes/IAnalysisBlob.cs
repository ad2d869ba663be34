/*
 * Defines section properties stated about the principal axes: area, principal moments of inertia,
 * optional torsion and warping constants, and elastic section moduli on each side of each axis. It
 * also covers shear areas and the principal angle. Every member is read-only. Each carries a unit
 * kind, usually with a value range, plus System.ComponentModel category, display name and
 * description attributes of the kind property grids read. ICrossSectionProperties and
 * IColdFormedShape build on it, so any shape can be handed to code that needs only these values.
 */
using System.ComponentModel;
using System.Linq;

namespace IXRARIX.Data.Shapes
{
	public interface IAnalysisBlob
	{
		#region Cross-Section Properties
		// Cross-Section Properties
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.AREA_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "Area" ), Description( "Cross-sectional area, length^2 units" )]
		double Area { get; }

		/// <summary>
		/// I1 is the major and I2 the minor principal moment, so I1 ≥ I2 for every section, with
		/// equality when every axis through the centroid is principal, as for a circle.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.INERTIA_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "I1" ), Description( "Moment of inertia about the major principal axis, length^4 units" )]
		double I1 { get; }

		[Core.Utility.Reflection.Units( Core.Units.ETUnit.INERTIA_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "I2" ), Description( "Moment of inertia about the minor principal axis, length^4 units" )]
		double I2 { get; }		

		/// <summary>
		/// J and Cw are nullable, so a shape can leave them unset; callers must handle null before
		/// using either in a calculation.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.INERTIA_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "J" ), Description( "Torsional moment of inertia, length^4 units" )]
		double? J { get; }

		/// <summary>
		/// NOT_NEGATIVE_VALUE rather than POSITIVE_VALUE, so zero is an accepted warping constant.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.WARPING_CONSTANT_UNIT, Core.Units.ETUnitRange.NOT_NEGATIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "Cw" ), Description( "Warping constant or warping moment of inertia, length^6 units." )]
		double? Cw { get; }

		/// <summary>
		/// Plus and minus moduli differ when the section is unsymmetric about the axis: with I1 =
		/// 60 and extreme fibres 3 from the axis on the positive side and 5 on the negative side, S
		/// = I / c gives S1Plus = 20 and S1Minus = 12.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "S1plus" ), Description( "Elastic Section Modulus about the major principal axis in the positive minor principal direction, length^3 units." )]
		double S1Plus { get; }

		[Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "S1minus" ), Description( "Elastic Section Modulus about the major principal axis in the negative minor principal direction, length^3 units." )]
		double S1Minus { get; }

		[Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "S2plus" ), Description( "Elastic Section Modulus about the minor principal axis in the positive major principal direction, length^3 units." )]
		double S2Plus { get; }

		[Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "S2minus" ), Description( "Elastic Section Modulus about the minor principal axis in the negative major principal direction, length^3 units." )]
		double S2Minus { get; }

		/// <summary>
		/// Shear areas are not nullable and may be zero, which is the ignored case, so any division
		/// by ShearArea1 or ShearArea2 needs a zero check first.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.AREA_SMALL_UNIT, Core.Units.ETUnitRange.NOT_NEGATIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "SA1" ), Description( "Optional, Area of the cross section that is effective in resisting shear deformation in the major principal direction, generally 0 (ignored), length^2 units" )]
		double ShearArea1 { get; }

		[Core.Utility.Reflection.Units( Core.Units.ETUnit.AREA_SMALL_UNIT, Core.Units.ETUnitRange.NOT_NEGATIVE_VALUE )]
		[Category( "Cross-Section Properties" ), DisplayName( "SA2" ), Description( "Optional, Area of the cross section that is effective in resisting shear deformation in the minor principal direction, generally 0 (ignored), length^2 units" )]
		double ShearArea2 { get; }

		/// <summary>
		/// The only member here with no range attribute, so any sign is allowed; a PrincipalAngle
		/// of 30 means the major axis lies 30 degrees counterclockwise from x.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.ANGLE_UNIT )]
		[Category( "Cross-Section Properties" ), DisplayName( "α" ), Description( "Orientation of the major principal axis, counterclockwise from the x axis, angle units." )]
		double PrincipalAngle { get; }
		#endregion
	}
}
