// Stand-in for Actipro docking's TabbedMdiHost: hosts the tabbed document container of a
// workspace.
using System.Windows.Controls;

namespace ActiproSoftware.Windows.Controls.Docking
{
	public class TabbedMdiHost : Decorator
	{
	}
}
