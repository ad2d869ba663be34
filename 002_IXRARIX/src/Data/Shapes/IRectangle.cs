/*
 * Rectangular section that adds only a flag for equal width and depth.
 */
namespace IXRARIX.Data.Shapes
{
	public interface IRectangle : ICrossSectionProperties
	{
		#region Dimensions
		bool IsSquare { get; } 
		#endregion
	}
}
