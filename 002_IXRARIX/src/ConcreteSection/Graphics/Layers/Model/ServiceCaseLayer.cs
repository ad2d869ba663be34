using System.Linq;
using IXRARIX.UI.Graphics;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Management;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Engineering;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Graphics.Layers.Model
{
	/// <summary>
	/// Holds the point loads of one service case and decides when that case's loads are shown.
	/// </summary>
	public class ServiceCaseLayer : GraphicObjectLayer
	{
		public readonly int LoadCaseID;

		private readonly PointLoadLayer mLoadPointLoadLayer;		
		private readonly ModelLayers mModelLayersParent;

		/// <summary>
		/// ModelLayers shows the layer by its Visible; the point loads show inside it while loads
		/// are shown.
		/// </summary>
		public ServiceCaseLayer(ServiceCase sc, ModelLayers parent)
			: base(sc.Name, parent)
		{
			LoadCaseID = sc.ID;
			mModelLayersParent = parent;
			mLoadPointLoadLayer = new PointLoadLayer(sc, this);
			AddChildLayer(mLoadPointLoadLayer);
			mLoadPointLoadLayer.UpdateVisibility();
		}

		public void ClearLayers()
		{
			// Children are removed before handlers are unsubscribed.
			mLoadPointLoadLayer.Children.Clear();
			mLoadPointLoadLayer.UnsubscribeAllHandlers();
		}
		/// <summary>
		/// Every load goes to the point-load layer regardless of its kind.
		/// </summary>
		public GraphicObjectLayer GetLoadLayer(Load p)
		{
			return mLoadPointLoadLayer;
		}

		// and that we're supposed to.
		public override bool Visible
		{
			// In model view, the layer shows only for the visible service case with loads on. In
			// results view, it shows when loads are on and the visible result case depends on this
			// service case. Any other view, or an ID missing from the project, hides it.
			get
			{
				// When in model mode
				if (GraphicsViewport.ActiveViewType == IXRARIX.ConcreteSection.Controls.CSGraphicMode.Model)
				{
					// if the ViseServiceCase is not null, AND
					if (ModelFilter.Filter.VisibleServiceCase != null &&
						// our loadCaseID is the visible loadcase, AND
						LoadCaseID == ModelFilter.Filter.VisibleServiceCase.ID &&
						// we've got visible loads.
						ModelFilter.Filter.ShowLoads)
					{
						return true;
					}
				}
				// Or in model results mode
				if (GraphicsViewport.ActiveViewType == IXRARIX.ConcreteSection.Controls.CSGraphicMode.Results)
				{
					// If we've asked for a result case, and
					if (ResultFilter.Filter.VisibleResultCase != null)
					{
						if (ResultFilter.Filter.ShowLoads)
						{
							ServiceCase vsc = CS.Controller.Project.ServiceCases.FirstOrDefault(sc => sc.ID == LoadCaseID);
							// if we're displaying load, loads depend on the loadCase that our query is visible.
							if (vsc != null)
							{
								return ResultFilter.Filter.VisibleResultCase.DependsOn(vsc);
							}
						}
					}
				}

				return false;
			}
		}
	}
}
