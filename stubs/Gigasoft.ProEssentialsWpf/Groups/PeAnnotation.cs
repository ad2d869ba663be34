// Stand-in for Gigasoft ProEssentials' PeAnnotation property group: keeps what the program sets.
using System.Windows.Media;
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials
{
	public class PeAnnotation
	{
		public class AxisGroup
		{
			public PeArray<double> X { get; } = new PeArray<double>();
			public PeArray<string> XText { get; } = new PeArray<string>();
			public PeArray<Color> XColor { get; } = new PeArray<Color>();
		}

		public class GraphGroup
		{
			public PeArray<double> X { get; } = new PeArray<double>();
			public PeArray<double> Y { get; } = new PeArray<double>();
			public PeArray<double> Z { get; } = new PeArray<double>();
			public PeArray<int> Type { get; } = new PeArray<int>();
			public PeArray<int> Axis { get; } = new PeArray<int>();
			public PeArray<bool> Bold { get; } = new PeArray<bool>();
			public PeArray<string> Text { get; } = new PeArray<string>();
			public PeArray<AnnotationInFront> InFront { get; } = new PeArray<AnnotationInFront>();
			public PeArray<string> Font { get; } = new PeArray<string>();
			public PeArray<float> FontSize { get; } = new PeArray<float>();
			public PeArray<Color> Color { get; } = new PeArray<Color>();
			public PeArray<bool> SubsetObstacles { get; } = new PeArray<bool>();
			public PeArray<int> TextLocation { get; } = new PeArray<int>();
			public bool Moveable { get; set; }
			public double SizeCntl { get; set; }
			public int TextDodge { get; set; }
		}

		public bool InFront { get; set; }
		public AxisGroup Axis { get; } = new AxisGroup();
		public GraphGroup Graph { get; } = new GraphGroup();
	}
}
