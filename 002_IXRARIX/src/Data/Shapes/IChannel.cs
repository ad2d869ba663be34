/*
 * Extends the shared cross-section properties with a channel's web and flange thicknesses, two
 * optional warping-function values and the kdes distance.
 */
using System.ComponentModel;
using System.Linq;

namespace IXRARIX.Data.Shapes
{
	public interface IChannel : ICrossSectionProperties
	{
		#region Dimensions
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Web Thickness" ), Abbreviation( "tw" ), Description( "Thickness of the web, length units." )]
		double WebThickness { get; }

		/// <summary>
		/// Flange thickness is a single averaged value, so a flange whose thickness varies is still
		/// reported as one number.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Flange Thickness" ), Abbreviation( "tf" ), Description( "Average thickness of the flange, length units." )]
		double FlangeThickness { get; }
		#endregion

		#region Cross-Section Properties
		/// <summary>
		/// Wno and SwMax are nullable like J and Cw, so a channel may leave them unset; torsion or
		/// warping calculations that read them must handle null.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.AREA_SMALL_UNIT )]
		[Category( "Cross-Section Properties" ), DisplayName( "Wno" ), Description( "Maximum value of the normalized warping function (see AISC Design Guide 9), length^2 units." )]
		double? Wno { get; }

		[Core.Utility.Reflection.Units( Core.Units.ETUnit.INERTIA_UNIT )]
		[Category( "Cross-Section Properties" ), DisplayName( "SwMax" ), Description( "Maximum value of the warping statical moment function (see AISC Design Guide 9), length^4 units." )]
		double? SwMax { get; }
		#endregion

		#region Derived Dimensions
		/// <summary>
		/// Kdes and both warping values carry only a unit kind and no range, so the declaration
		/// puts no sign rule on them.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
		[Category( "Derived Dimensions" ), DisplayName( "kdes" ),
		Description( "Design distance from the outer face of the flange to the intersection of the web and fillet, length units." )]
		double Kdes { get; }
		#endregion
	}
}
