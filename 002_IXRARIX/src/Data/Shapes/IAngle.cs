/*
 * Adds a single angle's leg thickness, its kdes distance and a mono-symmetry factor to the shared
 * cross-section properties.
 */
using System.ComponentModel;
using System.Linq;

namespace IXRARIX.Data.Shapes
{
	public interface IAngle : ICrossSectionProperties
	{
		#region Dimensions
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Thickness" ), Abbreviation( "t" ),
		    Description( "Thickness of the legs, length units." )]
		double Thickness { get; }
		#endregion

		#region Derived Dimensions
		/// <summary>
		/// Unlike Thickness, Kdes carries no range attribute, so the declaration puts no sign rule
		/// on it.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
		[Category( "Derived Dimensions" ), DisplayName( "kdes" ), Description( "Design distance from the bottom surface of the horizontal leg to the intersection of the vertical leg and center fillet, length units." )]
		double Kdes { get; }
		#endregion

		#region Cross-Section Properties

		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
		[Category( "Derived Dimensions" ), DisplayName( "Β1" ), Description( "Mono-Symmetry factor about major principal axis." )]
		double Beta1 { get; }
		#endregion
	}
}
