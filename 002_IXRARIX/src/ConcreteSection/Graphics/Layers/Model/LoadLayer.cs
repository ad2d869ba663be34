using IXRARIX.UI.Graphics;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Filters;
using static IXRARIX.ConcreteSection.Management.CS;

namespace IXRARIX.ConcreteSection.Graphics.Layers.Model
{
	/// <summary>
	/// Load layer tied to one service case, exposed as the read-only ServiceCase.
	/// </summary>
	public class LoadLayer : GraphicObjectLayer
	{
		private string serviceCase;
		public string ServiceCase
		{
			get
			{
				return serviceCase;
			}
		}
	}

	public class PointLoadLayer : LoadLayer
	{
		/// <summary>
		/// Point loads use the "Load" name and follow the "ShowLoads" filter setting.
		/// </summary>
		public PointLoadLayer(ServiceCase sc, GraphicObjectLayer parent)
			: base("Load", sc, parent, "ShowLoads")
		{

		}
	}
}
