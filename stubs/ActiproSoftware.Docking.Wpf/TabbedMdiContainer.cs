// Stand-in for Actipro docking's TabbedMdiContainer: the windows of the workspace as tabs.
using System.Windows.Controls;

namespace ActiproSoftware.Windows.Controls.Docking
{
	public class TabbedMdiContainer : TabControl
	{
	}
}
