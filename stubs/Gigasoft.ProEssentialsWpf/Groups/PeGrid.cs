// Stand-in for Gigasoft ProEssentials' PeGrid property group: keeps what the program sets.
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials
{
	public class PeGrid
	{
		public class ConfigureGroup
		{
			public ScaleControl XAxisScaleControl { get; set; }
			public ScaleControl YAxisScaleControl { get; set; }
			public ManualScaleControl ManualScaleControlX { get; set; }
			public ManualScaleControl ManualScaleControlY { get; set; }
			public double ManualMinX { get; set; }
			public double ManualMaxX { get; set; }
			public double ManualMinY { get; set; }
			public double ManualMaxY { get; set; }
		}

		public class OptionGroup
		{
			public MultiAxesSeparators MultiAxesSeparators { get; set; }
			public MultiAxisStyle MultiAxisStyle { get; set; }
		}

		/// <summary>
		/// Only stored here: one Configure group holds the Y scale values for every axis, unlike
		/// ProEssentials, where WorkingAxis picks which axis those properties apply to.
		/// </summary>
		public int WorkingAxis { get; set; }
		public ConfigureGroup Configure { get; } = new ConfigureGroup();
		public OptionGroup Option { get; } = new OptionGroup();
		public PeArray<int> MultiAxesSubsets { get; } = new PeArray<int>();
		public bool InFront { get; set; }
		public GridLineControl LineControl { get; set; }
		public GridStyle Style { get; set; }
	}
}
