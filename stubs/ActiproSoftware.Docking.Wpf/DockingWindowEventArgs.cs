// Stand-in for Actipro docking's DockingWindowEventArgs: the window an event is about.
using System;

namespace ActiproSoftware.Windows.Controls.Docking
{
	public class DockingWindowEventArgs : EventArgs
	{
		public DockingWindowEventArgs(ToolWindow window)
		{
			Window = window;
		}

		public ToolWindow Window { get; }
	}
}
