using System;
using System.Windows.Media.Media3D;
using System.Windows;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.UI.Graphics.Grids
{
    /// <summary>
    /// The base grid takes this class's points as plain Cartesian x, y, z values with no
    /// conversion.
    /// </summary>
    public class RectangularGrid : BaseGrid
    {
        /// <summary>
        /// The copy constructor for a rectangular grid
        /// </summary>
        /// <param name="g">
        /// the rect grid being cloned.
        /// </param>
        public RectangularGrid( RectangularGrid g ) : base( g )
        {
        }

        /// <summary>
        /// Make a clone of the grid, RectangularGrid object create as new.
        /// </summary>
        public override BaseGrid clone()
        {
            // Copies through the copy constructor, so the clone keeps the runtime type
            // RectangularGrid.
            return new RectangularGrid( this );
        }

        protected override IXRARIX.Core.Geometry.Point3D gridPoint( double x, double y, double z )
        {
            return new IXRARIX.Core.Geometry.Point3D( x, y, z );
        }

        #region Cube functions - Setup functions
        /// <summary>
        /// Sets up for a cube grid
        /// </summary>
        /// <param name="_name">Name to be given to the grid</param>
        /// <param name="xSize">Size of the grid in degrees, along the second axis</param>
        /// <param name="ySize">Size of the grid in degrees, along the third axis</param>
        /// <param name="zSize">Size of the grid in degrees, along the first axis</param>
        /// <param name="xGridSpacing">spacing (in degrees) along the horizontal direction of the graphic grid XY-plane, along the second axis</param>
        /// <param name="yGridSpacing">spacing (in degrees) along the vertical direction of the graphic grid XY-plane, along the third axis</param>
        /// <param name="zGridSpacing">spacing (in degrees) along the horizontal direction of the graphic grid YZ-plane, along the first axis</param>
        /// <param name="gridOrigin">Locaiton of the center of the grid</param>
        public void setupCubeGrid( string _name, double xSize, double ySize, double zSize,
							double xGridSpacing, double yGridSpacing, double zGridSpacing, IPoint3D gridOrigin )
		{
			int xDirCount, yDirCount, zDirCount;
			double xDist, yDist, zDist;

			// The assert only reports bad sizes or spacings; the code still runs afterwards, and a
			// zero spacing makes the division give infinity or NaN before the cast to int.
			Debugging.AssertCondition( xSize > 0 && ySize > 0 && zSize > 0 &&
									   xGridSpacing > 0 && yGridSpacing > 0 && zGridSpacing > 0,
									   "Error: Bad Graphic Grid" );

			// The count truncates toward zero and is raised to at least 1, so a size smaller than
			// one spacing still yields one cell; e.g. size 10, spacing 3 gives 3 cells.
			if ((xDirCount = (int)(xSize / xGridSpacing)) < 1)
				xDirCount = 1;
			if ((yDirCount = (int)(ySize / yGridSpacing)) < 1)
				yDirCount = 1;
			if ((zDirCount = (int)(zSize / zGridSpacing)) < 1)
				zDirCount = 1;

			//round down
			xDist = xDirCount  * xGridSpacing;
			// The drawn extent is the count times the spacing, so it never exceeds the requested
			// size: size 10, spacing 3 gives 9, spanning -4.5 to 4.5.
			yDist = yDirCount * yGridSpacing;
			zDist = zDirCount * zGridSpacing;

			setParameterLimits( -xDist / 2, xDist / 2, xDirCount,
								-yDist / 2, yDist / 2, yDirCount,
								-zDist / 2, zDist / 2, zDirCount );

			// The limits are set before the origin, and the grid stays centred at zero in its own
			// parameters; the origin only places that centre.
			setOrigin( gridOrigin );
			m_type = ETGraphicGridType.CUBE_GRAPHIC_GRID;
			m_Name = _name;
		}

		/// <summary>
		/// Sets up a rectangular grid on the specified plane
		/// </summary>
		/// <param name="_name">Name to be given to the grid</param>
		/// <param name="plane">YZ, XY, or ZX plane</param>
		/// <param name="xSize">X-axis direction size of the grid, measured in degrees such that size is distributed to either side of the origin</param>
		/// <param name="ySize">Y-axis direction size of the grid, measured in degrees such that size is distributed to either side of the origin</param>
		/// <param name="xGridSpacing">spacing (in degrees) along the X-axis direction of the graphic grid plane</param>
		/// <param name="yGridSpacing">spacing (in degrees) along the Y-axis direction of the graphic grid plane.</param>
		/// <param name="gridOrigin">Origin of the grid</param>
		public void setupRegularGrid( string _name, ETGridPlane plane,
									  double xSize, double ySize, double xGridSpacing, double yGridSpacing, IPoint3D gridOrigin )
		{
			int xDirCount, yDirCount;
			double xDist, yDist;

			Debugging.AssertCondition( xSize > 0 && ySize > 0 && xGridSpacing > 0 && yGridSpacing > 0,
									   "Error: Bad Graphic Grid Spacing." );

			if ( (xDirCount = (int)(xSize / xGridSpacing)) < 1 )
				xDirCount = 1;
			if ( (yDirCount = (int)(ySize / yGridSpacing)) < 1 )
				yDirCount = 1;

			//round down
			xDist = xDirCount * xGridSpacing;
			yDist = yDirCount * yGridSpacing;

			switch ( plane )
			{
				case ETGridPlane.YZ_PLANE:
					// The unused axis is collapsed to the single value 0 with a count of 1, which
					// puts the grid on the plane through the origin.
					setParameterLimits( 0, 0, 1,
										-xDist / 2, xDist / 2, xDirCount,
										-yDist / 2, yDist / 2, yDirCount );
					m_type = ETGraphicGridType.YZ_PLANE_GRID;
					break;
				case ETGridPlane.XY_PLANE:
					setParameterLimits( -xDist / 2, xDist / 2, xDirCount,
										-yDist / 2, yDist / 2, yDirCount,
										0, 0, 1 );
					m_type = ETGraphicGridType.XY_PLANE_GRID;
					break;
				case ETGridPlane.ZX_PLANE:
					// On the ZX plane the grid's y size and spacing go to the first axis and its x
					// size and spacing to the third, the reverse of the order the two values take
					// in the call.
					setParameterLimits( -yDist / 2, yDist / 2, yDirCount,
										0, 0, 1,
										-xDist / 2, xDist / 2, xDirCount );
					m_type = ETGraphicGridType.ZX_PLANE_GRID;
					break;
				default:
					// An unknown plane leaves the limits and the grid type as they were, while the
					// name and origin are still changed.
					Debugging.AssertCondition( false, "Error: Bad Graphic Grid Type." );
					break;
			}

			m_Name = _name;
			setOrigin( gridOrigin );
		}

		/// <summary>
		/// Sets up a simple line grid
		/// </summary>
		/// <param name="_name">Name to be given to the grid</param>
		/// <param name="direction">Direction 0=x, 1=y, or 2=z</param>
		/// <param name="size">Size of the grid in degrees</param>
		/// <param name="_spacing">spacing (in degrees) of the line points </param>
		/// <param name="gridOrigin">Origin of the grid</param>
		public void setupLineGrid( string _name, int direction, double size, double _spacing, IPoint3D gridOrigin )
		{
			int dirCount;
			double dist;

			Debugging.AssertCondition( size > 0 && _spacing > 0 && direction >= 0 && direction <= 2,
									   "Error: Bad Graphic Grid Size." );

			if ( (dirCount = (int)(size / _spacing)) < 1 )
				dirCount = 1;

			//round down
			dist = dirCount * _spacing;

			switch ( direction )
			{
				case 0:
					// Only the chosen axis gets a span; the other two are fixed at 0 with a count
					// of 1.
					setParameterLimits( -dist / 2, dist / 2, dirCount, 0, 0, 1, 0, 0, 1);
					m_type = ETGraphicGridType.LINE_X_GRAPHIC_GRID;
					break;
				case 1:
					setParameterLimits( 0, 0, 1, -dist / 2, dist / 2, dirCount, 0, 0, 1 );
					m_type = ETGraphicGridType.LINE_Y_GRAPHIC_GRID;
					break;
				case 2:
					setParameterLimits( 0, 0, 1, 0, 0, 1,-dist / 2, dist / 2, dirCount );
					m_type = ETGraphicGridType.LINE_Z_GRAPHIC_GRID;
					break;
				default:
					Debugging.AssertCondition( false, "Error: Bad Graphic Grid." );
					break;
			}

			m_Name = _name;
			setOrigin( gridOrigin );
		}
		#endregion

		/// <summary>
		/// Cube grids return all three planes through the origin and flat grids their own plane;
		/// line grids and any other type give an empty model.
		/// </summary>
		public override ModelVisual3D GetHitTestModel()
		{
			ModelVisual3D retModel = new ModelVisual3D();

			switch ( m_type )
			{
				case ETGraphicGridType.CUBE_GRAPHIC_GRID:
					MakeVisualPlane( ETGraphicGridType.XY_PLANE_GRID, ref retModel );
					MakeVisualPlane( ETGraphicGridType.YZ_PLANE_GRID, ref retModel );
					MakeVisualPlane( ETGraphicGridType.ZX_PLANE_GRID, ref retModel );
					break;
				case ETGraphicGridType.YZ_PLANE_GRID:
				case ETGraphicGridType.ZX_PLANE_GRID:
				case ETGraphicGridType.XY_PLANE_GRID:
					MakeVisualPlane( m_type, ref retModel );
					break;
			}

			return retModel;
		}
	}
}
