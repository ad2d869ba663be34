using System;
using System.Collections.Generic;
using System.ComponentModel;
using IXRARIX.Data.UI;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Model
{
    /// <summary>
    /// Edits a copy of a column line. The original is only read, for comparison, direction and
    /// lookups.
    /// </summary>
    [DisplayName("Column Line")]
    public class UIGridline : IXRARIX.Data.UIObject
    {
		private IXRARIX.Data.UI.ColumnLineXY mOriginal;
        private IXRARIX.Data.UI.ColumnLineXY mTemplate;

        /// <summary>
        /// Constructor for this view model element. The output gridline is initialized from the input gridline which is not altered.
        /// </summary>
        /// <param name="gl">The gridline to edit.</param>
        public UIGridline( IXRARIX.Data.UI.ColumnLineXY gl ) 
        {
				IXRARIX.Core.Utility.Debugging.AssertObject( gl, "gridline sent to UIGridline" );
				mOriginal = gl;
				// Edits go to the clone, so the caller can apply ModifiedGridline or drop it
				// without side effects.
				mTemplate = gl.clone();
        }

        [ Description( "Enter a name for the gridline." ), Category( "General" ), DisplayName( "Name" )]
        public string Name
        {
            get
            {
                return mTemplate.Label;
            }
            set
            {
                if ( value != Name )
                {
                    mTemplate.Label = value;
                }
            }
        }

        [ Category( "Position" ), DisplayName( "X Coordinate" ), Description( "The X coordinate of this vertical column line." ), Units( ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.ANY_VALUE ) ]
        public double X
        {
            get
            {
                return mTemplate.X;
            }
            set
            {
                if ( !DoubleUtility.Equals( value, X ) )
                {
                    // Both ends move together so the line keeps its direction; only X changes.
                    // Point3D is built from two arguments here.
                    mTemplate.StartPos = new IXRARIX.Core.Geometry.Point3D( value, mTemplate.StartPos.Y );
				    mTemplate.EndPos   = new IXRARIX.Core.Geometry.Point3D( value, mTemplate.EndPos.Y );
				}
            }
        }

        [ Description( "The Y coordinate of this horizontal column line." ), Units( ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.ANY_VALUE ), Category( "Position" ), DisplayName( "Y Coordinate" ) ]
        public double Y
        {
            get
            {
                return mTemplate.Y;
            }
            set
            {
                if ( !DoubleUtility.Equals( value, Y ) )
                {
                    // Same as X: both ends move so the line stays parallel, only Y changes.
                    mTemplate.StartPos = new IXRARIX.Core.Geometry.Point3D( mTemplate.StartPos.X, value );
				    mTemplate.EndPos   = new IXRARIX.Core.Geometry.Point3D( mTemplate.EndPos.X, value );
                }
            }
        }

        [ Browsable( false ) ]
        public IXRARIX.Data.UI.ColumnLineXY ModifiedGridline
        {
            get
            {
                return mTemplate;
            }
        }

        [ Browsable( false ) ]
        public IXRARIX.Data.UI.ColumnLineXY WrappedGridline
        {
            get
            {
                return mOriginal;
            }
        }

        [ Browsable( false ) ]
        public bool HasChanged
        {
            get
            {
                // Return true if either the label has changed or
                // there is any distance between the tow start points
                return ( ( mTemplate.Label != mOriginal.Label ) ||
                         ( DoubleUtility.NotZero( mTemplate.StartPos.DistanceSquaredTo( mOriginal.StartPos ) ) ) );
            }
        }

        // We are going to have different fields depending on the selected orientation
        public override bool Visible( string propertyName, string categoryName )
        {
            if ( propertyName == "X" ) // show positions in y direction
            {
					// Only the coordinate that fixes the line's position is shown, chosen by the
					// original direction, which this view never edits.
					return ( mOriginal.Direction == IXRARIX.Data.UI.ColumnLineXY.ETGridLineXYDir.Y );
            }

            if ( propertyName == "Y" ) // show positions in x direction
            {
					return ( mOriginal.Direction == IXRARIX.Data.UI.ColumnLineXY.ETGridLineXYDir.X );
            }

            return base.Visible( propertyName, categoryName );
        }

        public override bool IsPropertyReadOnly( String propertyName )
        {
            return base.IsPropertyReadOnly( propertyName );
        }

		/// <summary>
		/// Determine whether the data in the objects allows us to call this a valid column line
		/// </summary>
		/// <returns>Error message if there are issues with the data</returns>
		public string IsValid()
		{
			// Validates the edited copy against every other project line. The original is taken
			// out of the list so the line is not checked against itself.
			List<IXRARIX.Data.UI.ColumnLineXY> otherLines = CS.Controller.Project.ColumnLines.GridLines;
			otherLines.Remove( mOriginal );
			
			return mTemplate.IsValid( otherLines );
		}
    }
}
