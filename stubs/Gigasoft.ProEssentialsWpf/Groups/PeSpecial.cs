// Stand-in for Gigasoft ProEssentials' PeSpecial property group: keeps what the program sets.

namespace Gigasoft.ProEssentials
{
	public class PeSpecial
	{
		public int DpiX { get; set; } = 96;
		public int DpiY { get; set; } = 96;
	}
}
