/*
 * Inspects the point load of the visible service case, but only while a project is open and that
 * load is selected. Edits are either written straight into the wrappers or handed to the
 * controller as original/template pairs, depending on the justBuild flag given at construction.
 */
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Management.ViewModels.Loads;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Inspector;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Inspectors.Load
{
	using global::Inspectors;

	public class NodeLoadInspector : BaseInspector<UIPointLoad>
	{
		/// <summary>
		/// When true, edits replace each wrapper's WrappedLoad in place and never reach the
		/// controller. When false, they go through CS.Controller.ModifyLoads.
		/// </summary>
		private bool mJustBuild;

		/// <summary>
		/// Returns null when there is no selected load to show. Otherwise it builds an inspector in
		/// controller mode (justBuild false).
		/// </summary>
		public static NodeLoadInspector TryConstruct()
		{
			var uiNodeLoads = GetUINodeLoads();
			if ( uiNodeLoads.Any() )
			{
				return new NodeLoadInspector( uiNodeLoads, false );
			}
			return null;
		}

		/// <summary>
		/// Yields at most one wrapper. ToList materialises it, because ResetObjects enumerates the
		/// result twice.
		/// </summary>
		private static IEnumerable<UIPointLoad> GetUINodeLoads()
		{
			var loadSelection = ModelFilter.Filter.VisibleServiceCase;
			if ( CS.Controller.IsProjectOpen && loadSelection?.Load != null && loadSelection.Load.IsSelected )
			{
				var item = new UIPointLoad( loadSelection.Load );
				return item.SequenceOne().ToList();
			}
			return Enumerable.Empty<UIPointLoad>();
		}

		public NodeLoadInspector( IEnumerable<UIPointLoad> uiNodeLoads, bool justBuild )
			: base( uiNodeLoads )
		{
			mJustBuild = justBuild;
		}

		protected override IEnumerable<UIPointLoad> GetUIObjects()
		{
			return GetUINodeLoads();
		}

		public override void OnObjectsModified()
		{
			//Collect the pairs
			var collectedModifications = InspectorUtilites.CollectModifiedObjects( mObjects, GetPair );

            if ( collectedModifications.Count > 0 )
            {
				if ( mJustBuild )
				{
					foreach ( var pair in collectedModifications )
					{
						// Each pair is matched back to its wrapper by reference equality on the
						// original load.
						var ui = mObjects.FirstOrDefault( p => p.WrappedLoad == pair.Original );
						if ( ui != null )
						{
							ui.WrappedLoad = pair.Template;
						}
					}
				}
                else
                {
					CS.Controller.ModifyLoads( collectedModifications );
				}
			}

			//Base method
			base.OnObjectsModified();
		}

		/// <summary>
		/// Pairs a wrapper's current load with its edited template. A wrapper with no template
		/// yields null instead of a pair.
		/// </summary>
		private IXRARIX.Data.ModificationPair<Data.Loads.Load> GetPair( UIPointLoad uiLoad )
		{
			if ( uiLoad != null && uiLoad.Template != null )
			{
				return new IXRARIX.Data.ModificationPair<Data.Loads.Load>( uiLoad.WrappedLoad, uiLoad.Template );
			}
			return null;
		}

		protected override void RefreshInspectorLevelItems()
		{
			base.RefreshInspectorLevelItems();
		}
	}
}
