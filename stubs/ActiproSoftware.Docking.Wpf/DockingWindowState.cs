// Stand-in for Actipro docking's DockingWindowState: where a docking window shows.
namespace ActiproSoftware.Windows.Controls.Docking
{
	public enum DockingWindowState
	{
		Docked,
		AutoHide,
	}
}
