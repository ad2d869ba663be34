// Stand-in for Actipro docking's ToolWindowContainer: a pane of a split container showing its
// tool windows as tabs.
using System.Windows.Controls;

namespace ActiproSoftware.Windows.Controls.Docking
{
	public class ToolWindowContainer : TabControl
	{
		public ToolWindowContainer()
		{
			Width = 250;
			TabStripPlacement = Dock.Bottom;
		}
	}
}
