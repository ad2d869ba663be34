/*
 * Hollow circular section described by wall thickness and outer and inner diameters. On top of the
 * shared cross-section properties it adds an HSS torsional constant and a diameter-to-thickness
 * ratio.
 */
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
	public interface IPipe : ICrossSectionProperties
	{
		#region Dimensions
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Thickness" ), Abbreviation( "t" ), Description( "Thickness of the wall, length units." )]
		double Thickness { get; }

		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Outer Diameter" ), Abbreviation( "do" ), Description( "Outside diameter, length units." )]
		double OuterDiameter { get; }

		/// <summary>
		/// For a uniform wall the three dimensions are tied together: inner diameter = outer
		/// diameter − 2 × thickness, so an outer diameter of 10 with thickness 0.5 gives an inner
		/// diameter of 9.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Inner Diameter" ), Abbreviation( "di" ), Description( "Inside diameter, length units." )]
		double InnerDiameter { get; }
		#endregion

		#region Cross-Section Properties
		/// <summary>
		/// C carries section modulus units, while D/t is a plain ratio and carries none.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT )]
		[Category( "Cross-Section Properties" ), DisplayName( "C" ), Description( "HSS torsional constant, relating to pure torsional shear stress (See AISC 360, section H3), length^3 units." )]
		double C { get; }

		/// <summary>
		/// A diameter of 10 and a thickness of 0.5 give 20; unlike the dimensions above, no range
		/// attribute requires this value to be positive.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.UNITLESS_UNIT )]
		[Category( "Cross-Section Properties" ), DisplayName( "D/t" ), Description("Slenderness ratio, diameter / thickness")]
		double D_t { get; }
		#endregion
	}
}
