// Stand-in for Gigasoft ProEssentials' PePlot property group: keeps what the program sets.
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials
{
	public class PePlot
	{
		public class OptionGroup
		{
			public bool BarGlassEffect { get; set; }
			public BevelStyle AreaBevelStyle { get; set; }
			public SplineBevelStyle SplineBevelStyle { get; set; }
			public PlotGradientStyle PointGradientStyle { get; set; }
			public int LineSymbolThickness { get; set; }
			public int AreaBorder { get; set; }
			public bool NullDataGaps { get; set; }
			public double LineGapThreshold { get; set; }
			public int GradientBars { get; set; }
			public bool LineShadows { get; set; }
		}

		public SGraphPlottingMethod Method { get; set; }
		public DataShadows DataShadows { get; set; }
		public OptionGroup Option { get; } = new OptionGroup();
	}
}
