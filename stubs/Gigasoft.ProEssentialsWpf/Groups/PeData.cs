// Stand-in for Gigasoft ProEssentials' PeData property group: keeps what the program sets.
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials
{
	public class PeData
	{
		public int Subsets { get; set; }
		public int Points { get; set; }
		public PeDataArray X { get; } = new PeDataArray();
		public PeDataArray Y { get; } = new PeDataArray();
		public PeDataArray Z { get; } = new PeDataArray();
		public double NullDataValue { get; set; }
		public double NullDataValueX { get; set; }
		public int ScaleForYData { get; set; }
		public bool AutoScaleData { get; set; }
		public DataPrecision Precision { get; set; }
	}
}
