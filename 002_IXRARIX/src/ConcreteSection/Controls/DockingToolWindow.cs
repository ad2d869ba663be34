using ActiproSoftware.Windows.Controls.Docking;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// The main window's docked tool pane for the Find tool; MainWindow auto-hides it while a
    /// report is shown and docks it again afterwards through the ToolWindow members.
    /// </summary>
    public class DockingToolWindow : ToolWindow
    {
    }
}
