// Stand-in for Gigasoft ProEssentials' PeColor property group: keeps what the program sets.
using System.Windows.Media;
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials
{
	public class PeColor
	{
		public bool BitmapGradientMode { get; set; }
		public Color Desk { get; set; } = Colors.White;
		public Color PointBorderColor { get; set; }
		public Color Text { get; set; } = Colors.Black;
		public Color TickColor { get; set; } = Colors.Black;
		public Color YAxis { get; set; } = Colors.Black;
		public QuickStyle QuickStyle { get; set; }
		public PeArray<Color> SubsetColors { get; } = new PeArray<Color>();
	}
}
