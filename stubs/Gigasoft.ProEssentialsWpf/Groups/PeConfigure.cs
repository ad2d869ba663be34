// Stand-in for Gigasoft ProEssentials' PeConfigure property group: keeps what the program sets.
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials
{
	public class PeConfigure
	{
		public bool PrepareImages { get; set; }
		public bool AntiAliasGraphics { get; set; }
		public bool AntiAliasText { get; set; }
		public RenderEngine RenderEngine { get; set; }
		public TABorder BorderTypes { get; set; }
		public TextShadows TextShadows { get; set; }
	}
}
