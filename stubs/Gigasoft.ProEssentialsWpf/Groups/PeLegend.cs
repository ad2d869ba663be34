// Stand-in for Gigasoft ProEssentials' PeLegend property group: keeps what the program sets.
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials
{
	public class PeLegend
	{
		public PeArray<int> SubsetsToLegend { get; } = new PeArray<int>();
		public PeArray<LineType> SubsetLineTypes { get; } = new PeArray<LineType>();
		public PeArray<PointType> SubsetPointTypes { get; } = new PeArray<PointType>();
		public bool SimplePoint { get; set; }
		public bool SimpleLine { get; set; }
		public LegendStyle Style { get; set; }
	}
}
