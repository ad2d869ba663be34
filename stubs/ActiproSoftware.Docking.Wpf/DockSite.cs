// Stand-in for Actipro docking's DockSite: hosts its split container and finds the tool windows
// in it. The stand-in has no floating hosts and no auto-hide popups, so FloatingDockHosts stays
// empty and WindowAutoHidePopupOpened is not raised.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace ActiproSoftware.Windows.Controls.Docking
{
	public class DockSite : Decorator
	{
#pragma warning disable CS0067 // no auto-hide popups here
		public event EventHandler<DockingWindowEventArgs> WindowAutoHidePopupOpened;
#pragma warning restore CS0067

		public IList<FrameworkElement> FloatingDockHosts { get; } = new ReadOnlyCollection<FrameworkElement>(new FrameworkElement[0]);

		/// <summary>The windows in the workspace, in order.</summary>
		public IList<ToolWindow> Documents =>
			Descendants<Workspace>(this).SelectMany(w => Descendants<ToolWindow>(w)).ToList();

		internal static IEnumerable<T> Descendants<T>(DependencyObject root) where T : DependencyObject
		{
			foreach (object child in LogicalTreeHelper.GetChildren(root))
			{
				if (child is DependencyObject d)
				{
					if (d is T t)
					{
						yield return t;
					}
					foreach (T below in Descendants<T>(d))
					{
						yield return below;
					}
				}
			}
		}

		internal static T Ancestor<T>(DependencyObject item) where T : DependencyObject
		{
			for (DependencyObject d = LogicalTreeHelper.GetParent(item); d != null; d = LogicalTreeHelper.GetParent(d))
			{
				if (d is T t)
				{
					return t;
				}
			}
			return null;
		}
	}
}
