/*
 * Keeps the program's set of graphic grids in one shared, lazily created instance. It builds grids
 * from a type code plus fixed default sizes and gives duplicate names a numbered suffix. It saves
 * and restores the whole list as a versioned block in a binary stream, and snaps points to the
 * nearest point on any visible grid. Each stored grid is prefixed by its type code, so Read can
 * create the right grid class before that grid reads its own data. Add and remove requests flag
 * the model as modified through UIGrid.Controller.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using Gigasoft.ProEssentials.Properties;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Graphics;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Graphics.Viewports;
using WW.Cad.Drawing;
using WW.Cad.Model;
using WW.Cad.Model.Tables;
using WW.Math;
using WW.Utility;
using Point3D = IXRARIX.Core.Geometry.Point3D;
using Vector3D = WW.Math.Vector3D;
using IXRARIX.Data.Preferences;

namespace IXRARIX.UI.Graphics.Grids
{
	public class GridManager
	{
        /// <summary>
        /// Grid order matters: index 0 is the grid Setup shows or hides, and the index passed to
        /// grid(int) and removeGrid refers to this list.
        /// </summary>
        private List<BaseGrid>	v_gridList;
    
		//
		//	Singleton
		//
        private static GridManager v_this = null;
        public static GridManager Manager
        {
	        
	        // The instance is created on the first access and reused after that; the check is not
	        // locked, so concurrent first calls could each create one.
	        get  
	        {
	            if(v_this==null)
	            {
	                v_this = new GridManager();
	            }
	            return v_this;
	        }

        }
        public static void Setup(int dimension, int divisions, bool showDefault)
        {
            // These statics only affect grids built after this call; grids already in the list
            // keep their values.
            BaseGrid.DEFAULT_GRID_DIVISIONS = divisions;
            BaseGrid.DEFAULT_GRID_DIMENSION = dimension;
            // grid(0) returns null on an empty list, so the null-conditional makes this a no-op
            // when no grid exists yet.
            Manager.grid(0)?.setVisibility(showDefault);
        }
        public static void ResetInstance()
        {
            // The next access to Manager builds a fresh instance, so grids held by the old
            // instance are no longer reachable through the singleton.
            v_this = null;
        }

	    public int gridCount()
        {
            return v_gridList.Count;
        }
        public int visibleGridCount()
        {
            return v_gridList.Count(g => g.isVisible());
        }
	    /// <summary>
	    /// True as soon as at least one grid is visible. closestGridPoint searches only visible
	    /// grids, so false means snapping has nothing to find.
	    /// </summary>
	    public bool GridsOn => visibleGridCount() > 0;
	    public void CreateDefaultGrid()
	    {
            var g = new RectangularGrid();
            g.setName(Resources.DefaultGridName);
            g.m_type = BaseGrid.ETGraphicGridType.XY_PLANE_GRID;
            // Whether the default grid starts visible comes from the product-wide preference, not
            // from Setup's showDefault flag.
            g.setVisibility(ProductWidePreferences.ShowDefaultGrid.BoolValue);
            addGrid(g);
	    }
	    public void Write(BinaryWriter stream)
        {
            // The same tag is written before and after the block, and Read checks both. The
            // per-grid layout below, a type int followed by that grid's own data, must stay in
            // step with Read.
            stream.Write(20151111);
            stream.Write(v_gridList.Count);
            foreach (BaseGrid g in v_gridList)
            {
                stream.Write((int)g.m_type);
                g.Write(stream);
            }
            stream.Write(20151111);
        }
        public void Read(BinaryReader stream)
        {
            // Loading replaces the current grids rather than merging with them.
            v_gridList.Clear();
            int version = ReadFile.CheckVersion(stream, Resources.GridManagerName, 20151111);
            int i = stream.ReadInt32();
            // Loops count times, from 1 through i inclusive; a stored count of 0 skips the loop
            // and leads to the default grid below.
            for (int ii = 1; ii <= i; ii++)
            {
                BaseGrid.ETGraphicGridType t = (BaseGrid.ETGraphicGridType)stream.ReadInt32();
                // The type code only selects the class. Several codes map to the same class, so
                // the grid's own Read has to restore anything that tells them apart.
                BaseGrid g = CreateGrid(t);
                g.Read(stream);
                // Re-applying the extents just read, then rebuilding grid data, recomputes
                // whatever depends on them after deserialization.
                g.setExtents(g.extents());
                g.UpdateGridData();
                v_gridList.Add(g);
            }
            ReadFile.DoubleCheckVersion(stream, version);
            // An empty saved list never leaves the manager empty after a load, because one default
            // XY grid is added instead.
            if (!v_gridList.Any())
            {
                CreateDefaultGrid();
            }
        }

        private BaseGrid CreateGrid(BaseGrid.ETGraphicGridType a)
        {
            // All plane, line and cube codes produce a RectangularGrid, the irregular codes
            // produce an IrregularGrid, and spherical and polar get their own classes.
            switch (a)
            {
                case BaseGrid.ETGraphicGridType.XY_PLANE_GRID:
                    return new RectangularGrid();
                case BaseGrid.ETGraphicGridType.YZ_PLANE_GRID:
                    return new RectangularGrid();
                case BaseGrid.ETGraphicGridType.ZX_PLANE_GRID:
                    return new RectangularGrid();

                case BaseGrid.ETGraphicGridType.LINE_X_GRAPHIC_GRID:
                    return new RectangularGrid();
                case BaseGrid.ETGraphicGridType.LINE_Y_GRAPHIC_GRID:
                    return new RectangularGrid();
                case BaseGrid.ETGraphicGridType.LINE_Z_GRAPHIC_GRID:
                    return new RectangularGrid();

                case BaseGrid.ETGraphicGridType.CUBE_GRAPHIC_GRID:
                    return new RectangularGrid();

                case BaseGrid.ETGraphicGridType.IRREGULAR_XY_GRAPHIC_GRID:
                    return new IrregularGrid();
                case BaseGrid.ETGraphicGridType.IRREGULAR_YZ_GRAPHIC_GRID:
                    return new IrregularGrid();
                case BaseGrid.ETGraphicGridType.IRREGULAR_ZX_GRAPHIC_GRID:
                    return new IrregularGrid();

                case BaseGrid.ETGraphicGridType.IRREGULAR_CUBE_GRAPHIC_GRID:
                    return new IrregularGrid();

                case BaseGrid.ETGraphicGridType.SPHERICAL_GRAPHIC_GRID:
                    return new SphericalGrid();

                case BaseGrid.ETGraphicGridType.POLAR_GRAPHIC_GRID:
                    return new PolarGrid();

                case BaseGrid.ETGraphicGridType.UNKNOWN_GRAPHIC_GRID:
                default:
                    // An unrecognized code trips the debug assertion and returns null.
                    Debugging.AssertCondition(false, Resources.GraphicGridDontKnow);
                    return null;
            }
        }
        public void addGrid(BaseGrid pGrid)
        {
            // Only renames when another grid already has this name. For example, a second grid
            // named Grid becomes Grid, then the plus-sign resource, 0 and the postfix resource; if
            // that is taken too, the counter moves to 1, and so on until a free name is found.
            if (v_gridList.Any(g => g.name() == pGrid.name())) // already named this
            {
                int i = 0;
                string currentName = pGrid.name() + Resources.GridNamePlusSign + i.ToString() + Resources.GridNamePostfix;
                while (v_gridList.Any(g => g.name() == currentName))
                {
                    i++;
                    currentName = pGrid.name() + Resources.GridNamePlusSign + i.ToString() + Resources.GridNamePostfix;
                }
                pGrid.setName(currentName);
            }
            // Appended at the end, so a new grid's index is the old gridCount().
            v_gridList.Add(pGrid);
        }
        public void addGrid(BaseGrid.ETGraphicGridType type, string name, double defaultSpacing = 24.0)
        {
            // Every planar, line and irregular grid built here uses the same extent in each
            // direction. Only the regular plane, line and cube cases are affected by the caller's
            // spacing.
            double extent = 1200.0;
            double spacing = defaultSpacing; // inches...default to 24 inches between
            // Irregular grids ignore defaultSpacing and use these per-axis spacings, paired in the
            // order of the plane's axes: XY takes X then Y, YZ takes Y then Z, ZX takes Z then X.
            double spacingX = 240.0;
            double spacingY = 144.0;
            double spacingZ = 240.0;
            // The rectangular cube grid has its own spacing, 120 inside an extent of 1200, a ratio
            // of 10 per axis.
            double cubeSpacing = 120.0;
            double cubeExtent = 1200.0;
            RectangularGrid pRectGrid;
            IrregularGrid pIrregularGrid;
            switch (type)
            {
                // An unknown type asserts and adds nothing, but still reaches the modification
                // warning below.
                default:
                    Debugging.AssertCondition(false, Resources.GraphicGridDontKnow);
                    break;
                case BaseGrid.ETGraphicGridType.XY_PLANE_GRID:
                    //
                    //	Regular XY Grid - Centered at origin
                    //
                    pRectGrid = new RectangularGrid();
                    pRectGrid.setupRegularGrid(name, BaseGrid.ETGridPlane.XY_PLANE, extent, extent, spacing, spacing, Point3D.Origin);
                    addGrid(pRectGrid);
                    break;
        
                case BaseGrid.ETGraphicGridType.YZ_PLANE_GRID: 
                    //
                    //	Regular YZ Grid
                    //
                    pRectGrid = new RectangularGrid();
                    pRectGrid.setupRegularGrid(name, BaseGrid.ETGridPlane.YZ_PLANE, extent, extent, spacing, spacing, Point3D.Origin);
                    addGrid(pRectGrid);
                    break;

                case BaseGrid.ETGraphicGridType.ZX_PLANE_GRID : 
                    //
                    //	Regular ZX Grid
                    //
                    pRectGrid = new RectangularGrid();
                    pRectGrid.setupRegularGrid(name, BaseGrid.ETGridPlane.ZX_PLANE, extent, extent, spacing, spacing, Point3D.Origin);
                    addGrid(pRectGrid);
                    break;
                case BaseGrid.ETGraphicGridType.LINE_X_GRAPHIC_GRID: 
                    //
                    //	Line regular grid along x.
                    //
                    pRectGrid = new RectangularGrid();
                    // The second argument selects the axis: 0 for x, 1 for y, 2 for z, matching
                    // the three LINE cases.
                    pRectGrid.setupLineGrid(name, 0, extent, spacing, Point3D.Origin);
                    addGrid(pRectGrid);
                    break;
                case BaseGrid.ETGraphicGridType.LINE_Y_GRAPHIC_GRID :
                    //
                    //	Line regular grid along y.
                    //
                    pRectGrid = new RectangularGrid();
                    pRectGrid.setupLineGrid(name, 1, extent, spacing, Point3D.Origin);
                    addGrid(pRectGrid);
                    break;
                case BaseGrid.ETGraphicGridType.LINE_Z_GRAPHIC_GRID:
                    //
                    //	Line regular grid along z.
                    //
                    pRectGrid = new RectangularGrid();
                    pRectGrid.setupLineGrid(name, 2, extent, spacing, Point3D.Origin);
                    addGrid(pRectGrid);
                    break;
                case BaseGrid.ETGraphicGridType.SPHERICAL_GRAPHIC_GRID:
                    //
                    //	This grid will be setup and ready to go
                    //
                    addGrid(new SphericalGrid());
                    break;
        
                case BaseGrid.ETGraphicGridType.POLAR_GRAPHIC_GRID:
                    //
                    //	This grid will be setup and ready to go
                    //
                    addGrid(new PolarGrid());
                    break;

                case BaseGrid.ETGraphicGridType.IRREGULAR_XY_GRAPHIC_GRID:
                    //
                    //	This is an irregular XY plane grid.
                    //
                    pIrregularGrid = new IrregularGrid();
                    pIrregularGrid.setupPlanarGrid(name, BaseGrid.ETGridPlane.XY_PLANE, extent, extent, spacingX, spacingY, Point3D.Origin);
                    addGrid(pIrregularGrid);
                    break;
                case BaseGrid.ETGraphicGridType.IRREGULAR_YZ_GRAPHIC_GRID: 
                    //
                    //	This is an irregular YZ plane grid.
                    //
                    pIrregularGrid = new IrregularGrid();
                    pIrregularGrid.setupPlanarGrid(name, BaseGrid.ETGridPlane.YZ_PLANE, extent, extent, spacingY, spacingZ, Point3D.Origin);
                    addGrid(pIrregularGrid);
                    break;
                case BaseGrid.ETGraphicGridType.IRREGULAR_ZX_GRAPHIC_GRID:
                    //
                    //	This is an irregular ZX plane grid.
                    //
                    pIrregularGrid = new IrregularGrid();
                    pIrregularGrid.setupPlanarGrid(name, BaseGrid.ETGridPlane.ZX_PLANE, extent, extent, spacingZ, spacingX, Point3D.Origin);
                    addGrid(pIrregularGrid);
                    break;

                case BaseGrid.ETGraphicGridType.IRREGULAR_CUBE_GRAPHIC_GRID :
                    //
                    //	This is an irregular cubic grid.
                    //
                    pIrregularGrid = new IrregularGrid();
                    pIrregularGrid.setupCubeGrid(name, extent, extent, extent, spacingX, spacingY, spacingZ, Point3D.Origin);
                    addGrid(pIrregularGrid);
                    break;
                

                case BaseGrid.ETGraphicGridType.CUBE_GRAPHIC_GRID:
                    //
                    //	This is an cubic grid.
                    //
                    pRectGrid = new RectangularGrid();
                    pRectGrid.setupCubeGrid(name, cubeExtent, cubeExtent, cubeExtent, cubeSpacing, cubeSpacing, cubeSpacing, Point3D.Origin);
                    addGrid(pRectGrid);
                    break;
            }

            // Raised after every request, including the unknown-type case that added nothing.
            UIGrid.Controller.SetModificationWarning();
        }
        public void removeGrid(int iGrid)
        {
            Debugging.AssertCondition(iGrid >= 0 && iGrid < gridCount(), Resources.GridSelectedDoesntExist);
            // The assertion reports a bad index, and this guard keeps RemoveAt from being called
            // with it, so an out-of-range index leaves the list unchanged.
            if (iGrid >= 0 && iGrid < gridCount())
            {
                v_gridList.RemoveAt(iGrid);
            }

            UIGrid.Controller.SetModificationWarning();
        }
        public BaseGrid grid(int iGrid)
        {
            // Out-of-range indexes, negative ones included, return null instead of throwing, so
            // callers must check the result.
            if (iGrid >= 0 && iGrid < gridCount())
            {
                return v_gridList[iGrid];
            }
            return null;
        }

        /// <summary>
        /// Exposes the live list rather than a snapshot, so enumerating it while adding or removing
        /// grids would fail.
        /// </summary>
        public IEnumerable<BaseGrid> Grids => v_gridList;

        public BaseGrid grid(string name)
        {
            // Returns the first grid with an exactly matching name, or null if none matches.
            // addGrid's renaming keeps names unique for grids added through it.
            return v_gridList.Find(g => g.name() == name);
        }

        public System.Windows.Media.Media3D.Point3D closestGridPoint(double _x, double _y, double _z, out double distance_out)
        {
            // Converts from the WPF point type into the internal Point3D and back, so WPF callers
            // can use the same search.
            var p = closestGridPoint(new Point3D(_x,_y,_z), out distance_out);
            return new System.Windows.Media.Media3D.Point3D(p.X,p.Y,p.Z);
        }
        public Point3D closestGridPoint(Point3D pt,out double distance_out)
        {
            double distance_local;
            BaseGrid pLastGrid = null;

            Point3D pLastPoint = new Point3D(0,0,0);
            // The 1E30 sentinel stays in place when no grid is visible. Callers then get the
            // origin with that huge distance, so they can check the distance to tell no match from
            // a real one.
            distance_out = 1E30;

            for (int i = 0; i < gridCount(); i++)
            {
                pLastGrid = grid(i);
                if (pLastGrid != null && pLastGrid.isVisible())
                {
                    var p = pLastGrid.closestGridPoint(pt, out distance_local);
                    // The strict comparison keeps the earlier grid in list order when two grids
                    // tie on distance.
                    if (distance_local < distance_out)
                    {
                        distance_out = distance_local;
                        pLastPoint = p;
                    }
                }
            }
            return pLastPoint;
        }
        public void snapToGrid(ref Point3D c)
        {
            Point3D pt = new Point3D(c);
            double distance = 1E30;
            // The distance is thrown away, so with no visible grid c is moved to the origin.
            // Callers who need to detect that case should call closestGridPoint instead.
            c = closestGridPoint(pt, out distance);
        }

    };


}
