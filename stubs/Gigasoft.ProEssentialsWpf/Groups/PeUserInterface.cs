// Stand-in for Gigasoft ProEssentials' PeUserInterface property group: keeps what the program sets.
using System.Windows;
using Gigasoft.ProEssentials.Enums;

namespace Gigasoft.ProEssentials
{
	public class PeUserInterface
	{
		public class AllowGroup
		{
			public AllowZooming Zooming { get; set; }
			public ZoomStyle ZoomStyle { get; set; }
			public bool FocalRect { get; set; }
			public bool Popup { get; set; }
			public bool Customization { get; set; }
		}

		public class CursorGroup
		{
			/// <summary>Where the mouse last moved over the chart, in its own coordinates.</summary>
			public Point LastMouseMove { get; internal set; }
			public bool MouseCursorControl { get; set; }
		}

		public class DialogGroup
		{
			public bool AllowSvgExport { get; set; }
			public bool Subsets { get; set; }
			public ExportSizeDef ExportSizeDef { get; set; }
			public ExportTypeDef ExportTypeDef { get; set; }
			public ExportDestDef ExportDestDef { get; set; }
			public string ExportUnitXDef { get; set; }
			public string ExportUnitYDef { get; set; }
			public int ExportImageDpi { get; set; }
		}

		public class HotSpotGroup
		{
			public bool Data { get; set; }
			public AnnotationHotSpot GraphAnnotation { get; set; }
		}

		public class MenuGroup
		{
			public bool AnnotationControl { get; set; }
			public int MaxDataPrecision { get; set; }
		}

		public class ScrollbarGroup
		{
			public bool MouseDraggingX { get; set; }
			public bool MouseDraggingY { get; set; }
			public bool ScrollingHorzZoom { get; set; }
			public bool ScrollingVertZoom { get; set; }
		}

		public AllowGroup Allow { get; } = new AllowGroup();
		public CursorGroup Cursor { get; } = new CursorGroup();
		public DialogGroup Dialog { get; } = new DialogGroup();
		public HotSpotGroup HotSpot { get; } = new HotSpotGroup();
		public MenuGroup Menu { get; } = new MenuGroup();
		public ScrollbarGroup Scrollbar { get; } = new ScrollbarGroup();
	}
}
