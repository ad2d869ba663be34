/*
 * Property-grid view models for a concrete boundary area and for a single vertex. Both follow the
 * same edit pattern: getters read the wrapped model object, and a setter stores an edited copy in
 * Template only when the new value differs from the current one, leaving the wrapped object as is.
 * UIArea also exposes child wrappers for its center location and its mesh settings. It decides
 * which shape properties are visible from the area type. It locks the hole flag by testing the
 * area against the other areas in the project model. UIVertex merges a pending name edit with a
 * pending edit from its location wrapper.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

using IXRARIX.ConcreteSection.Management.ViewModels.View;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;
using IXRARIX.Core.Geometry;
using Reflection = IXRARIX.Core.Utility.Reflection;

using IXRARIX.Data;



namespace IXRARIX.ConcreteSection.Management.ViewModels.Model
{

    [DisplayName("Concrete Boundary")]
    public class UIArea : UIObject
    {

        Area mOriginal;
        Area mTemplate;
        /// <summary>
        /// Created once from the area's mesh and kept for the life of this wrapper; UpdateMesh
        /// refreshes it rather than replacing it.
        /// </summary>
        readonly UIMeshSettings mUIMesh;

        List<string> mSpanDirection = new List<string>();
        UILocation mUILocation;

        public UIArea(Area a)
        {
            Debugging.AssertObject(a, "area sent to UIArea");
            mOriginal = a;
            mUIMesh = new UIMeshSettings(mOriginal.Mesh);

            // Areas without a stored center get a new vertex at the centroid, so the location
            // wrapper always has a point to show; that vertex is not attached to the area here.
            Vertex center = mOriginal.Center;
            if (center == null)
            {
                center = new Vertex("Center", mOriginal.Centroid);
            }
            mUILocation = new UILocation(center, "Center");
            mTemplate = null;
        }


        #region Basic Properties
        [Description("Enter a descriptive name for the concrete boundary.  Good names make it easier to keep track of results."), Category("General")]
        public string Name
        {
            get
            {
                return mOriginal.Name;
            }
            set
            {
                // Clearing first means that setting the value it already has discards any pending
                // edit; a template exists only after a setter that actually changed something, and
                // it holds only that one change.
                mTemplate = null;
                if (value != Name)
                {
                    mTemplate = new Area(mOriginal);
                    mTemplate.Name = value;
                }
            }
        }

        [Category("General")]
        [DisplayName("Hole?")]
        [Description("Is this boundary to be treated as a hole?")]
        [Reflection.BooleanText("Yes", "No")]
        public bool IsHole
        {
            get
            {
                return mOriginal.IsHole;
            }
            set
            {
                mTemplate = null;
                if (value != IsHole)
                {
                    mTemplate = new Area(mOriginal);
                    mTemplate.IsHole = value;
                }
            }
        }


        /// <summary>
        /// Finds a vertex of this area by comparing each vertex's ToString text with the given
        /// string; returns false with a null vertex when none matches, and takes the first one on
        /// duplicates.
        /// </summary>
        bool TryParse(string value, out Vertex vert)
        {
            vert = mOriginal.Vertices.FirstOrDefault(v => v.ToString() == value);
            return vert != null;
        }

        #endregion

        #region Dimension
        [Category("Boundary Size & Shape")]
        [DisplayName("Shape Type")]
        [Description("The shape of the concrete boundary.")]
        public Area.AreaType Type
        {
            get
            {
                return mOriginal.Type;
            }
        }

        [DisplayName("Height")]
        [Description("Hight of the concrete boundary in the global Y direction.")]
        [Reflection.Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        [Category("Boundary Size & Shape")]
        public double Height
        {
            get
            {
                return mOriginal.Height;
            }
            set
            {
                mTemplate = null;
                // Compared with DoubleUtility.Equals instead of ==, so a value that matches the
                // current height by that test makes no template.
                if (!DoubleUtility.Equals(value, Height))
                {
                    mTemplate = new Area(mOriginal);
                    mTemplate.Height = value;
                }
            }
        }

        [DisplayName("Width")]
        [Description("Width of the concrete boundary in the global X direction.")]
        [Reflection.Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        [Category("Boundary Size & Shape")]
        public double Width
        {
            get
            {
                return mOriginal.Width;
            }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(value, Width))
                {
                    mTemplate = new Area(mOriginal);
                    mTemplate.Width = value;
                }
            }
        }

        [Category("Boundary Size & Shape")]
        [Description("Radius of the concrete boundary.")]
        [Reflection.Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        [DisplayName("Radius")]
        public double Radius
        {
            get
            {
                return mOriginal.Radius;
            }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(value, Radius))
                {
                    mTemplate = new Area(mOriginal);
                    mTemplate.Radius = value;
                }
            }
        }

        [Category("Boundary Size & Shape")]
        [DisplayName("Side Length")]
        [Description("Single side length of the polygon boundary.")]
        [Reflection.Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double SideLength
        {
            get
            {
                // Side length of a regular polygon, treating Radius as the distance from center to
                // each corner: 2·R·sin(π/n). For R = 100 and n = 6, sin(π/6) = 0.5 gives 100; for
                // n = 4 it gives about 141.4. Other shape types, and counts of two or fewer,
                // report 0.
                if (mOriginal.Type == Area.AreaType.EqualSidedPolygon && mOriginal.SideCount > 2)
                {
                    double internalAngle = Math.PI / mOriginal.SideCount;
                    return 2 * mOriginal.Radius * Math.Sin(internalAngle);
                }
                else
                {
                    return 0;
                }
            }
            set
            {
                mTemplate = null;
                // The inverse of the getter, R = s / (2·sin(π/n)), so a side of 100 on a hexagon
                // asks for radius 100. For any other shape type the value is ignored and no
                // template is made.
                if (mOriginal.Type == Area.AreaType.EqualSidedPolygon && mOriginal.SideCount > 2)
                {
                    double internalAngle = Math.PI / mOriginal.SideCount;
                    double newRadius = value / (2 * Math.Sin(internalAngle));

                    if (!DoubleUtility.Equals(newRadius, Radius))
                    {
                        mTemplate = new Area(mOriginal);
                        mTemplate.Radius = newRadius;
                    }
                }
            }
        }

        [DisplayName("Sides")]
        [Description("Number of sides the polyhon has.")]
        [Reflection.IntValueRange(10, 3)]
        [Category("Boundary Size & Shape")]
        public int Sides
        {
            get
            {
                return mOriginal.SideCount;
            }
            set
            {
                mTemplate = null;
                // The integer count is compared through DoubleUtility.Equals, like the double
                // properties.
                if (!DoubleUtility.Equals(value, Sides))
                {
                    mTemplate = new Area(mOriginal);
                    mTemplate.SideCount = value;
                }
            }
        }

        [DisplayName("Theta")]
        [Description("Rotation angle for the local coordiante system of the polygon.")]
        [Reflection.Units(ETUnit.ANGLE_UNIT, ETUnitRange.ANY_VALUE)]
        [Reflection.IntValueRange(10, 3)]
        [Category("Boundary Size & Shape")]
        public double Theta
        {
            get
            {
                return mOriginal.Theta;
            }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(value, Theta))
                {
                    mTemplate = new Area(mOriginal);
                    mTemplate.Theta = value;
                }
            }
        }
        #endregion

        #region Sub Objects
        public UILocation Location
        {
            get { return mUILocation; }
        }

        public UIMeshSettings MeshSettings
        {
            get { return mUIMesh; }
        }
        #endregion


        #region Information
        [Category("Information")]
        [DisplayName("Gross Area")]
        [Description("Shows the gross area of the selected area.")]
        [Reflection.Units(ETUnit.AREA_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double GrossArea
        {
            get
            {
                return mOriginal.NetArea;
            }
        }

        [Category("Information")]
        [DisplayName("Centroid")]
        [Description("Shows the centroid of the selected area.")]
        [Reflection.Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.ANY_VALUE)]
        public string Centroid
        {
            get
            {
                IPoint3D p = mOriginal.Centroid;
                // Each coordinate is formatted in the small length unit, with the unit label
                // appended only after Z, so the three numbers share one label.
                return $"({Unit.show(ETUnit.LENGTH_SMALL_UNIT, p.X, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT)}, {Unit.show(ETUnit.LENGTH_SMALL_UNIT, p.Y, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT)}, {Unit.show(ETUnit.LENGTH_SMALL_UNIT, p.Z, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT)})";
            }
        }

        #endregion



        #region Hidden
        [Browsable(false)]
        public Area WrappedArea
        {
            get
            {
                return mOriginal;
            }
        }

        [Browsable(false)]
        public Area Template
        {
            get
            {
                return mTemplate;
            }
        }

        /// <summary>
        /// Only the wrapped area changes; the location and mesh wrappers built in the constructor,
        /// and any pending template, are kept.
        /// </summary>
        public void Update(Area area)
        {
            mOriginal = area;
        }

        public void UpdateMesh(MeshSettings mesh)
        {
            // Unlike the property setters, this writes straight into the wrapped area and then
            // refreshes the mesh wrapper to match.
            mOriginal.Mesh = mesh;
            mUIMesh.Update(mesh);
        }
        #endregion


        [Browsable(false)]
        public Vertex TemplateCenter
        {
            get
            {
                // Returns the location wrapper's pending center vertex, or null when it has none.
                if (mUILocation.Template != null)
                {
                    return mUILocation.Template;
                }
                return null;
            }
        }

        /// <summary>
        /// Clears the area and mesh templates; the location wrapper's template is left as it is.
        /// </summary>
        public void ClearTemplates()
        {
            mTemplate = null;
            mUIMesh.Template = null;
        }

        #region IPropertyReadOnly Members

        public override bool IsPropertyReadOnly(string propertyName)
        {
            if (propertyName == "IsHole")
            {

                // The hole flag is locked when any other solid area's outside boundary contains
                // this area's outside boundary. Areas are matched by ID, which keeps this area out
                // of the test.
                if (CS.Controller.Project.Model.Areas.Any(a => a.ID != mOriginal.ID && !a.IsHole &&  a.OutsideBoundary.IsPolygonContained(mOriginal.OutsideBoundary, true)))
                {
                    return true;
                }

                // A solid area is also locked when HitTest reports AREA_HIT for any of its points
                // against some other area.
                if (!mOriginal.IsHole)
                {
                    if (mOriginal.Any(v => CS.Controller.Project.Model.Areas.FirstOrDefault(a => a.ID != mOriginal.ID && a.HitTest(v) == ETAreaHit.AREA_HIT) != null))
                    {
                        return true;
                    }
                }

                return false;
            }

            return base.IsPropertyReadOnly(propertyName);
        }



        #endregion

        #region IPropertyVisible Members

        public override bool Visible(string propertyName, string categoryName)
        {

            // Holes hide the analysis and loading categories, whatever the property.
            if (categoryName == "Analysis Info." || categoryName == "Loading")
            {
                if (IsHole)
                {
                    return false;
                }
            }

            // Shape properties are shown only for the area types that use them: Width and Height
            // for rectangles, Radius for circles and polygons, Sides and SideLength for polygons,
            // Theta for polygons and rectangles, and Location for every type but a user-drawn
            // vertex list.
            if (propertyName == "Width" || propertyName == "Height")
            {
                return Type == Area.AreaType.Rectangle;
            }
            if (propertyName == "Radius")
            {
                return Type == Area.AreaType.Circle || Type == Area.AreaType.EqualSidedPolygon;
            }

            if (propertyName == "Location")
            {
                return Type != Area.AreaType.CustomizedVertexList;
            }
            if (propertyName == "SideLength")
            {
                return Type == Area.AreaType.EqualSidedPolygon;
            }
            if (propertyName == "Sides")
            {
                return Type == Area.AreaType.EqualSidedPolygon;
            }

            if (propertyName == "Theta")
            {
                return Type == Area.AreaType.EqualSidedPolygon || Type == Area.AreaType.Rectangle;
            }
            // Mesh settings are shown only for solid areas.
            if(propertyName == "MeshSettings")
            {
                return !IsHole;
            }

            return base.Visible(propertyName, categoryName);
        }



        #endregion


        #region IEnumConverter Members
        /// <summary>
        /// Display labels for the Type property, handed out by EnumConverter so the grid shows
        /// names such as Polygon instead of the enum member names; other properties get null.
        /// </summary>
        public static Dictionary<string, Enum> mShapeMap = new Dictionary<string, Enum>()
        {
            {"User Drawn",Area.AreaType.CustomizedVertexList},
            {"Rectangle",Area.AreaType.Rectangle},
            {"Circle",Area.AreaType.Circle},
            {"Polygon",Area.AreaType.EqualSidedPolygon}
        };
        public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
        {
            if (propertyName == "Type")
            {
                return mShapeMap;
            }

            return null;
        }
        #endregion
    }



    [DisplayName("Vertex")]
    public class UIVertex : UIObject
    {
        Vertex mWrappedVertex;
        /// <summary>
        /// Pending edited copy of the vertex, either from a Name change or adopted from the
        /// location wrapper's template.
        /// </summary>
        Vertex mTemplate;

        UILocation mLocation;

        public UIVertex(Vertex v)
        {
            mWrappedVertex = v;
            mTemplate = null;
            mLocation = new UILocation(v, "Vertex");
        }

        #region Public Member Functions

        [Category("General")]
        public string Name
        {
            get
            {
                return mWrappedVertex.Name;
            }
            set
            {
                // Setting a name drops any template adopted from the location. The new copy starts
                // from the wrapped vertex, so it carries only the name change while the location
                // wrapper keeps its own pending template.
                mTemplate = null;
                if (value != Name)
                {
                    mTemplate = new Vertex(mWrappedVertex);
                    mTemplate.Name = value;
                }
            }
        }


        public UILocation Location
        {
            get { return mLocation; }
        }
        #endregion

        #region Hidden
        [Browsable(false)]
        public Vertex WrappedVertex
        {
            get
            {
                return mWrappedVertex;
            }
        }

        [Browsable(false)]
        public Vertex Template
        {
            get
            {
                // A pending name edit takes priority; the location's template is adopted only when
                // there is none. Once adopted, it stays in mTemplate until ClearTemplates, even if
                // the location's own template is cleared.
                if (mTemplate == null && mLocation.Template != null)
                {
                    mTemplate = mLocation.Template;
                }

                return mTemplate;
            }
        }



        #endregion


        public void ClearTemplates()
        {
            // Clears both the name edit and the location's pending template, so the Template
            // getter returns null afterwards.
            mTemplate = null;
            mLocation.Template = null;
        }
    }
}
