/*
 * Back-to-back pair of angles, adding leg thickness and the gap between the legs to the shared
 * cross-section properties.
 */
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
	public interface IDoubleAngle : ICrossSectionProperties
	{
		#region Dimensions
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Thickness" ), Description("Thickness of the legs, length units.")]
		double Thickness { get; }

		/// <summary>
		/// NOT_NEGATIVE_VALUE lets Spacing be zero, with legs in contact, while Thickness must be
		/// positive.
		/// </summary>
		[Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.NOT_NEGATIVE_VALUE )]
		[Category( "Dimensions" ), DisplayName( "Spacing" ), Description("Spacing between back-to-back legs, length units. ")]
		double Spacing { get; }
		#endregion
	}
}
