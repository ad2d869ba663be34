// Stand-in for Actipro docking's Workspace: the central area of a split container, hosting its
// child.
using System.Windows.Controls;

namespace ActiproSoftware.Windows.Controls.Docking
{
	public class Workspace : Decorator
	{
	}
}
