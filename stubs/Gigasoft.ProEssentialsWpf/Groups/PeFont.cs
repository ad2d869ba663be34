// Stand-in for Gigasoft ProEssentials' PeFont property group: keeps what the program sets.

namespace Gigasoft.ProEssentials
{
	public class PeFont
	{
		public class FontGroup
		{
			public bool Bold { get; set; }
			public bool Italic { get; set; }
			public string Font { get; set; }
		}

		public int AxesAnnotationTextSize { get; set; }
		public int GraphAnnotationTextSize { get; set; }
		public float SizeGridNumberCntl { get; set; }
		public FontGroup Label { get; } = new FontGroup();
		public FontGroup MainTitle { get; } = new FontGroup();
		public FontGroup SubTitle { get; } = new FontGroup();
	}
}
