using System.ComponentModel;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Management.ViewModels.View
{
    /// <summary>
    /// View model for the location of a point (a vertex, an area's center, a bar). The point is not
    /// altered: an edited coordinate goes to a template vertex that the owner reads back and sends on.
    /// </summary>
    public class UILocation : UIObject
    {
        private readonly IPoint3D mOriginal;
        private readonly string mName;

        /// <param name="point">The point to wrap.</param>
        /// <param name="name">The category its coordinates are shown under.</param>
        public UILocation( IPoint3D point, string name )
        {
            mOriginal = point;
            mName = name;
        }

        [ Description( "The X coordinate." ), DisplayName( "X" ), Units( ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.ANY_VALUE ) ]
        public double X
        {
            get { return Template != null ? Template.X : mOriginal.X; }
            set { MakeTemplate().X = value; }
        }

        [ Description( "The Y coordinate." ), DisplayName( "Y" ), Units( ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.ANY_VALUE ) ]
        public double Y
        {
            get { return Template != null ? Template.Y : mOriginal.Y; }
            set { MakeTemplate().Y = value; }
        }

        /// <summary>
        /// The moved point, or null while no coordinate was edited. A wrapped vertex is copied, so
        /// the template keeps its name.
        /// </summary>
        [ Browsable( false ) ]
        public Vertex Template { get; set; }

        public override string Category( string propertyName )
        {
            return mName;
        }

        private Vertex MakeTemplate()
        {
            return Template ?? ( Template = mOriginal is Vertex v ? new Vertex( v ) : new Vertex( mName, mOriginal ) );
        }
    }
}
