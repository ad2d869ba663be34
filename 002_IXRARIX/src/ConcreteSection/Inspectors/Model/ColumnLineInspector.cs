/*
 * Inspects the project's selected column gridline, wrapping at most one line. A modification sends
 * the wrapper's original and modified gridline to the controller. The wrapper is rebuilt from the
 * current selection whenever the base class resets.
 */
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.Data;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Inspectors.Model
{
	using global::Inspectors;

	public class ColumnLineInspector : BaseInspector<UIGridline>
	{
		/// <summary>
		/// Returns null when no project is open or no gridline is selected.
		/// </summary>
		public static ColumnLineInspector TryConstruct()
		{
			//Create our wrapping object
			var wrap = Get().FirstOrDefault();
			if( wrap == null )
			{
				return null;
			}
			return new ColumnLineInspector( wrap );
		}

		public ColumnLineInspector( UIGridline settings )
			: base( settings )
		{
		}

		protected override IEnumerable<UIGridline> GetUIObjects()
		{
			return Get();
		}

		/// <summary>
		/// The wrapper exists only when a project is open and ColumnLines reports a selected line;
		/// otherwise the sequence is empty.
		/// </summary>
		private static IEnumerable<UIGridline> Get()
		{
			//Get wrappers
            UIGridline wrap = ( CS.Controller.IsProjectOpen && CS.Controller.Project.ColumnLines.GridLineSelected ) ? new UIGridline( CS.Controller.Project.ColumnLines.SelectedGridLine ) : null;

			return ( wrap != null ) ? new[] { wrap } : Enumerable.Empty<UIGridline>();
		}

		public override void OnObjectsModified()
		{
			//Modify the line
			if ( Objects.Any() )
			{
				// Only the first object is used, which matches Get never producing more than one.
				UIGridline it = (UIGridline)Objects.ElementAt( 0 );
				CS.Controller.ModifyColumnLine( it.WrappedGridline, it.ModifiedGridline );
			}

			//Perform normal method
			base.OnObjectsModified();
		}
	}
}
