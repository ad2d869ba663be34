/*
 * Exposes the project's coordinate system as a string combo-box property on the inspector. A fixed
 * table maps each DefaultCoordinateSystem value to its label. Reading translates the criteria's
 * enum to a label, falling back to Cartesian without a project. Writing goes the other way: it
 * copies the criteria, sets the chosen system, sends the old/new pair to the controller, then
 * calls the registered callback.
 */
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using System;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Inspectors.Model
{
	using global::Inspectors;

	public class CoordinateProperty : IXRARIXPropertyInfo
	{
		/// <summary>
		/// Starts as a no-op, so SetValue can call it safely before SetModifiedDelegate has run.
		/// </summary>
		Action mOnModified = () => { };
		public void SetModifiedDelegate(Action a)
		{
			// The action is passed through AssertObject before it replaces the default.
			a.AssertObject( "action passed to CoordinateProperty" );
			mOnModified = a;
		}

		public bool IsDialogControl
		{
			get { return false; }
		}

		public bool IsStringComboBox
		{
			get { return true; }
		}

		public bool HasUnits
		{
			get { return false; }
		}

		/// <summary>
		/// Text is never parsed here. The error is always set and 0 returned, because the value is
		/// chosen from StringDropDownOptions instead.
		/// </summary>
		public double Parse( string var, out string error )
		{
			error = "Not a double";
			return 0;
		}

		public string UnitLabel
		{
			get { return null; }
		}

		public IntValueRange IntRange
		{
			get { return null; }
		}

		public Type PropertyType
		{
			get { return typeof( String ); }
		}

		public string ID
		{
			get { return "CoordinateSystem"; }
		}

		/// <summary>
		/// Always false, so this property never counts as the same as another property.
		/// </summary>
		public bool IsSameProperty( IXRARIXPropertyInfo otherProp )
		{
			return false;
		}

		public string DisplayName
		{
			get { return "System"; }
		}

		public string Description
		{
			get { return "Choose the coordinate system to use for your data."; }
		}

		public string Category
		{
			get { return "Location"; }
		}

		public bool IsPropertyReadOnly
		{
			get { return false; }
		}

		const string cCartesian = "Cartesian";
		const string cPolarX = "Polar X";
		const string cPolarY = "Polar Y";
		const string cPolarZ = "Polar Z";
		const string cSpherical = "Spherical";

		/// <summary>
		/// This is the single source for both the drop-down labels and the enum-to-label conversion
		/// in both directions.
		/// </summary>
		static IReadOnlyDictionary<DefaultCoordinateSystem, string> mOptions = new Dictionary<DefaultCoordinateSystem, string>()
		{
			{ DefaultCoordinateSystem.Cartesian, cCartesian },
			{ DefaultCoordinateSystem.PolarX, cPolarX },
			{ DefaultCoordinateSystem.PolarY, cPolarY },
			{ DefaultCoordinateSystem.PolarZ, cPolarZ },
			{ DefaultCoordinateSystem.Spherical, cSpherical },
		};

		public IReadOnlyDictionary<string, Enum> DropDownOptions
		{
			get { return null; }
		}

		public IReadOnlyList<string> StringDropDownOptions
		{
			get
			{
				return mOptions.Values.ToList();
			}
		}

		//Properties
		public bool IsVisible
		{
			get { return true; }
		}

		public void ShowDialog()
		{
			//Does nothing
		}

		public string DisplayBoolean()
		{
			return null;
		}

		public object GetValue()
		{
			return GetRawValue();
		}

		public object GetRawValue()
		{
			if ( CS.Controller.IsProjectOpen )
			{
				var current = CS.Controller.Project.Criteria.CoordinateSystem;
				// The indexer throws if the criteria holds a system that is not in mOptions.
				return mOptions[current];
			}
			return mOptions[DefaultCoordinateSystem.Cartesian];
		}

		public void SetValue( object value )
		{
			if( CS.Controller.IsProjectOpen )
			{
				var oldCriteria = CS.Controller.Project.Criteria;
				var newCriteria = new Data.Criteria( oldCriteria );
				// The label is turned back into its enum by matching the text, so "Polar Y"
				// becomes DefaultCoordinateSystem.PolarY. Single throws if the text matches no
				// label.
				var wantedCoordinate = mOptions.Single( e => e.Value == value.ToString() ).Key;
				newCriteria.CoordinateSystem = wantedCoordinate;
				// The criteria is never edited in place. A copy is changed, and the old and new
				// instances go to the controller together.
				CS.Controller.ModifyCriteria(oldCriteria, newCriteria);
				mOnModified();
			}
		}
	}
}
