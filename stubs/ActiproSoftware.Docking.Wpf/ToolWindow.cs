// Stand-in for Actipro docking's ToolWindow: a tab of its container. Docked it shows; auto-hidden
// it is taken out of view (its pane too when no other window of the pane shows). The stand-in
// never floats a window.
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace ActiproSoftware.Windows.Controls.Docking
{
	public class ToolWindow : TabItem
	{
		public string Title
		{
			get => Header as string;
			set => Header = value;
		}

		public bool CanClose { get; set; }

		public DockingWindowState State { get; private set; } = DockingWindowState.Docked;

		public DockSite DockSite => DockSite.Ancestor<DockSite>(this);

		/// <summary>The container (pane) that holds this window.</summary>
		public FrameworkElement DockHost => LogicalTreeHelper.GetParent(this) as FrameworkElement;

		public void AutoHide()
		{
			State = DockingWindowState.AutoHide;
			Visibility = Visibility.Collapsed;
			if (DockHost is ItemsControl host)
			{
				ToolWindow shown = host.Items.OfType<ToolWindow>().FirstOrDefault(w => w.Visibility == Visibility.Visible);
				if (shown == null)
				{
					host.Visibility = Visibility.Collapsed;
				}
				else if (IsSelected)
				{
					shown.IsSelected = true;
				}
			}
		}

		public void Dock()
		{
			State = DockingWindowState.Docked;
			Visibility = Visibility.Visible;
			if (DockHost != null)
			{
				DockHost.Visibility = Visibility.Visible;
			}
			IsSelected = true;
		}

		public void Activate()
		{
			IsSelected = true;
			Focus();
		}
	}
}
