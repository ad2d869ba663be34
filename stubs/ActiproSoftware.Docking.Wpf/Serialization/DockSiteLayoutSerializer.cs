// Stand-in for Actipro docking's DockSiteLayoutSerializer: writes the state of each named tool
// window of a dock site as plain XML and applies such a layout again.
using System;
using System.Linq;
using System.Xml.Linq;

namespace ActiproSoftware.Windows.Controls.Docking.Serialization
{
	public class DockSiteLayoutSerializer
	{
		/// <summary>
		/// This property is stored but never read here, so layouts are the same for any value; in
		/// Actipro it chooses what a layout includes.
		/// </summary>
		public DockSiteSerializationBehavior SerializationBehavior { get; set; }

		public string SaveToString(DockSite dockSite)
		{
			var layout = new XElement("DockSiteLayout",
				DockSite.Descendants<ToolWindow>(dockSite)
					.Where(w => !string.IsNullOrEmpty(w.Name))
					.Select(w => new XElement("ToolWindow",
						new XAttribute("Name", w.Name),
						new XAttribute("State", w.State),
						new XAttribute("IsSelected", w.IsSelected))));
			return layout.ToString();
		}

		public void LoadFromString(string layout, DockSite dockSite)
		{
			var windows = DockSite.Descendants<ToolWindow>(dockSite).Where(w => !string.IsNullOrEmpty(w.Name)).ToList();
			foreach (XElement item in XElement.Parse(layout).Elements("ToolWindow"))
			{
				ToolWindow window = windows.FirstOrDefault(w => w.Name == (string)item.Attribute("Name"));
				if (window == null)
				{
					continue;
				}
				if (Enum.Parse<DockingWindowState>((string)item.Attribute("State")) == DockingWindowState.AutoHide)
				{
					window.AutoHide();
				}
				else
				{
					window.Dock();
					window.IsSelected = (bool)item.Attribute("IsSelected");
				}
			}
		}
	}
}
