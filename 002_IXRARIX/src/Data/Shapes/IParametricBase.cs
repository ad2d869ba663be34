/*
 * Combines section, analysis, geometry, arc, outline and polygon contracts with cloning to a
 * parametric shape.
 */
using IXRARIX.Data.Shapes.Parametric;

namespace IXRARIX.Data.Shapes
{
	public interface IParametricBase : ISection, IAnalysisBlob, IShapeGeometry, IShapeArcs, IShapeOutline, IShapePolygons
	{
		BaseParametricShape CloneAsParametric();
	}
}
