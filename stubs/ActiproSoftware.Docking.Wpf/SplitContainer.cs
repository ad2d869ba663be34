// Stand-in for Actipro docking's SplitContainer: lays its panes out side by side, the workspace
// taking the room the tool window panes leave.
using System;
using System.Windows;
using System.Windows.Controls;

namespace ActiproSoftware.Windows.Controls.Docking
{
	public class SplitContainer : Grid
	{
		protected override void OnInitialized(EventArgs e)
		{
			base.OnInitialized(e);
			for (int i = 0; i < Children.Count; i++)
			{
				bool isWorkspace = Children[i] is Workspace;
				ColumnDefinitions.Add(new ColumnDefinition { Width = isWorkspace ? new GridLength(1, GridUnitType.Star) : GridLength.Auto });
				SetColumn(Children[i], i);
			}
		}
	}
}
