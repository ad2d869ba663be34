// Stand-in for the Gigasoft ProEssentials enums that the program's plot code sets, with the
// values it names. Enums that the code only sets by number have no named values here.
namespace Gigasoft.ProEssentials.Enums
{
	public enum AllowZooming { HorzAndVert }

	public enum AnnotationHotSpot { }

	public enum AnnotationInFront { }

	public enum BevelStyle { MediumSmooth }

	public enum DataPrecision { NoDecimals, OneDecimal }

	public enum DataShadows { None, Shadows, ThreeDimensional }

	public enum ExportDestDef { Clipboard }

	public enum ExportSizeDef { NoSizeOrPixel }

	public enum ExportTypeDef { Png }

	public enum GridLineControl { Both }

	public enum GridStyle { Thin, Thick, Dotted, Dashed, Dot }

	public enum HotSpotType { None, DataPoint, Annotation, GraphCurvePoint, GraphPointData }

	public enum LegendStyle { OneLine }

	public enum LineType { MediumSolid }

	public enum ManualScaleControl { None, Min, Max, MinMax }

	public enum MultiAxesSeparators { }

	public enum MultiAxisStyle { SeparateAxes }

	public enum PlotGradientStyle { RadialBottomRight }

	public enum PointType { DotSolid }

	public enum QuickStyle { LightShadow }

	public enum RenderEngine { Direct2D }

	public enum ScaleControl { }

	public enum SGraphPlottingMethod { PointsPlusLine, Line }

	public enum SplineBevelStyle { MediumSmooth }

	public enum TABorder { SingleLine }

	public enum TextShadows { BoldText }

	public enum ZoomStyle { Ro2Not }
}
