using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Serialization;
using IXRARIX.Data;
using IXRARIX.Core.Geometry;
using IXRARIX.UI.ControllerWPF;
using IXRARIX.Core.Units;
using IXRARIX.Data.Management;
using System.ComponentModel;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.UI.Graphics.Grids
{
    /// <summary> 
    /// Makes the grid inspector cleaner
    /// </summary> 
    public class UIGrid : UIObject
    {
        /// <summary>
        /// Largest number of grid points allowed in a grid
        /// </summary>
        private const double MAX_POINTS = 500000.0;

        /// <summary> 
        /// Notifies the controller manager to update the viewers
        /// </summary> 
        private readonly Action UpdateView;

        /// <summary>
        /// The current grid object we are viewing
        /// </summary>
        private BaseGrid currentGrid;

        /// <summary>
        /// Subclass for the cartesian gridline set
        /// </summary>
        private UIGrid.CartesianInspector cartesianInspector;

        /// <summary>
        /// Subclass for the polar gridline set
        /// </summary>
        private UIGrid.PolarInspector polarInspector;

        /// <summary>
        /// Subclass for the spherical gridline set
        /// </summary>
        private UIGrid.SphericalInspector sphericalInspector;

        /// <summary>
        /// Subclass for the irregular xyz gridline set
        /// </summary>
        private UIGrid.IrregularInspector irregularXyzInspector;

        /// <summary> 
        /// Reference to the controller
        /// </summary>
        [Browsable(false)]
        public static IController Controller { get; } = null;

        /// <summary>
        /// Hide the properties that do not apply to the current grid
        /// </summary>
        private bool limitedView;

        /// <summary> 
        /// Grid pointer for the display graphic grid to appear on this inspector at a given time
        /// </summary> 
        private BaseGrid GetCurrentGrid()
        {
            return currentGrid;
        }


        /// <summary> 
        /// Construct the inspector
        /// </summary> 
        public UIGrid(bool limitedView = false) : base()
        {
            this.limitedView = limitedView;

            // Init runs before the grid list is read so that the manager exists for the first
            // lookup.
            GridManager.Init();
            // With no grids this is null. Every property that needs a grid is then hidden by
            // Visible.
            currentGrid = GridManager.Manager.Grids.FirstOrDefault();

            OnChange();
        }

        /// <summary>
        /// Refresh the grids
        /// </summary>
        public void OnChange()
        {
            //Assign the currentGrid if it is not previously assigned
            if (currentGrid == null)
                currentGrid = GridManager.Manager.Grids.FirstOrDefault();

            //If the currentGrid is not contained in the grid list, reassign
            else if (!GridManager.Manager.Grids.Contains(currentGrid))
                currentGrid = GridManager.Manager.Grids.FirstOrDefault();

            // Rebuilds the categories because the grid type, and with it the set of shown
            // properties, may have changed.
            InvalidateCategories();
        }

        /// <summary> 
        /// Inspects the material library manager
        /// </summary> 
        [DisplayName("Add or Remove")]
        [Description("Select the ellipsis button to bring up a dialog which allows you to add grids to the currently active list.")]
        [DialogControl]
        [Category("Grid Manager")]
        public string AddRemoveGridButton => "";

        /// <summary> 
        /// Retrieves the grid list for inspection.
        /// </summary> 
        [Description("Select the grids that you want displayed.")]
        [Category("Grid Manager")]
        [BooleanText("Shown", "Hidden")]
        [DisplayName("Visible Grids")]
        public Dictionary<string, bool> BoolList
        {
            get
            {
                // Keys are grid names. Dictionary.Add throws if two grids share a name.
                Dictionary<string, bool> bools = new Dictionary<string, bool>();

                //Iterate through grid list
                foreach (BaseGrid grid in GridManager.Manager.Grids)
                    bools.Add(grid.name(), grid.isVisible());

                return bools;
            }
        }

        /// <summary> 
        /// Shows or hides a grid when its entry in the visible grids list changes
        /// </summary> 
        public override void SetDynamicValue(string propertyName, string key, object value)
        {
            if (propertyName == "BoolList")
            {
                string gridName = key;
                // Takes the first grid with a matching name. A name with no match changes nothing
                // here but still reaches the base call.
                var c = GridManager.Manager.Grids.FirstOrDefault(g => g.name() == gridName);

                if (c != null)
                {
                    c.setVisibility((bool)value);

                    //A grid that is made visible becomes the grid to modify
                    if ((bool)value)
                        CurrentGrid = gridName;

                    UpdateView();
                }
            }

            base.SetDynamicValue(propertyName, key, value);
        }

        /// <summary> 
        /// Specifies the current grid we want to view.
        /// </summary> 
        [DisplayName("Modify Grid")]
        [Category("Grid Manager")]
        [Description("Select the grid whose properties are to be changed.")]
        [StringComboBox]
        public string CurrentGrid
        {
            get
            {
                if (currentGrid == null)
                    return null;

                //Print grid name
                return currentGrid.name();
            }
            set
            {
                // Grids are looked up by name, so the selection follows whatever grid the manager
                // returns for that name.
                var grid = GridManager.Manager.grid(value);

                // Selecting the grid already in use skips the category rebuild and the redraw.
                if (currentGrid != grid)
                {
                    currentGrid = grid;

                    InvalidateCategories();
                    UpdateView();
                }
            }
        }

        /// <summary> 
        /// Gets/sets the x-location of the current grid
        /// </summary> 
        [Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.ANY_VALUE)]
        [Category("Location")]
        [DisplayName("X-Location")]
        [Description("Offsets the current grid in the x-direction.")]
        public double XLocation
        {
            get
            {
                return currentGrid.origin()[0];
            }
            set
            {
                // An unchanged value returns early, so no change notice or redraw is raised.
                if (!DoubleUtility.Equals(value, currentGrid.origin()[0]))
                {
                    // The origin is rebuilt from its current value with only the X coordinate
                    // replaced, so Y and Z are kept.
                    Point3D pt = new Point3D(currentGrid.origin());
                    pt[0] = value;
                    currentGrid.setOrigin(pt);
                    // Raising the change on CurrentGrid rather than XLocation prompts the
                    // inspector to refresh the entry for the grid being edited.
                    OnPropertyChanged("CurrentGrid");
                    UpdateView();
                }
            }
        }

        /// <summary> 
        /// Gets/sets the y-location of the current grid
        /// </summary> 
        [DisplayName("Y-Location")]
        [Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.ANY_VALUE)]
        [Category("Location")]
        [Description("Offsets the current grid in the y-direction.")]
        public double YLocation
        {
            get
            {
                return currentGrid.origin()[1];
            }
            set
            {
                if (!DoubleUtility.Equals(value, currentGrid.origin()[1]))
                {
                    // Only the Y coordinate is replaced; X and Z come from the current origin.
                    Point3D pt = new Point3D(currentGrid.origin());
                    pt[1] = value;
                    currentGrid.setOrigin(pt);
                    OnPropertyChanged("CurrentGrid");
                    UpdateView();
                }
            }
        }

        /// <summary> 
        /// Gets/sets the z-location of the current grid
        /// </summary> 
        [DisplayName("Z-Location")]
        [Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.ANY_VALUE)]
        [Description("Offsets the current grid in the z-direction.")]
        [Category("Location")]
        public double ZLocation
        {
            get
            {
                return currentGrid.origin()[2];
            }
            set
            {
                if (!DoubleUtility.Equals(value, currentGrid.origin()[2]))
                {
                    // Only the Z coordinate is replaced; X and Y come from the current origin.
                    Point3D pt = new Point3D(currentGrid.origin());
                    pt[2] = value;
                    currentGrid.setOrigin(pt);
                    OnPropertyChanged("CurrentGrid");
                    UpdateView();
                }
            }
        }

        /// <summary> 
        /// Gets/sets the x-orientation of the current grid. Orientation is reset for spherical grids
        /// </summary> 
        [DisplayName("X-Orientation")]
        [Units(ETUnit.ANGLE_UNIT, ETUnitRange.ANY_VALUE)]
        [Category("Orientation")]
        [Description("Rotate the current grid about the x-axis.")]
        public double XRotation
        {
            get
            {
                return currentGrid.rotation()[0];
            }
            set
            {
                if (!DoubleUtility.Equals(value, currentGrid.rotation()[0]))
                {
                    // The rotation is rebuilt from all three current angles, so changing one axis
                    // keeps the other two.
                    Point3D pt = new Point3D(currentGrid.rotation());
                    pt[0] = value;
                    currentGrid.setRotationUsingAngles(pt);
                    OnPropertyChanged("CurrentGrid");
                    UpdateView();
                }
            }
        }


        /// <summary> 
        /// Gets/sets the y-orientation of the current grid. Orientation is reset for spherical grids
        /// </summary> 
        [DisplayName("Y-Orientation")]
        [Units(ETUnit.ANGLE_UNIT, ETUnitRange.ANY_VALUE)]
        [Category("Orientation")]
        [Description("Rotate the current grid about the y-axis.")]
        public double YRotation
        {
            get
            {
                return currentGrid.rotation()[1];
            }
            set
            {
                if (!DoubleUtility.Equals(value, currentGrid.rotation()[1]))
                {
                    // Only the Y angle changes; the X and Z angles are passed back unchanged.
                    Point3D pt = new Point3D(currentGrid.rotation());
                    pt[1] = value;
                    currentGrid.setRotationUsingAngles(pt);
                    OnPropertyChanged("CurrentGrid");
                    UpdateView();
                }
            }
        }

        /// <summary> 
        /// Gets/sets the z-orientation of the current grid. Orientation is reset for spherical grids
        /// </summary> 
        [DisplayName("Z-Orientation")]
        [Units(ETUnit.ANGLE_UNIT, ETUnitRange.ANY_VALUE)]
        [Category("Orientation")]
        [Description("Rotate the current grid about the z-axis.")]
        public double ZRotation
        {
            get
            {
                return currentGrid.rotation()[2];
            }
            set
            {
                if (!DoubleUtility.Equals(value, currentGrid.rotation()[2]))
                {
                    // Only the Z angle changes; the X and Y angles are passed back unchanged.
                    Point3D pt = new Point3D(currentGrid.rotation());
                    pt[2] = value;
                    currentGrid.setRotationUsingAngles(pt);
                    OnPropertyChanged("CurrentGrid");
                    UpdateView();
                }
            }
        }

        /// <summary>
        /// Used to access specific attributes of the current grid 
        /// </summary>
        
        public UIObject SpecialInsector
        {
            get
            {
                //Nothing to do if there is no current grid
                if (currentGrid == null)
                    return null;


                // Each grid type maps to one sub-inspector, and all four irregular types share
                // one. A type not listed returns null.
                switch (currentGrid.m_type)
                {
                    //Polar grids
                    case BaseGrid.ETGraphicGridType.POLAR_GRAPHIC_GRID:
                        return polarInspector;

                    //Spherical inspector
                    case BaseGrid.ETGraphicGridType.SPHERICAL_GRAPHIC_GRID:
                        return sphericalInspector;

                    //Irregular gridlines
                    case BaseGrid.ETGraphicGridType.IRREGULAR_XY_GRAPHIC_GRID:
                    case BaseGrid.ETGraphicGridType.IRREGULAR_YZ_GRAPHIC_GRID:
                    case BaseGrid.ETGraphicGridType.IRREGULAR_ZX_GRAPHIC_GRID:
                    case BaseGrid.ETGraphicGridType.IRREGULAR_CUBE_GRAPHIC_GRID:
                        return irregularXyzInspector;

                    //Display cartesian plane for XY, YZ, ZX, xyz, and X/Y/Z plane grids
                    case BaseGrid.ETGraphicGridType.XY_PLANE_GRID:
                    case BaseGrid.ETGraphicGridType.YZ_PLANE_GRID:
                    case BaseGrid.ETGraphicGridType.ZX_PLANE_GRID:
                    case BaseGrid.ETGraphicGridType.LINE_X_GRAPHIC_GRID:
                    case BaseGrid.ETGraphicGridType.LINE_Y_GRAPHIC_GRID:
                    case BaseGrid.ETGraphicGridType.LINE_Z_GRAPHIC_GRID:
                    case BaseGrid.ETGraphicGridType.CUBE_GRAPHIC_GRID:
                        return cartesianInspector;
                }
                return null;
            }
        }

        /// <summary>
        /// Used to generate a string list of grids our current grid could become
        /// </summary>
        public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
        {
            if (propertyName == "CurrentGrid")
            {
                //Linq magic below, we are grabbing the gridlist and then getting the name of each one
                //Then we take that clump of names and convert it into a list
                return GridManager.Manager.Grids.Select(g => g.name()).ToList();
            }

            // Other properties get an empty list rather than null.
            return new List<string>();
        }

        /// <summary> 
        /// Manages the dialog boxes that pop up. This is where you build the dynamic dialogs
        /// </summary> 
        public override void ShowDialog(string propertyName)
        {
            if (propertyName == "AddRemoveGridButton")
            {
                //Store grid count before the editor box opens
                int count = GridManager.Manager.gridCount();

                //Get grids the user wants to inspect and set them to visible
                AddRemoveGrids addGrids = new AddRemoveGrids(this.limitedView);
                bool? result = addGrids.ShowDialog();

                // A cancelled or closed dialog (false or null) leaves the selection and the view
                // untouched.
                if (result == true)
                {
                    int newCount = GridManager.Manager.gridCount();
                    StringDropDownOptions("CurrentGrid");

                    //If the current grid was removed or grids were added, select the last grid
                    if (currentGrid == null || GridManager.Manager.grid(currentGrid.name()) == null || newCount > count)
                        currentGrid = GridManager.Manager.Grids.LastOrDefault();

                    InvalidateCategories();
                    UpdateView();
                }
            }
        }

        /// <summary>
        /// Controls the visible properties per category
        /// </summary>
        public override bool Visible(string propertyName, string categoryName)
        {
            bool visible = true;
            bool hasGrid = currentGrid != null;

            // Properties not listed here, such as the grid manager entries, are always shown.
            switch (propertyName)
            {
                //Need a grid and are hidden in the limited view
                case "ZLocation":
                case "XRotation":
                case "YRotation":
                    // The limited view keeps only the in-plane placement: X and Y location and
                    // rotation about Z.
                    visible = !limitedView && hasGrid;
                    break;

                //Need a grid
                case "XLocation":
                case "YLocation":
                case "ZRotation":
                case "CurrentGrid":
                    visible = hasGrid;
                    break;
            }

            return visible;
        }

        /// <summary>
        ///  Inspector used to specify advanced properties of a cartesian gridline set.
        /// </summary>
        private class CartesianInspector : UIObject
        {
            /// <summary> 
            /// Manages the cartesian grid inspector that is a subclass of the 
            /// parent grid inspector.
            /// </summary> 
            private UIGrid mInspector;

            /// <summary> 
            /// Gets/sets the x-spacing of the current grid.
            /// </summary> 
            [DisplayName("X-Spacing")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Spacing")]
            [Description("Sets the spacing for the grid points for the x-coordinate.")]
            public double XSpacing
            {
                get
                {
                    return mInspector.GetCurrentGrid().spacing()[0];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().spacing()[0]))
                    {
                        Point3D spacings = mInspector.GetCurrentGrid().spacing();
                        spacings[0] = value;

                        Point3D divisions = mInspector.GetCurrentGrid().divisions();

                        if (divisions[0] < 1)
                            divisions[0] = 1;

                        mInspector.GetCurrentGrid().setSpacing(spacings);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the y-spacing of the current grid.
            /// </summary> 
            [DisplayName("Y-Spacing")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Spacing")]
            [Description("Sets the spacing for the grid points for the y-coordinate.")]
            public double YSpacing
            {
                get
                {
                    return mInspector.GetCurrentGrid().spacing()[1];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().spacing()[1]))
                    {
                        Point3D spacings = mInspector.GetCurrentGrid().spacing();
                        spacings[1] = value;

                        Point3D divisions = mInspector.GetCurrentGrid().divisions();

                        if (divisions[1] < 1)
                            divisions[1] = 1;

                        mInspector.GetCurrentGrid().setSpacing(spacings);
                        mInspector.UpdateView();
                    }

                }
            }


            /// <summary> 
            /// Gets/sets the z-spacing of the current grid.
            /// </summary> 
            [DisplayName("Z-Spacing")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Spacing")]
            [Description("Sets the spacing for the grid points for the z-coordinate.")]
            public double ZSpacing
            {
                get
                {
                    return mInspector.GetCurrentGrid().spacing()[2];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().spacing()[2]))
                    {
                        Point3D spacings = mInspector.GetCurrentGrid().spacing();
                        spacings[2] = value;

                        Point3D divisions = mInspector.GetCurrentGrid().divisions();

                        if (divisions[2] < 1)
                            divisions[2] = 1;

                        mInspector.GetCurrentGrid().setDivisions(divisions);
                        mInspector.GetCurrentGrid().setSpacing(spacings);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the x-division of the current grid.
            /// </summary> 
            [DisplayName("X-Divisions")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grid lines in the x-direction.")]
            public double XExtents
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[0];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().extents()[0]))
                    {
                        Point3D pt = new Point3D(mInspector.GetCurrentGrid().divisions());

                        // Caps the product of the three division counts at MAX_POINTS. With Y =
                        // 100 and Z = 100, entering 80 (800,000 points) yields 500,000 / 10,000 =
                        // 50.
                        if (((value * pt[1]) * pt[2]) > MAX_POINTS)
                            value = MAX_POINTS / (pt[1] * pt[2]);

                        // The cast truncates toward zero, so a capped 33.3 becomes 33 and the
                        // total stays under the cap.
                        pt[0] = (int)value;

                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the y-division of the current grid.
            /// </summary> 
            [DisplayName("Y-Divisions")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grid lines in the y-direction.")]
            public double YExtents
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[1];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().extents()[1]))
                    {
                        Point3D pt = new Point3D(mInspector.GetCurrentGrid().divisions());

                        // Same cap as the X divisions, using the X and Z counts.
                        if (((value * pt[0]) * pt[2]) > MAX_POINTS)
                            value = MAX_POINTS / (pt[0] * pt[2]);

                        pt[1] = (int)value;

                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the z-division of the current grid.
            /// </summary> 
            [DisplayName("Z-Divisions")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grid lines in the z-direction.")]
            public double ZExtents
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[2];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().extents()[2]))
                    {
                        Point3D pt = new Point3D(mInspector.GetCurrentGrid().divisions());

                        // Same cap as the X divisions, using the X and Y counts.
                        if (((value * pt[0]) * pt[1]) > MAX_POINTS)
                            value = MAX_POINTS / (pt[0] * pt[1]);

                        pt[2] = (int)value;

                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }

            #region Visibility 

            /// <summary> 
            /// Shows the spacings and divisions of the directions the grid type has
            /// </summary> 
            public override bool Visible(string propertyName, string categoryName)
            {
                //Properties other than the spacings and divisions are always shown
                if (propertyName != "XSpacing" && propertyName != "XExtents" &&
                    propertyName != "YSpacing" && propertyName != "YExtents" &&
                    propertyName != "ZSpacing" && propertyName != "ZExtents")
                    return true;

                // A type not listed below shows none of the spacing or division properties.
                bool visible = false;

                //Only show the directions that the current grid type has
                switch (mInspector.GetCurrentGrid().m_type)
                {
                    // A plane grid shows only its two in-plane directions; here those are X and Z.
                    case BaseGrid.ETGraphicGridType.ZX_PLANE_GRID:
                        if (
                            propertyName == "XSpacing" ||
                            propertyName == "ZSpacing" ||
                            propertyName == "XExtents" ||
                            propertyName == "ZExtents"
                            )
                            visible = true;
                        break;

                    case BaseGrid.ETGraphicGridType.YZ_PLANE_GRID:
                        if (propertyName == "YSpacing" ||
                            propertyName == "ZSpacing" ||
                            propertyName == "YExtents" ||
                            propertyName == "ZExtents"
                            )
                            visible = true;
                        break;

                    // A line grid shows only its single direction.
                    case BaseGrid.ETGraphicGridType.LINE_Z_GRAPHIC_GRID:
                        if (propertyName == "ZSpacing" ||
                            propertyName == "ZExtents"
                            )
                            visible = true;
                        break;

                    case BaseGrid.ETGraphicGridType.LINE_Y_GRAPHIC_GRID:
                        if (propertyName == "YSpacing" ||
                            propertyName == "YExtents"
                            )
                            visible = true;
                        break;

                    case BaseGrid.ETGraphicGridType.LINE_X_GRAPHIC_GRID:
                        if (propertyName == "XSpacing" ||
                            propertyName == "XExtents"
                            )
                            visible = true;
                        break;

                    case BaseGrid.ETGraphicGridType.XY_PLANE_GRID:
                        if (propertyName == "XSpacing" ||
                            propertyName == "YSpacing" ||
                            propertyName == "XExtents" ||
                            propertyName == "YExtents"
                            )
                            visible = true;
                        break;

                    // A cube shows all three directions.
                    case BaseGrid.ETGraphicGridType.CUBE_GRAPHIC_GRID:
                        if (propertyName == "XSpacing" ||
                            propertyName == "YSpacing" ||
                            propertyName == "ZSpacing" ||
                            propertyName == "XExtents" ||
                            propertyName == "YExtents" ||
                            propertyName == "ZExtents"
                            )
                            visible = true;
                        break;
                }

                return visible;
            }

            #endregion
        }

        /// <summary> 
        /// Inspector used to specify advanced properties of a spherical gridline set.
        /// </summary> 
        private class SphericalInspector : UIObject
        {
            /// <summary> 
            /// The parent inspector
            /// </summary> 
            private UIGrid mInspector;

            /// <summary> 
            /// Gets/sets the radial spacing of the current grid.
            /// </summary> 
            [DisplayName("R-Spacing")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Spacing")]
            [Description("Sets the spacing for the grid points in the radial direction.")]
            public double RSpacing
            {
                get
                {
                    return mInspector.GetCurrentGrid().spacing()[0];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().spacing()[0]))
                    {
                        Point3D spacings = new Point3D(mInspector.GetCurrentGrid().spacing());
                        spacings[0] = value;

                        //Change the calculate the x-spacings and assign to grid
                        mInspector.GetCurrentGrid().setSpacing(spacings);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the theta spacing of the current grid.
            /// </summary> 
            [DisplayName("Theta-Spacing")]
            [Units(ETUnit.ANGLE_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Spacing")]
            [Description("Sets the angle for the grid points in the theta circumference coordinate.")]
            public double ThetaSpacing
            {
                get
                {
                    return mInspector.GetCurrentGrid().spacing()[1];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().spacing()[1]))
                    {
                        Point3D spacings = mInspector.GetCurrentGrid().spacing();

                        Point3D divisions = mInspector.GetCurrentGrid().divisions();

                        spacings[1] = value;

                        //Do not let the points run past a full circle
                        if ((spacings.Y * divisions.Y) > (2 * Math.PI))
                            spacings.Y = 2 * Math.PI / divisions.Y;

                        mInspector.GetCurrentGrid().setSpacing(spacings);
                        mInspector.UpdateView();
                    }

                }
            }

            /// <summary> 
            /// Gets/sets the phi spacing of the current grid.
            /// </summary> 
            [DisplayName("Phi-Spacing")]
            [Units(ETUnit.ANGLE_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Spacing")]
            [Description("Sets the angle for the grid points in the phi-coordinate.")]
            public double PhiSpacing
            {
                get
                {
                    return mInspector.GetCurrentGrid().spacing()[2];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().spacing()[2]))
                    {
                        Point3D spacings = mInspector.GetCurrentGrid().spacing();

                        Point3D divisions = mInspector.GetCurrentGrid().divisions();

                        spacings[2] = value;

                        //Do not let the points run past a half circle
                        if ((spacings.Z * divisions.Z) > (Math.PI))
                            spacings.Z = Math.PI / divisions.Z;

                        mInspector.GetCurrentGrid().setSpacing(spacings);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the radial division of the current grid.
            /// </summary> 
            [DisplayName("R-Points")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grid points in the radial direction.")]
            public double RPoints
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[0];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().divisions()[0]))
                    {
                        Point3D pt = new Point3D(mInspector.GetCurrentGrid().divisions());

                        // Caps the radial count so the product of all three counts stays at or
                        // below MAX_POINTS.
                        if ((pt.Z * pt.Y * value) > MAX_POINTS)
                            value = MAX_POINTS / (pt.Z * pt.Y);

                        pt.X = value;

                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the theta division of the current grid.
            /// </summary> 
            [DisplayName("Theta-Points")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grid points around the sphere circumference.")]
            public double ThetaPoints
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[1];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().extents()[1]))
                    {
                        Point3D pt = new Point3D(mInspector.GetCurrentGrid().divisions());
                        Point3D spacing = mInspector.GetCurrentGrid().spacing();

                        // The point cap is applied first, then the angle limit, so the result
                        // satisfies both.
                        if ((pt.X * pt.Z * value) > MAX_POINTS)
                            value = MAX_POINTS / (pt.X * pt.Z);

                        pt[1] = value;

                        //If the points would run past a full circle at the current spacing, reduce the number of points
                        if ((spacing.Y * pt.Y) > (2 * Math.PI))
                            pt.Y = 2 * Math.PI / spacing.Y;

                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }


            /// <summary> 
            /// Gets/sets the phi division of the current grid.
            /// </summary> 
            [DisplayName("Phi-Points")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grid points in the phi-angle direction.")]
            public double PhiPoints
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[2];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().extents()[2]))
                    {
                        Point3D pt = new Point3D(mInspector.GetCurrentGrid().divisions());
                        Point3D spacings = mInspector.GetCurrentGrid().spacing();

                        // The point cap is applied first, then the half-circle limit.
                        if ((pt.Y * pt.X * value) > MAX_POINTS)
                            value = MAX_POINTS / (pt.Y * pt.X);

                        pt.Z = value;

                        //If the points would run past a half circle at the current spacing, reduce the number of points
                        if ((spacings.Z * pt.Z) > Math.PI)
                            pt.Z = Math.PI / spacings.Z;

                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }
        }

        /// <summary> 
        /// Inspector used to specify advanced properties of a polar gridline set.
        /// </summary> 
        private class PolarInspector : UIObject
        {
            /// <summary> 
            /// The parent inspector.
            /// </summary> 
            private UIGrid mInspector;

            /// <summary> 
            /// Gets/sets the polar xspacing of the current grid.
            /// </summary> 
            [DisplayName("R-Spacing")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Spacing")]
            [Description("Sets the spacing for the grid points in the radial direction.")]
            public double RSpacing
            {
                get
                {
                    return mInspector.GetCurrentGrid().spacing()[0];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().spacing()[0]))
                    {
                        Point3D spacings = new Point3D(mInspector.GetCurrentGrid().spacing());
                        spacings[0] = value;

                        mInspector.GetCurrentGrid().setSpacing(spacings);
                        mInspector.UpdateView();
                    }

                }
            }

            /// <summary> 
            /// Gets/sets the spacing normal to the polar plane of the current grid.
            /// </summary> 
            [DisplayName("Z-Spacing")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
            [Category("Spacing")]
            [Description("Sets the spacing for the grid points in the coordinate normal to the polar plane.")]
            public double ZSpacing
            {
                get
                {
                    return mInspector.GetCurrentGrid().spacing()[2];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().spacing()[2]))
                    {
                        Point3D spacings = mInspector.GetCurrentGrid().spacing();
                        Point3D divisions = mInspector.GetCurrentGrid().divisions();

                        spacings.Z = value;

                        //A positive z-spacing activates the z-grids by setting at least one z-division
                        if (divisions.Z < 1 && spacings.Z > 0)
                            divisions.Z = 1;

                        //A z-spacing of zero or less deactivates the z-grids
                        else if (spacings.Z <= 0)
                        {
                            spacings.Z = 0;
                            divisions.Z = 0;
                        }

                        mInspector.GetCurrentGrid().setDivisions(divisions);
                        mInspector.GetCurrentGrid().setSpacing(spacings);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the number of grids normal to the polar plane of the current grid.
            /// </summary> 
            [DisplayName("Z-Points")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grids created in the direction perpendicular to the grid plane.")]
            public double ZPoints
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[2];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().divisions()[2]))
                    {
                        Point3D pt = mInspector.GetCurrentGrid().divisions();

                        //We want to make sure we do not exceed the point limit
                        if ((pt.X * pt.Y * value) > MAX_POINTS)
                            value = MAX_POINTS / (pt.X * pt.Y);

                        pt.Z = value;
                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the polar xdivision of the current grid.
            /// </summary> 
            [DisplayName("R-Points")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grid points in the radial direction.")]
            public double RPoints
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[0];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().divisions()[0]))
                    {
                        Point3D pt = new Point3D(mInspector.GetCurrentGrid().divisions());

                        //We want to make sure we do not exceed the maximum point limit
                        if ((pt.Z * pt.Y * value) > MAX_POINTS)
                            value = MAX_POINTS / (pt.Z * pt.Y);

                        pt.X = value;
                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the polar ydivision of the current grid.
            /// </summary> 
            [DisplayName("Sectors")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Extents")]
            [Description("Sets the number of grid points spaced at angle theta.")]
            public double Sectors
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[1];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().divisions()[1]))
                    {
                        Point3D pt = new Point3D(mInspector.GetCurrentGrid().divisions());

                        //We want to make sure we do not exceed the point limit
                        if ((pt.X * pt.Z * value) > MAX_POINTS)
                            value = MAX_POINTS / (pt.X * pt.Z);

                        pt.Y = value;
                        mInspector.GetCurrentGrid().setDivisions(pt);
                        mInspector.UpdateView();
                    }
                }
            }
        }

        /// <summary> 
        /// Inspector used to specify advanced properties of an irregular gridline set.
        /// </summary> 
        private class IrregularInspector : UIObject
        {
            /// <summary>
            /// The parent inspector
            /// </summary>
            private UIGrid mInspector;

            #region Divisions 

            /// <summary> 
            /// Gets/sets the number of x-Segments for the gridline.
            /// </summary> 
            [DisplayName("# X Segments")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
            [Category("Segments")]
            [Description("Sets the number of segments in the x direction gridline set.  " +
            "One of the three directions may be zero for a planar gridline set.")]
            public double XSegments
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[0];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().extents()[0]))
                    {
                        Point3D grids = new Point3D(mInspector.GetCurrentGrid().divisions());

                        //If the entered value exceeds the maximum point size, truncate
                        if (((value * grids[1]) * grids[2]) > MAX_POINTS)
                            value = MAX_POINTS / (grids[1] * grids[2]);

                        // The division count is truncated to a whole number before it is stored.
                        // The spacing list is then resized to that same whole count so it stays
                        // one entry per segment.
                        grids.X = (int)value;
                        mInspector.GetCurrentGrid().setDivisions(grids);

                        //Get the collection of grids currently in the class
                        List<double> newSpacings = ((IrregularGrid)mInspector.GetCurrentGrid()).getXSpacings();

                        //Add the additional grids if needed
                        if (newSpacings.Count <= (int)value)
                        {
                            //Check to see if the added grids in the list actually has had sizes assigned, if they haven't assign the last grid size spacing
                            double pntSpacing;

                            if (newSpacings.Count > 0)
                               pntSpacing = newSpacings[newSpacings.Count - 1];
                            else
                                pntSpacing = 24.0;

                            for (int i = newSpacings.Count; i < (int)value; i++)
                                newSpacings.Add(pntSpacing);
                        }

                        //Decrease the grid size list with as many divisions as desired
                        else if (newSpacings.Count > (int)value)
                        {
                            for (int i = newSpacings.Count; i > (int)value; i--)
                                newSpacings.RemoveAt(i - 1);
                        }

                        //Assign x-spacings to the grid object
                        ((IrregularGrid)mInspector.GetCurrentGrid()).setPointSpacings(newSpacings,
                        ((IrregularGrid)mInspector.GetCurrentGrid()).getYSpacings(),
                        ((IrregularGrid)mInspector.GetCurrentGrid()).getZSpacings());

                        mInspector.UpdateView();

                        // Re-evaluates the categories so the segment size list appears or
                        // disappears when the count crosses zero.
                        InvalidateCategories();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the number of y-Segments for the gridline.
            /// </summary> 
            [DisplayName("# Y Segments")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
            [Category("Segments")]
            [Description("Sets the number of segments in the y direction gridline set.  " +
            "One of the three directions may be zero for a planar gridline set.")]
            public double YSegments
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[1];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().extents()[1]))
                    {
                        Point3D grids = new Point3D(mInspector.GetCurrentGrid().divisions());

                        //If the entered value exceeds the maximum point size, truncate
                        if (((value * grids.X) * grids.Z) > MAX_POINTS)
                            value = MAX_POINTS / (grids.X * grids.Z);

                        grids.Y = (int)value;
                        mInspector.GetCurrentGrid().setDivisions(grids);
 
                        // Padding and trimming follow the same rules as the X segments: pad with
                        // the last size or 24.0, trim from the end.
                        List<double> newSpacings = ((IrregularGrid)mInspector.GetCurrentGrid()).getYSpacings();

                        //Add the additional grids if needed
                        if (newSpacings.Count <= (int)value)
                        {
                            double pntSpacing;

                            if (newSpacings.Count > 0)
                                pntSpacing = newSpacings[newSpacings.Count - 1];
                            else
                                pntSpacing = 24.0;

                            for (int i = newSpacings.Count; i < (int)value; i++)
                                newSpacings.Add(pntSpacing);
                        }

                        //Decrease the grid size list with as many divisions as desired
                        else if (newSpacings.Count > (int)value)
                        {
                            for (int i = newSpacings.Count; i > (int)value; i--)
                                newSpacings.RemoveAt(i - 1);
                        }

                        //Assign y-spacings to the grid object
                        ((IrregularGrid)mInspector.GetCurrentGrid()).setPointSpacings(((IrregularGrid)mInspector.GetCurrentGrid()).getXSpacings(),
                        newSpacings,
                        ((IrregularGrid)mInspector.GetCurrentGrid()).getZSpacings());

                        mInspector.UpdateView();

                        InvalidateCategories();
                    }
                }
            }

            /// <summary> 
            /// Gets/sets the number of z-Segments for the gridline.
            /// </summary> 
            [DisplayName("# Z Segments")]
            [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
            [Category("Segments")]
            [Description("Sets the number of segments in the z direction gridline set.  " +
            "One of the three directions may be zero for a planar gridline set.")]
            public double ZSegments
            {
                get
                {
                    return (int)mInspector.GetCurrentGrid().divisions()[2];
                }
                set
                {
                    if (!DoubleUtility.Equals(value, mInspector.GetCurrentGrid().extents()[2]))
                    {
                        Point3D grids = new Point3D(mInspector.GetCurrentGrid().divisions());
                        
                        //If the entered value exceeds the maximum point size, truncate
                        if (((value * grids.X) * grids.Y) > MAX_POINTS)
                            value = MAX_POINTS / (grids.X * grids.Y);

                        grids.Z = (int)value;
                        mInspector.GetCurrentGrid().setDivisions(grids);

                        // Padding and trimming follow the same rules as the X segments: pad with
                        // the last size or 24.0, trim from the end.
                        List<double> newSpacings = ((IrregularGrid)mInspector.GetCurrentGrid()).getZSpacings();

                        //Add the additional grids if needed
                        if (newSpacings.Count <= (int)value)
                        {
                            double pntSpacing;

                            if (newSpacings.Count > 0)
                                pntSpacing = newSpacings[newSpacings.Count - 1];
                            else
                                pntSpacing = 24.0;

                            for (int i = newSpacings.Count; i < (int)value; i++)
                                newSpacings.Add(pntSpacing);
                        }

                        //Decrease the grid size list with as many divisions as desired
                        else if (newSpacings.Count > (int)value)
                        {
                            for (int i = newSpacings.Count; i > (int)value; i--)
                                newSpacings.RemoveAt(i - 1);
                        }

                        //Assign z-spacings to the grid object
                        ((IrregularGrid)mInspector.GetCurrentGrid()).setPointSpacings(
                        ((IrregularGrid)mInspector.GetCurrentGrid()).getXSpacings(),
                        ((IrregularGrid)mInspector.GetCurrentGrid()).getYSpacings(), newSpacings);

                        mInspector.UpdateView();

                        InvalidateCategories();
                    }
                }
            }

            #endregion

            #region Segments 

            /// <summary> 
            /// Gets the dictionairy of sizes for X segments
            /// </summary> 
            [DisplayName("X Segment Sizes")]
            [Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("X Segment Sizes")]
            [Description("Specifies the size of each individual grid segment in the x direction.")]
            public Dictionary<string, double> SegmentXList
            {
                get
                {
                    //Assign spacing lists
                    List<double> xSpaces = ((IrregularGrid)mInspector.GetCurrentGrid()).getXSpacings();

                    //Recreate the dictionairy
                    Dictionary<string, double> seggList = new Dictionary<string, double>();
                    int i = 0;

                    foreach (double doub in xSpaces)
                    {
                        // Numbering starts at 1. SetDynamicValue subtracts one to get back to the
                        // list index.
                        i++;
                        seggList.Add(i.ToString(), doub);
                    }
                    return seggList;
                }
            }

            /// <summary> 
            /// Gets the dictionairy of sizes for Y segments.
            /// </summary> 
            [DisplayName("Y Segment Sizes")]
            [Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Y Segment Sizes")]
            [Description("Specifies the size of each individual grid segment in the y direction.")]
            public Dictionary<string, double> SegmentYList
            {
                get
                {
                    //Assign spacing lists
                    List<double> ySpaces = ((IrregularGrid)mInspector.GetCurrentGrid()).getYSpacings();

                    //Recreate the dictionairy
                    Dictionary<string, double> seggList = new Dictionary<string, double>();
                    int i = 0;

                    foreach (double doub in ySpaces)
                    {
                        i++;
                        seggList.Add(i.ToString(), doub);
                    }
                    return seggList;
                }
            }

            /// <summary> 
            /// Gets the dictionairy of sizes for Z segments.
            /// </summary> 
            [DisplayName("Z Segment Sizes")]
            [Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Category("Z Segment Sizes")]
            [Description("Specifies the size of each individual grid segment in the z direction.")]
            public Dictionary<string, double> SegmentZList
            {
                get
                {
                    //Assign spacing lists
                    List<double> zSpaces = ((IrregularGrid)mInspector.GetCurrentGrid()).getZSpacings();

                    //Recreate the dictionairy
                    Dictionary<string, double> seggList = new Dictionary<string, double>();
                    int i = 0;

                    foreach (double doub in zSpaces)
                    {
                        i++;
                        seggList.Add(i.ToString(), doub);
                    }
                    return seggList;
                }
            }

            #endregion

            #region Visibility 

            /// <summary> 
            /// Controls visibility of the x,y,z segments
            /// </summary> 
            public override bool Visible(string propertyName, string categoryName)
            {
                bool visible = true;

                // The type is read once and shared by the three direction checks below.
                BaseGrid.ETGraphicGridType type = mInspector.GetCurrentGrid().m_type;

                //In the limited view only the directions that the grid type has are shown
                bool xVisible = !mInspector.limitedView ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_XY_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_ZX_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_CUBE_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.LINE_X_GRAPHIC_GRID;

                bool yVisible = !mInspector.limitedView ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_XY_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_YZ_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_CUBE_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.LINE_Y_GRAPHIC_GRID;

                bool zVisible = !mInspector.limitedView ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_YZ_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_ZX_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.IRREGULAR_CUBE_GRAPHIC_GRID ||
                    type == BaseGrid.ETGraphicGridType.LINE_Z_GRAPHIC_GRID;

                if (propertyName == "XSegments")
                    visible = xVisible;
                else if (propertyName == "YSegments")
                    visible = yVisible;
                else if (propertyName == "ZSegments")
                    visible = zVisible;

                //Segment sizes are only shown when the direction has segments
                if (categoryName == "X Segment Sizes")
                    visible = xVisible && !(mInspector.GetCurrentGrid().divisions().X < 1.0);
                else if (categoryName == "Y Segment Sizes")
                    visible = yVisible && !(mInspector.GetCurrentGrid().divisions().Y < 1.0);
                else if (categoryName == "Z Segment Sizes")
                    visible = zVisible && !(mInspector.GetCurrentGrid().divisions().Z < 1.0);

                return visible;
            }

            #endregion

            #region Dynamic 

            /// <summary>
            /// Performs the dynamic set value
            /// </summary>
            /// <param name="propertyName"></param>
            /// <param name="key"></param>
            /// <param name="value"></param>
            public override void SetDynamicValue(string propertyName, string key, object value)
            {
                try
                {
                    //Get the segment index we want to modify
                    int keyInt = int.Parse(key) - 1;
                    double val;

                    //Change the value
                    val = (double)value;

                    //Only positive sizes are accepted
                    if (keyInt >= 0 && val > 0)
                    {
                        //Get current collections
                        List<double> newIrregularX = ((IrregularGrid)mInspector.GetCurrentGrid()).getXSpacings();
                        List<double> newIrregularY = ((IrregularGrid)mInspector.GetCurrentGrid()).getYSpacings();
                        List<double> newIrregularZ = ((IrregularGrid)mInspector.GetCurrentGrid()).getZSpacings();

                        //Switch by the property name we are trying to change
                        switch (propertyName)
                        {
                            //For x-segment modification
                            case "SegmentXList":
                                if (keyInt < newIrregularX.Count)
                                    newIrregularX[keyInt] = val;
                                break;

                            case "SegmentYList":
                                if (keyInt < newIrregularY.Count)
                                    newIrregularY[keyInt] = val;
                                break;

                            case "SegmentZList":
                                if (keyInt < newIrregularZ.Count)
                                    newIrregularZ[keyInt] = val;
                                break;
                        }

                        //Assign new collections
                        ((IrregularGrid)mInspector.GetCurrentGrid()).setPointSpacings(newIrregularX, newIrregularY, newIrregularZ);

                        //Update grids and observable collections
                        mInspector.UpdateView();
                    }
                }

                catch (Exception)
                {

                }

                // Runs whether or not the spacing was applied, including after a swallowed
                // exception.
                base.SetDynamicValue(propertyName, key, value);
            }

            #endregion
        }
    }
}
