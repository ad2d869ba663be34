// Stand-in for Actipro docking's DockSiteSerializationBehavior: what a layout holds.
namespace ActiproSoftware.Windows.Controls.Docking.Serialization
{
	public enum DockSiteSerializationBehavior
	{
		ToolWindowsOnly,
	}
}
