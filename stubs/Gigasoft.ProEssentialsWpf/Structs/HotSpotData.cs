// Stand-in for Gigasoft ProEssentials' HotSpotData: what lies under the mouse (its kind and two
// indices, e.g. subset and point).
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials.Structs
{
	public struct HotSpotData
	{
		public HotSpotType Type;
		public int Data1;
		public int Data2;
	}
}
