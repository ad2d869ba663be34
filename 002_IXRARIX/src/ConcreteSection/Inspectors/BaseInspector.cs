/*
 * Provides the shared base for inspector panels that each show a list of UI wrapper objects. When
 * the app reports a change, HandleChange picks one of three responses: refresh the panel in place,
 * rebuild its object list, or ignore it. The generic subclass holds the list and rebuilds it from
 * GetUIObjects, and it only refreshes when that call yields something.
 */
using IXRARIX.ConcreteSection.Data;
using IXRARIX.Data;
using IXRARIX.UI.Inspector;
using System;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Inspectors
{
	using global::Inspectors;

	public abstract class BaseInspector : Inspector
	{
		/// <summary>
		/// Returns the result of ResetObjects when a rebuild is needed. Every other branch returns
		/// true.
		/// </summary>
		public virtual bool HandleChange(Change change)
		{
			switch( change.Type )
			{
				case ChangeType.Data:
					// A delete may have removed wrapped objects, so the list is rebuilt rather
					// than just redrawn.
					if ( change.IncludedDelete )
					{
						return ResetObjects();
					}
					else
					{
						Refresh();
					}
					break;
				case ChangeType.Criteria:
					Refresh();
					break;
				case ChangeType.Project:
					return ResetObjects();
				// These notifications leave the panel untouched.
				case ChangeType.Save:
				case ChangeType.MeshingDone:
				case ChangeType.AreaLoadsDone:
				case ChangeType.AnalysisDone:
					return true;
				// Any change type not listed here, including ones added later, forces a full
				// rebuild.
				default:
					return ResetObjects();
			}
			return true;
		}

		protected abstract bool ResetObjects();
	}

	public abstract class BaseInspector<T> : BaseInspector where T : UIObject
	{
		#region Fields
		protected readonly List<T> mObjects;
		#endregion

		#region Properties
		protected override IEnumerable<UIObject> Objects
		{
			get
			{
				return mObjects;
			}
		}
		#endregion

		#region Constructors
		/// <summary>
		/// ToList copies the incoming sequence, so the inspector owns its own list.
		/// </summary>
		protected BaseInspector( IEnumerable<T> uiObjects )
		{
			mObjects = uiObjects.ToList();
		}

		protected BaseInspector( T uiObject )
		{
			mObjects = new List<T> { uiObject };
		}
		#endregion

		#region Method
		protected override bool ResetObjects()
		{
			// The list is cleared first, so when nothing new is found it stays empty and the
			// method returns false without refreshing.
			mObjects.Clear();
			// The result is enumerated twice (Any, then AddRange), so GetUIObjects should return a
			// materialised collection.
			var newObjects = GetUIObjects();
			if ( newObjects.Any() )
			{
				mObjects.AddRange( newObjects );
				OnCategoriesInvalid();
				Refresh();
				return true;
			}
			return false;
		}

		protected abstract IEnumerable<T> GetUIObjects();
		#endregion
	}
}
