/*
 * Solid circular section given by its diameter, on top of the shared cross-section properties.
 */
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
	public interface ICircle : ICrossSectionProperties
	{
		#region Dimensions
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Diameter" ), Abbreviation( "d" ),
		 Description("Diameter of the circular section, length units.")]
		double Diameter { get; }

		#endregion

		#region Derived Dimensions
		/// <summary>
		/// Redeclares Depth and Width, hiding the inherited members; one implementing property can
		/// satisfy both.
		/// </summary>
		[Category( "Derived Dimensions" )]
		double Depth { get; }

		[Category( "Derived Dimensions" )]
		double Width { get; }

		#endregion
	}
}
