// Stand-in for Gigasoft ProEssentials' PeString property group: keeps what the program sets.

namespace Gigasoft.ProEssentials
{
	public class PeString
	{
		public string MainTitle { get; set; }
		public string SubTitle { get; set; }
		public string XAxisLabel { get; set; }
		public string YAxisLabel { get; set; }
		public string ZAxisLabel { get; set; }
		public PeArray<string> MultiSubTitles { get; } = new PeArray<string>();
		public PeArray<string> MultiBottomTitles { get; } = new PeArray<string>();
		public PeArray<string> SubsetLabels { get; } = new PeArray<string>();
	}
}
