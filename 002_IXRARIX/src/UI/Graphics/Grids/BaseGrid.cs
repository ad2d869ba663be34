using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Utilities;

using Ab3d.Visuals;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Media.Media3D;

using IXRARIX.Core.Interfaces;

using System.Threading.Tasks;

using Point3D = IXRARIX.Core.Geometry.Point3D;


namespace IXRARIX.UI.Graphics.Grids
{
    /// <summary>
    /// This is the Base Class for the different type of Graphic Grids that are supported. The common behavior of all grids are
    /// implemented here.
    /// </summary>
    public abstract class BaseGrid
    {
        // The types of Graphical Grids supported.
        public enum ETGraphicGridType
        {
            ADD_NEW_GRID,
            POLAR_GRAPHIC_GRID,
            XY_PLANE_GRID,
            YZ_PLANE_GRID,
            ZX_PLANE_GRID,
            LINE_X_GRAPHIC_GRID,
            LINE_Y_GRAPHIC_GRID,
            LINE_Z_GRAPHIC_GRID,
            IRREGULAR_XY_GRAPHIC_GRID,
            IRREGULAR_YZ_GRAPHIC_GRID,
            IRREGULAR_ZX_GRAPHIC_GRID,
            IRREGULAR_CUBE_GRAPHIC_GRID,
            CUBE_GRAPHIC_GRID,
            SPHERICAL_GRAPHIC_GRID,
            UNKNOWN_GRAPHIC_GRID,
            MAX_GRAPHIC_GRID = UNKNOWN_GRAPHIC_GRID
        }

        public enum ETGridPlane
        {
            XY_PLANE,
            YZ_PLANE,
            ZX_PLANE
        }

        /// <summary>
        /// getGridTypeName indexes this array with the enum value, so its order and length must
        /// match ETGraphicGridType entry for entry. MAX_GRAPHIC_GRID shares the value of
        /// UNKNOWN_GRAPHIC_GRID, so it needs no entry of its own.
        /// </summary>
        public static string[] g_strGridTypes = new string[] 
		{ 
			"ADD_NEW_GRID",
			"POLAR_GRAPHIC_GRID",
			"XY_PLANE_GRID",
			"YZ_PLANE_GRID", 
			"ZX_PLANE_GRID", 
			"LINE_X_GRAPHIC_GRID",
			"LINE_Y_GRAPHIC_GRID",
			"LINE_Z_GRAPHIC_GRID",
            "IRREGULAR_XY_GRAPHIC_GRID",
            "IRREGULAR_YZ_GRAPHIC_GRID",
            "IRREGULAR_ZX_GRAPHIC_GRID",
            "IRREGULAR_CUBE_GRAPHIC_GRID",
            "CUBE_GRAPHIC_GRID",
            "SPHERICAL_GRAPHIC_GRID",
            "UNKNOWN_GRAPHIC_GRID",
        };

        abstract public BaseGrid clone();
        // Generate hit test model. This represents a box around the grid.
        public abstract System.Windows.Media.Media3D.ModelVisual3D GetHitTestModel();

        public ETGraphicGridType m_type;  // The type of graphic grid.
        
        protected String m_Name;          // The name of this grid element.

        /// <summary>
        /// The transformed grid onto which we will add planes. This is the mathematical grid of points transformed using the CAD Transformation Matrix.
        /// </summary>
        protected System.Collections.Generic.List<Point3D> m_GridPoints;
        /// <summary>
        /// The set of Lines perpendicular to the X-Z known previously as Grid-Lines defining the X axis grid.
        /// </summary>
        protected System.Collections.Generic.List<Line3D> m_xGridLines;
        /// <summary>
        /// The set of Lines perpendicular to the X-Z known previously as Grid-Lines defining the Y axis grid.
        /// </summary>
        protected System.Collections.Generic.List<Line3D> m_yGridLines;
        /// <summary>
        /// The set of Lines perpendicular to the X-Y known previously as Grid-Lines defining the Z axis grid.
        /// </summary>
        protected System.Collections.Generic.List<Line3D> m_zGridLines;

        protected bool m_bIsValid;        // Is the current grid data valid.
        protected bool m_bIsVisible;      // Should this grid be displayed.

        protected const int MAX_DIM = 3; // 3-D grids
        protected double[] m_nDivisions;   // Number of grids along each axis.

        protected double[] m_pStart;       // Start location of the Grid.    
        protected double[] m_pEnd;         // End location of the grid.
        protected Point3D m_origin;        // Thif of the grid relative to origin.
        protected double[,] m_rotationMatrix; // Rotation of the object
        private double[] m_Rotation = new double[] { 0d, 0d, 0d };
        protected bool[] m_bIsParameterExpandable; // Should parameter grow or stop when it is outof the limits.

        protected IPoint3D[] m_pOGLVerts;
        protected int m_nOGLVerts;
        // The maximum number of divisions we allow for Graphical Grids.
        public const int MaximumGridLines = 500000;
        public static int DEFAULT_GRID_DIMENSION = 600;
        public static int DEFAULT_GRID_DIVISIONS = 50;

        /// <summary>
        /// The handler is attached once per process, when BaseGrid is first used, and is never
        /// detached.
        /// </summary>
        static BaseGrid()
        {
            BaseGraphics.PreferencesChangedEvent += OnPreferencesChanged;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void OnPreferencesChanged(object sender, System.EventArgs e)
        {
            UpdateStaticObjects();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static void UpdateStaticObjects()
        {
        }

        /// <summary>
        /// When Y is vertical, only the plane grid names are relabelled (XY shows as XZ, and so
        /// on). Every other type falls back to the array lookup. A value outside the enum range
        /// throws IndexOutOfRangeException there.
        /// </summary>
        public static string getGridTypeName(ETGraphicGridType gt, bool yVertical)
        {
            if (yVertical)
            {
                switch (gt)
                {
                    case ETGraphicGridType.XY_PLANE_GRID: return "XZ_PLANE_GRID";
                    case ETGraphicGridType.YZ_PLANE_GRID: return "YX_PLANE_GRID";
                    case ETGraphicGridType.ZX_PLANE_GRID: return "ZY_PLANE_GRID";

                    case ETGraphicGridType.IRREGULAR_XY_GRAPHIC_GRID: return "IRREGULAR_XZ_GRAPHIC_GRID";
                    case ETGraphicGridType.IRREGULAR_YZ_GRAPHIC_GRID: return "IRREGULAR_YX_GRAPHIC_GRID";
                    case ETGraphicGridType.IRREGULAR_ZX_GRAPHIC_GRID: return "IRREGULAR_ZY_GRAPHIC_GRID";
                }
            }
            return g_strGridTypes[(int)gt];
        }

        public override string ToString()
        {
            return m_Name;
        }

        /// <summary>
        /// Writes the BaseGrid object to a binary stream
        /// </summary>
        /// <param name="stream">the binary stream to write to</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public virtual void Write(BinaryWriter stream)
        {
            // version of the file format, written again at the end to detect corrupted files
            stream.Write(20151208);

            stream.Write(m_Name); // name of the grid
            stream.Write((int)m_type); // type of grid represented (see enum above)
            stream.Write(m_bIsValid); // is the grid valid
            stream.Write(m_bIsVisible); // is the grid visible
            // The arrays are indexed 0..2, so m_nDivisions, m_pStart, m_pEnd and
            // m_bIsParameterExpandable must each hold at least three entries before this is
            // called.
            for (int i = 0; i < 3; i++) // write the dimension specifics of the object (as there are 3 dimensions i is limited to 3)
            {
                stream.Write(m_nDivisions[i]); // number of divisions along dimension i
                stream.Write(m_pStart[i]); // start point of dimension i
                stream.Write(m_pEnd[i]); // end point of dimension i
                stream.Write(m_bIsParameterExpandable[i]); // is the dimension capable of being increased in size indefinetly
            }
            stream.Write(m_origin.X); // x co-ordiante of origin
            stream.Write(m_origin.Y); // y co-ordinate of origin
            stream.Write(m_origin.Z); // z co-ordinate of origin

            // All 16 entries of the 4x4 matrix are written, including the unused translation row
            // and column, so the layout stays fixed.
            for (int i = 0; i < 4; i++) // write each value in the 2d matrix representing the rotation of the object
                for (int j = 0; j < 4; j++)
                {
                    stream.Write(m_rotationMatrix[i, j]);
                }

            // the rotation angles about the X, Y and Z axis
            stream.Write(m_Rotation[0]);
            stream.Write(m_Rotation[1]);
            stream.Write(m_Rotation[2]);

            // The version is written again as a trailer. DoubleCheckVersion compares it with the
            // leading value to catch a stream that was misread or cut short.
            stream.Write(20151208);
        }

        /// <summary>
        /// reads the BaseGrid object from a binary stream
        /// </summary>
        /// <param name="stream">stream that has the binary version of the Basegrid object</param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public virtual void Read(BinaryReader stream)
        {
            // reads the version of the file format that was written
            int i1 = IXRARIX.Core.Interfaces.ReadFile.CheckVersion(stream, "BaseGrid", 20151208);

            m_Name = stream.ReadString(); // reads name of the grid
            m_type = (ETGraphicGridType)stream.ReadInt32(); // reads the grid type
            m_bIsValid = stream.ReadBoolean(); // reads is grid valid at the point of writing
            m_bIsVisible = stream.ReadBoolean(); // reads is grid visible at the point of writing
            // for loop reads each dimensions data
            for (int i = 0; i < 3; i++)
            {
                m_nDivisions[i] = stream.ReadDouble(); // number of number of divisions along a axis at the point of writing
                m_pStart[i] = stream.ReadDouble(); // where does a dimension start at the point of writing
                m_pEnd[i] = stream.ReadDouble(); // the end of a dimension at the point of writing
                m_bIsParameterExpandable[i] = stream.ReadBoolean(); // is the dimension expandable indefinetly
            }
            m_origin.X = stream.ReadDouble(); // x coordinate of origin
            m_origin.Y = stream.ReadDouble(); // y coordinate of origin
            m_origin.Z = stream.ReadDouble(); // z coordinate of origin

            for (int i = 0; i < 4; i++) // loops through the rows and columns of the rotation matrix
                for (int j = 0; j < 4; j++)
                {
                    // get the rotation value from the stream
                    m_rotationMatrix[i, j] = stream.ReadDouble();
                }

            // the rotation angles are only present in files of this version or newer
            m_Rotation = new double[3];
            if (i1 >= 20151208)
            {
                m_Rotation[0] = stream.ReadDouble();
                m_Rotation[1] = stream.ReadDouble();
                m_Rotation[2] = stream.ReadDouble();
            }

            // check the version value again to confirm that the file we are reading hasn't changed and we should be compatible with the version we are reading in
            IXRARIX.Core.Interfaces.ReadFile.DoubleCheckVersion(stream, i1);

        }

        public Point3D origin() { return m_origin; }
        public string name() { return m_Name; }
        /// <summary>
        /// Moving the origin shifts every point, so the cached grid is marked stale. It is rebuilt
        /// lazily by closestGridPoint or DrawLines.
        /// </summary>
        public void setOrigin(IPoint3D o) { m_origin.MoveTo(o); m_bIsValid = false; }
        public bool isVisible() { return m_bIsVisible; }

        /// <summary>
        /// This method checks the rotation matrix and returns true if the matrix is not an Identity Transform.
        /// </summary>
        /// <returns></returns>
        private bool isRotationNeeded()
        {
            for (int i = 0; i < 4; ++i)
            {
                for (int j = 0; j < 4; ++j)
                {
                    double d = 0;

                    // This is the i==j elements of the Identity matrix, i.e., all on one axis.
                    if (i == j)
                        d = 1;

                    if (!DoubleUtility.Equals(m_rotationMatrix[i, j], d))
                        return true;
                }
            }
            return false;
        }

        public void setVisibility(bool visible) { m_bIsVisible = visible; }
        public void setName(string _name) { m_Name = _name; }
        public  void UpdateGridData()
        {
            UpdateGridData(true, true, true);
        }

        /// <summary>
        /// This method creates the List of Grid points and the grid lines and the vertices used to draw the lines.
        /// </summary>
        public virtual void UpdateGridData(bool bDoXGridLines, bool bDoYGridLines, bool bDoZGridLines)
        {
            m_GridPoints.Clear();
            m_xGridLines.Clear();
            m_yGridLines.Clear();
            m_zGridLines.Clear();

            bool bDoGridLines = bDoXGridLines || bDoYGridLines || bDoZGridLines;

            double[] interval = new double[MAX_DIM];
            for (int dim = 0; dim < MAX_DIM; dim++)
            {
                // A negative division count leaves the interval undivided, and the branches below
                // then take only the start of that axis.
                interval[dim] = m_pEnd[dim] - m_pStart[dim];
                // A flat dimension gets an interval so large that only its start is sampled.
                if (DoubleUtility.IsZero(interval[dim]) && m_nDivisions[dim] >= 0)
                    interval[dim] = 1e10;
                // Example: start 0, end 600, 50 divisions gives a step of 12, which samples 0, 12,
                // ..., 600 (51 values). The step is added repeatedly, so rounding can push the
                // last value just past the end and drop it.
                if (m_nDivisions[dim] > 0)
                    interval[dim] /= m_nDivisions[dim];
            }

            // Checked once so identity grids skip the per-point matrix multiply.
            bool bIsRotationNeeded = isRotationNeeded();

            double x, y, z;
            Point3D temporaryPoint = null;
            Point3D temporaryPoint1 = null, temporaryPoint2 = null;
            // Every grid point is rotated with the CAD Rotation Matrix and then moved by the origin.
            if (m_nDivisions[0] >= 0 && !DoubleUtility.IsZero(interval[0]))
            {
                // Loop order is X outer, Y, then Z inner. The line lists are therefore ordered
                // that way, and the merge pass below relies on consecutive segments along one axis
                // arriving in sequence.
                for (x = m_pStart[0]; x <= m_pEnd[0]; x += interval[0])
                {
                    if (m_nDivisions[1] >= 0 && !DoubleUtility.IsZero(interval[1]))
                    {
                        for (y = m_pStart[1]; y <= m_pEnd[1]; y += interval[1])
                        {
                            if (m_nDivisions[2] >= 0 && !DoubleUtility.IsZero(interval[2]))
                            {
                                for (z = m_pStart[2]; z <= m_pEnd[2]; z += interval[2])
                                {
                                    temporaryPoint = gridPoint(x, y, z);
                                    if (bIsRotationNeeded)
                                        temporaryPoint.RotateUsingTransformation(m_rotationMatrix);
                                    temporaryPoint.MoveBy(m_origin);
                                    m_GridPoints.Add(temporaryPoint);

                                    // With no line flags set, only points are produced.
                                    if (!bDoGridLines)
                                        continue;

                                    // Line to the next grid point along Z.
                                    temporaryPoint1 = gridPoint(x, y, z);
                                    temporaryPoint2 = gridPoint(x, y, z + interval[2]);
                                    if (bIsRotationNeeded)
                                    {
                                        temporaryPoint1.RotateUsingTransformation(m_rotationMatrix);
                                        temporaryPoint2.RotateUsingTransformation(m_rotationMatrix);
                                    }
                                    temporaryPoint1.MoveBy(m_origin);
                                    temporaryPoint2.MoveBy(m_origin);
                                    // z < end stops a segment from being drawn past the last
                                    // sample. The zero-length test drops segments that collapse
                                    // after rotation, such as those on a flat axis.
                                    if (z < m_pEnd[2] && !DoubleUtility.IsZero(temporaryPoint1.DistanceSquaredTo(temporaryPoint2)))
                                        m_zGridLines.Add(new Line3D(temporaryPoint1, temporaryPoint2));

                                    // Line to the next grid point along Y.
                                    temporaryPoint1 = gridPoint(x, y, z);
                                    temporaryPoint2 = gridPoint(x, y + interval[1], z);
                                    if (bIsRotationNeeded)
                                    {
                                        temporaryPoint1.RotateUsingTransformation(m_rotationMatrix);
                                        temporaryPoint2.RotateUsingTransformation(m_rotationMatrix);
                                    }
                                    temporaryPoint1.MoveBy(m_origin);
                                    temporaryPoint2.MoveBy(m_origin);
                                    if (y < m_pEnd[1] && !DoubleUtility.IsZero(temporaryPoint1.DistanceSquaredTo(temporaryPoint2)))
                                        m_yGridLines.Add(new Line3D(temporaryPoint1, temporaryPoint2));

                                    // Line to the next grid point along X.
                                    temporaryPoint1 = gridPoint(x, y, z);
                                    temporaryPoint2 = gridPoint(x + interval[0], y, z);
                                    if (bIsRotationNeeded)
                                    {
                                        temporaryPoint1.RotateUsingTransformation(m_rotationMatrix);
                                        temporaryPoint2.RotateUsingTransformation(m_rotationMatrix);
                                    }
                                    temporaryPoint1.MoveBy(m_origin);
                                    temporaryPoint2.MoveBy(m_origin);
                                    if (x < m_pEnd[0] && !DoubleUtility.IsZero(temporaryPoint1.DistanceSquaredTo(temporaryPoint2)))
                                        m_xGridLines.Add(new Line3D(temporaryPoint1, temporaryPoint2));
                                }
                            }
                            else
                            {
                                // No sampling along Z: one point at the start of Z.
                                temporaryPoint = new Point3D(gridPoint(x, y, m_pStart[2]));
                                if (bIsRotationNeeded)
                                    temporaryPoint.RotateUsingTransformation(m_rotationMatrix);
                                temporaryPoint.MoveBy(m_origin);
                                m_GridPoints.Add(temporaryPoint);

                                if (!bDoGridLines)
                                    continue;

                                temporaryPoint1 = gridPoint(x, y, m_pStart[2]);
                                temporaryPoint2 = gridPoint(x, y + interval[1], m_pStart[2]);
                                if (bIsRotationNeeded)
                                {
                                    temporaryPoint1.RotateUsingTransformation(m_rotationMatrix);
                                    temporaryPoint2.RotateUsingTransformation(m_rotationMatrix);
                                }
                                temporaryPoint1.MoveBy(m_origin);
                                temporaryPoint2.MoveBy(m_origin);
                                if (y < m_pEnd[1] && !DoubleUtility.IsZero(temporaryPoint1.DistanceSquaredTo(temporaryPoint2)))
                                    m_yGridLines.Add(new Line3D(temporaryPoint1, temporaryPoint2));

                                temporaryPoint1 = gridPoint(x, y, m_pStart[2]);
                                temporaryPoint2 = gridPoint(x + interval[0], y, m_pStart[2]);
                                if (bIsRotationNeeded)
                                {
                                    temporaryPoint1.RotateUsingTransformation(m_rotationMatrix);
                                    temporaryPoint2.RotateUsingTransformation(m_rotationMatrix);
                                }
                                temporaryPoint1.MoveBy(m_origin);
                                temporaryPoint2.MoveBy(m_origin);
                                if (x < m_pEnd[0] && !DoubleUtility.IsZero(temporaryPoint1.DistanceSquaredTo(temporaryPoint2)))
                                    m_xGridLines.Add(new Line3D(temporaryPoint1, temporaryPoint2));
                            }
                        }
                    }
                    else
                    {
                        // No sampling along Y: one point at the start of Y and Z.
                        temporaryPoint = gridPoint(x, m_pStart[1], m_pStart[2]);
                        if (bIsRotationNeeded)
                            temporaryPoint.RotateUsingTransformation(m_rotationMatrix);
                        temporaryPoint.MoveBy(m_origin);
                        m_GridPoints.Add(temporaryPoint);

                        if (!bDoGridLines)
                            continue;

                        temporaryPoint1 = gridPoint(x, m_pStart[1], m_pStart[2]);
                        temporaryPoint2 = gridPoint(x + interval[0], m_pStart[1], m_pStart[2]);
                        if (bIsRotationNeeded)
                        {
                            temporaryPoint1.RotateUsingTransformation(m_rotationMatrix);
                            temporaryPoint2.RotateUsingTransformation(m_rotationMatrix);
                        }
                        temporaryPoint1.MoveBy(m_origin);
                        temporaryPoint2.MoveBy(m_origin);
                        if (x < m_pEnd[0] && !DoubleUtility.IsZero(temporaryPoint1.DistanceSquaredTo(temporaryPoint2)))
                            m_xGridLines.Add(new Line3D(temporaryPoint1, temporaryPoint2));
                    }
                }
            }

            // Set before the vertex pass, so the grid counts as valid even when no lines are
            // produced.
            m_bIsValid = true;

            // Build the line vertices. A segment that continues a collinear segment of the same axis is merged into it.
            var pOGLVerts = new IPoint3D[(m_xGridLines.Count() + m_yGridLines.Count() + m_zGridLines.Count()) * 2];

            // firstVert restricts the merge search to segments of the axis being processed, so X,
            // Y and Z segments are never joined with each other.
            int firstVert = 0;
            int vertIndex = 0;
            if (bDoXGridLines)
            {
                for (int k = 0; k < m_xGridLines.Count(); k++)
                {
                    var start = m_xGridLines[k].StartPoint;
                    var end = m_xGridLines[k].EndPoint;
                    var segment = new Line3D(start, end);
                    bool skip = false;
                    for (int i = firstVert; i < vertIndex; i += 2)
                    {
                        // A segment merges only into a stored segment whose end point coincides
                        // with its own start.
                        if (!DoubleUtility.IsZero(pOGLVerts[i + 1].DistanceSquaredTo(start)))
                            continue;
                        if (new Line3D(pOGLVerts[i], pOGLVerts[i + 1]).IsParallel(segment))
                        {
                            // Whichever stored endpoint is nearer the new end is moved to it. This
                            // keeps the merged segment spanning the full run, whichever way it was
                            // stored.
                            if (end.DistanceSquaredTo(pOGLVerts[i + 1]) < end.DistanceSquaredTo(pOGLVerts[i]))
                                pOGLVerts[i + 1] = end;
                            else
                                pOGLVerts[i] = end;
                            skip = true;
                            break;
                        }
                    }

                    if (!skip)
                    {
                        pOGLVerts[vertIndex++] = start;
                        pOGLVerts[vertIndex++] = end;
                    }
                }
            }

            firstVert = vertIndex;
            if (bDoYGridLines)
            {
                for (int k = 0; k < m_yGridLines.Count(); k++)
                {
                    var start = m_yGridLines[k].StartPoint;
                    var end = m_yGridLines[k].EndPoint;
                    var segment = new Line3D(start, end);
                    bool skip = false;
                    for (int i = firstVert; i < vertIndex; i += 2)
                    {
                        if (!DoubleUtility.IsZero(pOGLVerts[i + 1].DistanceSquaredTo(start)))
                            continue;
                        if (new Line3D(pOGLVerts[i], pOGLVerts[i + 1]).IsParallel(segment))
                        {
                            if (end.DistanceSquaredTo(pOGLVerts[i + 1]) < end.DistanceSquaredTo(pOGLVerts[i]))
                                pOGLVerts[i + 1] = end;
                            else
                                pOGLVerts[i] = end;
                            skip = true;
                            break;
                        }
                    }
                    if (!skip)
                    {
                        pOGLVerts[vertIndex++] = start;
                        pOGLVerts[vertIndex++] = end;
                    }
                }
            }

            firstVert = vertIndex;
            if (bDoZGridLines)
            {
                for (int k = 0; k < m_zGridLines.Count(); k++)
                {
                    var start = m_zGridLines[k].StartPoint;
                    var end = m_zGridLines[k].EndPoint;
                    
                    var segment = new Line3D(start, end);
                    bool skip = false;
                    for (int i = firstVert; i < vertIndex; i += 2)
                    {
                        if (!DoubleUtility.IsZero(pOGLVerts[i + 1].DistanceSquaredTo(start)))
                            continue;
                        if (new Line3D(pOGLVerts[i], pOGLVerts[i + 1]).IsParallel(segment))
                        {
                            if (end.DistanceSquaredTo(pOGLVerts[i + 1]) < end.DistanceSquaredTo(pOGLVerts[i]))
                                pOGLVerts[i + 1] = end;
                            else
                                pOGLVerts[i] = end;
                            skip = true;
                            break;
                        }
                    }
                    if( !skip)
                    {
                        pOGLVerts[vertIndex++] = start;
                        pOGLVerts[vertIndex++] = end;
                    }
                }
            }

            // Trimmed copy holding only the vertices actually used, so DrawLines can walk the
            // whole array.
            m_nOGLVerts = vertIndex;
            m_pOGLVerts = new IPoint3D[vertIndex];
            for (int k = 0; k < vertIndex; ++k)
                m_pOGLVerts[k] = pOGLVerts[k];

            // THIS IS VERY IMPORTANT. When we move the grid points, sometimes multiple grids points overlap on the same place. Due to floating point
            // precision errors, the value of the grid points can change in the order of 0.001. We really don't want to deal with that. Here we are picking
            // up the unique grid points. 
            m_GridPoints = m_GridPoints.DistinctBy(g => g.ToString()).ToList();
        }

        /// <summary>
        /// This method return the location of the point based on the origin, range and divisions. All the grid points are evenly spread out along the range with the number of divisions.
        /// </summary>
        /// <param name="p1"> The first parameter of the grid point.</param>
        /// <param name="p2"> The second parameter of the grid point.</param>
        /// <param name="p3"> The third parameter of the grid point.</param>
        /// <returns></returns>
        protected virtual Point3D gridPoint(double p1, double p2, double p3)
        {
            Debugging.AssertCondition(false, "Unknown 3D Grid. Returning Point.");

            return new Point3D();
        }

        /*!
		 * Returns the point on the grid that is nearest to the passed-in point.
		 * This is determined by comparing the distances between the pt and the grid points.
		 * This method is currently used only for graphical grids.
		 * \param pt - the point to find the point in the grid nearest to.
		 * \param distance_out - the distance between the nearest point in the grid and the pt.
		 * \return the point in the grid nearest to pt. If the grid is invalid, (0, 0, 0) is returned. 
		 */
        public Point3D closestGridPoint(Point3D pt, out double distance_out)
        {
            distance_out = 1e+30;

            // Rebuilds a stale grid first. A failed rebuild falls through to the fixed (0,0,0)
            // result with distance 1e30.
            if (!m_bIsValid)
            {
                UpdateGridData();
            }

            if (!m_bIsValid)
            {
                return new Point3D(0, 0, 0);
            }

            // http://msdn.microsoft.com/en-us/library/dd460693.aspx

            // The sync object guards the shared result.
            object sync = new object();

            // ParallelOptions limits the degree of parallelism.
            ParallelOptions options = new ParallelOptions();
            // set max concurrency to the number of real cores
            options.MaxDegreeOfParallelism = Math.Max(1, System.Environment.ProcessorCount / 2);

            double closest = Double.MaxValue;
            Point3D closestLoc = null;
            Parallel.ForEach(
                m_GridPoints,
                options,
                                // localInit
                () => { return new Tuple<double, Point3D>(Double.MaxValue, null); },
                                    // body
                (location, loopState, localState) =>
                {
                    double dist2 = pt.DistanceSquaredTo(location);
                    if (dist2 < localState.Item1)
                        localState = new Tuple<double, Point3D>(dist2, location);
                    return localState;
                },
                                 localFinally =>
                                 {
                                     lock (sync){
                                             // Strict less-than means a tie between workers keeps
                                             // whichever result merged first, so equal-distance
                                             // points can return either one.
                                             if(localFinally.Item1 < closest)
                                             {
                                                 closest = localFinally.Item1;
                                                 closestLoc = localFinally.Item2;
                                             }}
                                 });
            distance_out = Math.Sqrt(closest);

            return closestLoc;

        }

        /// <summary>
        /// Only stores the ranges and marks the grid stale. Nothing is rebuilt until the grid is
        /// next used. The int division counts are held as doubles.
        /// </summary>
        public void setParameterLimits(double ps1, double pe1, int n1,
                double ps2, double pe2, int n2,
                double ps3, double pe3, int n3)
        {
            m_bIsValid = false;
            m_pStart[0] = ps1; m_pEnd[0] = pe1; m_nDivisions[0] = n1;
            m_pStart[1] = ps2; m_pEnd[1] = pe2; m_nDivisions[1] = n2;
            m_pStart[2] = ps3; m_pEnd[2] = pe3; m_nDivisions[2] = n3;
        }

        /// <summary>
        /// This methods stores the Rotation matrix that will be applied to the Cube Grid. The X, Y, Z values will be used normally
        /// by the Graphic Grids to construct the cube grid. We then apply the rotation matrix on X-Y and Z and then calculate line coordinates in XYZ.
        /// </summary>
        /// <param name="angX">Amount of radian rotation about the X-Axis</param>
        /// <param name="angY">Amount of radian rotation about the Y-Axis</param>
        /// <param name="angZ">Amount of radian rotation about the Z-Axis</param>
        public void setRotationUsingAngles(double angX, double angY, double angZ)
        {
            double[,] temp = calcRotationMatrix(angX, angY, angZ);
            for (int i = 0; i < 4; ++i)
                for (int j = 0; j < 4; ++j)
                    m_rotationMatrix[i, j] = temp[i, j];

            m_bIsValid = false;

            m_Rotation[0] = angX;
            m_Rotation[1] = angY;
            m_Rotation[2] = angZ;
        }

        /// <summary>
        /// This methods stores the Rotation matrix that will be applied to the Cube Grid. The X, Y, Z values will be used normally
        /// by the Graphic Grids to construct the cube grid. We then apply the rotation matrix on X-Y and Z and then calculate line coordinates in XYZ.
        /// </summary>
        /// <param name="angles">Point3D that represents the angle of the Pitch, Yaw and Roll</param>
        public void setRotationUsingAngles(Point3D angles)
        {
            // Unlike the other overload, the angles are negated before building the matrix, while
            // the stored angles keep the caller's sign. The grid is rebuilt at once.
            double[,] temp = calcRotationMatrix(-angles.X, -angles.Y, -angles.Z);
            for (int i = 0; i < 4; ++i)
                for (int j = 0; j < 4; ++j)
                    m_rotationMatrix[i, j] = temp[i, j];

            UpdateGridData();

            m_Rotation[0] = angles.X;
            m_Rotation[1] = angles.Y;
            m_Rotation[2] = angles.Z;
        }

        /// <summary>
        /// This method return the 3d extents
        /// </summary>
        /// <returns></returns>
        public virtual Point3D extents()
        {
            return new Point3D(
                m_pEnd[0] - m_pStart[0],
                m_pEnd[1] - m_pStart[1],
                m_pEnd[2] - m_pStart[2]
            );
        }

        /// <summary>
        /// This method return the 3d spacing
        /// </summary>
        /// <returns></returns>
        public Point3D spacing()
        {
            Point3D ext = extents();
            Point3D p = new Point3D(0, 0, 0);

            if (m_nDivisions[0] != 0)
            {
                p.X = ext.X / m_nDivisions[0];
            }
            if (m_nDivisions[1] != 0)
            {
                p.Y = ext.Y / m_nDivisions[1];
            }
            if (m_nDivisions[2] != 0)
            {
                p.Z = ext.Z / m_nDivisions[2];
            }

            return p;
        }

        public System.Collections.Generic.List<Point3D> GridPoints
        {
            get { return m_GridPoints; }
        }

        /// <summary>
        /// This method returns the number of divisions along all 3 axes
        /// </summary>
        /// <returns></returns>
        public Point3D divisions()
        {
            Point3D divs = new Point3D(m_nDivisions[0], m_nDivisions[1], m_nDivisions[2]);

            // Negative numbers of divisions are reported as zero
            if (divs[0] < 0)
            {
                divs[0] = 0;
            }
            if (divs[1] < 0)
            {
                divs[1] = 0;
            }
            if (divs[2] < 0)
            {
                divs[2] = 0;
            }

            return divs;
        }

        /// <summary>
        /// This method returns the x, y, z rotation
        /// </summary>
        /// <returns></returns>
        public Point3D rotation()
        {
            return new Point3D(m_Rotation[0], m_Rotation[1], m_Rotation[2]);
        }

        /// <summary>
        /// ext is the full size, split evenly about zero, because the origin is added later to
        /// every point. Example: ext X 600 gives -300..300.
        /// </summary>
        public virtual void setExtents(Point3D ext)
        {
            // location of 1st index - at start
            m_pStart[0] = -ext.X / 2;
            // location of 2nd index - at start
            m_pStart[1] = -ext.Y / 2;
            // location of 3rd index - at start
            m_pStart[2] = -ext.Z / 2;
            // location of 1st index - at end
            m_pEnd[0] = ext.X / 2;
            // location of 2nd index - at end
            m_pEnd[1] = ext.Y / 2;
            // location of 3rd index - at end
            m_pEnd[2] = ext.Z / 2;
            UpdateGridData();
        }

        /// <summary>
        /// Centred on zero, not on the origin, because the origin is added later to every point.
        /// Example: spacing 12 with 50 divisions gives a width of 300, so -300..300.
        /// </summary>
        public virtual void setSpacing(Point3D sp)
        {
            // This is the size of the extent on the 1st index
            double width = sp.X * m_nDivisions[0] / 2;
            // Location of 1st index - at start
            m_pStart[0] = -width;
            // Location of 1st index - at end
            m_pEnd[0] = width;
            // This is the size of the extent on the 2nd index
            double height = sp.Y * m_nDivisions[1] / 2;
            // Location of 2nd index - at start
            m_pStart[1] = -height;
            // Location of 2nd index - at end
            m_pEnd[1] = height;
            // This is the size of the extent on the 3rd index
            double depth = sp.Z * m_nDivisions[2] / 2;
            // Location of 3rd index - at start
            m_pStart[2] = -depth;
            // Location of 3rd index - at end
            m_pEnd[2] = depth;
            UpdateGridData();
        }

        /// <summary>
        /// This method get the non-integer part of the number and store it ipart
        /// </summary>
        /// <param name="orig"></param>
        /// <param name="ipart"></param>
        /// <returns></returns>
        protected double modf(double orig, out double ipart)
        {
            ipart = (int)Math.Floor(orig);
            return orig - ipart;
        }

        /// <summary>
        /// This method sets the extents and the spacing
        /// </summary>
        /// <param name="ext"></param>
        /// <param name="sp"></param>
        public virtual void setExtentsAndSpacing(Point3D ext, Point3D sp)
        {
            // Point3D is a class, so ext2 is the caller's object. The rounded values are written
            // back into the ext argument.
            Point3D ext2 = ext;

            // Adjust extents to a multiple of spacing and set up the number of divisions using a Center Origin.
            // An axis with a zero spacing or extent keeps its number of divisions.
            if (!DoubleUtility.IsZero(sp.X) && !DoubleUtility.IsZero(ext2.X))
            {
                double ipart;

                if (!DoubleUtility.IsZero(modf(ext2.X / sp.X, out ipart)))
                {
                    // Example: ext 100, spacing 30 gives 3.33. It rounds up to 4 × 30 = 120, so
                    // the divisions become 2 × 120 / 30 = 8.
                    ext2.X = (((int)(ext2.X / sp.X)) + 1) * sp.X;
                }
                m_nDivisions[0] = (int)(2 * ext2.X / sp.X);
            }
            if (!DoubleUtility.IsZero(sp.Y) && !DoubleUtility.IsZero(ext2.Y))
            {
                double ipart;

                if (!DoubleUtility.IsZero(modf(ext2.Y / sp.Y, out ipart)))
                {
                    ext2.Y = (((int)(ext2.Y / sp.Y)) + 1) * sp.Y;
                }
                m_nDivisions[1] = (int)(2 * ext2.Y / sp.Y);
            }
            if (!DoubleUtility.IsZero(sp.Z) && !DoubleUtility.IsZero(ext2.Z))
            {
                double ipart;

                if (!DoubleUtility.IsZero(modf(ext2.Z / sp.Z, out ipart)))
                {
                    ext2.Z = (((int)(ext2.Z / sp.Z)) + 1) * sp.Z;
                }
                m_nDivisions[2] = (int)(2 * ext2.Z / sp.Z);
            }

            // Now compute new extents
            double width = ext2.X;
            double height = ext2.Y;
            double depth = ext2.Z;
            // Location of 1st Index - at start
            m_pStart[0] = -width;
            // Location of 2nd Index - at start
            m_pStart[1] = -height;
            // Location of 3rd Index - at start
            m_pStart[2] = -depth;
            // Location of 1st Index - at end
            m_pEnd[0] = width;
            // Location of 2nd Index - at end
            m_pEnd[1] = height;
            // Location of 3rd Index - at end
            m_pEnd[2] = depth;

            UpdateGridData();
        }

        /// <summary>
        /// This method sets the divisions
        /// </summary>
        /// <param name="divs"></param>
        public virtual void setDivisions(Point3D divs)
        {
            // Keep the current spacing, taken from the present extents and divisions.
            Point3D ext = extents();
            Point3D sp = new Point3D(0, 0, 0);

            // An axis with zero divisions has zero spacing, so any new count on that axis
            // collapses its extent to the origin.
            if (m_nDivisions[0] != 0)
            {
                sp.X = ext.X / m_nDivisions[0];
            }

            if (m_nDivisions[1] != 0)
            {
                sp.Y = ext.Y / m_nDivisions[1];
            }

            if (m_nDivisions[2] != 0)
            {
                sp.Z = ext.Z / m_nDivisions[2];
            }

            // Adjust start, end and number divisions on each parameter
            m_nDivisions[0] = (int)divs.X;
            m_nDivisions[1] = (int)divs.Y;
            m_nDivisions[2] = (int)divs.Z;

            // Now compute new extents
            double width = m_nDivisions[0] * sp.X;
            double height = m_nDivisions[1] * sp.Y;
            double depth = m_nDivisions[2] * sp.Z;
            // Location of 1st Index - at start


            m_pStart[0] = -width / 2;
            // Location of 2nd Index - at start
            m_pStart[1] = -height / 2;
            // Location of 3rd Index - at start
            m_pStart[2] = -depth / 2;
            // Location of 1st Index - at end
            m_pEnd[0] = width / 2;
            // Location of 2nd Index - at end
            m_pEnd[1] = height / 2;
            // Location of 3rd Index - at end
            m_pEnd[2] = depth / 2;

            UpdateGridData();
           
        }

        /// <summary>
        /// Appends the cached vertices in pairs, one pair per line segment. The collection is only
        /// added to, never cleared.
        /// </summary>
        public void DrawLines(ref Point3DCollection parent)
        {
            if (!m_bIsValid)
            {
                UpdateGridData();
            }

            if (m_pOGLVerts == null)
            {
                return;
            }
            
            // The division rounds down, so an odd trailing vertex would be ignored. Each segment
            // always stores two.
            var pCount = m_pOGLVerts.Length / 2;
            for (int i = 0; i < pCount * 2; i += 2)
            {
                parent.Add(m_pOGLVerts[i].ToMediaPoint3D());
                parent.Add(m_pOGLVerts[i + 1].ToMediaPoint3D());
            }
        }

        /// <summary>
        /// Calculates the rotation matrix for the given rotations by way of a quaternion.
        /// </summary>
        /// <param name="a">Amount of radian rotation about the X-Axis</param>
        /// <param name="b">Amount of radian rotation about the Y-Axis</param>
        /// <param name="c">Amount of radian rotation about the Z-Axis</param>
        /// <returns></returns>
        private double[,] calcRotationMatrix(double a, double b, double c)
        {
            double cosa = Math.Cos(a / 2);
            double cosb = Math.Cos(b / 2);
            double cosc = Math.Cos(c / 2);
            double sina = Math.Sin(a / 2);
            double sinb = Math.Sin(b / 2);
            double sinc = Math.Sin(c / 2);

            double cosbcosc = cosb * cosc;
            double sinbsinc = sinb * sinc;

            double w = cosa * cosbcosc + sina * sinbsinc;
            double x = sina * cosbcosc - cosa * sinbsinc;
            double y = cosa * sinb * cosc + sina * cosb * sinc;
            double z = cosa * cosb * sinc - sina * sinb * cosc;

            return quaternionToRotationMatrix(w, x, y, z);
        }

        /// <summary>
        /// Converts the quaternion (w, x, y, z) into a 4x4 rotation matrix.
        /// </summary>
        private double[,] quaternionToRotationMatrix(double w, double x, double y, double z)
        {
            double x2 = x + x;
            double y2 = y + y;
            double z2 = z + z;

            double xx = x * x2;
            double xy = x * y2;
            double xz = x * z2;
            double yy = y * y2;
            double yz = y * z2;
            double zz = z * z2;
            double wx = w * x2;
            double wy = w * y2;
            double wz = w * z2;

            // The rotation sits in the upper 3x3 block, with indices laid out as [col,row]
            // relative to the usual row-major form. The translation entries are zero and [3,3] is
            // 1. RotateUsingTransformation consumes this layout.
            double[,] returnMat = new double[4, 4];
            returnMat[0, 0] = 1 - (yy + zz);
            returnMat[1, 0] = xy - wz;
            returnMat[2, 0] = xz + wy;
            returnMat[3, 0] = 0;
            returnMat[0, 1] = xy + wz;
            returnMat[1, 1] = 1 - (xx + zz);
            returnMat[2, 1] = yz - wx;
            returnMat[3, 1] = 0;
            returnMat[0, 2] = xz - wy;
            returnMat[1, 2] = yz + wx;
            returnMat[2, 2] = 1 - (xx + yy);
            returnMat[3, 2] = 0;
            returnMat[0, 3] = 0;
            returnMat[1, 3] = 0;
            returnMat[2, 3] = 0;
            returnMat[3, 3] = 1;

            return returnMat;
        }

        /// <summary>
        /// Extracts the rotations about the X, Y and Z axis from a rotation matrix.
        /// </summary>
        private Point3D rotationMatrixToAngles(double[,] matrix)
        {
            double[] m = new double[9];
            m[0] = matrix[0, 0];
            m[1] = matrix[0, 1];
            m[2] = matrix[0, 2];
            m[3] = matrix[1, 0];
            m[4] = matrix[1, 1];
            m[5] = matrix[1, 2];
            m[6] = matrix[2, 0];
            m[7] = matrix[2, 1];
            m[8] = matrix[2, 2];

            double angX, angY, angZ;
            // At exactly ±1 the Y angle is ±90° and X and Z cannot be separated. Z is fixed at 0
            // and the combined turn is put into X.
            if (m[2] < 1)
            {
                if (m[2] > -1)
                {
                    angY = Math.Asin(m[2]);
                    angX = Math.Atan2(-m[5], m[8]);
                    angZ = Math.Atan2(-m[1], m[0]);
                }
                else
                {
                    angY = -Math.PI / 2;
                    angX = -Math.Atan2(m[3], m[4]);
                    angZ = 0;
                }
            }
            else
            {
                angY = Math.PI / 2;
                angX = Math.Atan2(m[3], m[4]);
                angZ = 0;
            }

            return new Point3D(angX, angY, angZ);
        }

        /// <summary>
        /// Only the plane grid types add planes. All other types leave the visual unchanged.
        /// </summary>
        protected void MakeVisualPlane(ETGraphicGridType type, ref ModelVisual3D visual)
        {
            // One plane is placed at every division along the axis normal to the plane. The planes are spread evenly over the extents,
            // centered on the grid's origin, and the axis is rotated with the grid.
            switch (type)
            {
                case ETGraphicGridType.XY_PLANE_GRID:
                case ETGraphicGridType.IRREGULAR_XY_GRAPHIC_GRID:
                    {
                        // One plane per sample along Z. Example: 4 divisions over an extent of 600
                        // gives 5 planes at -300, -150, 0, 150, 300. A negative count clamps to a
                        // single plane through the origin.
                        int zDim = (int)m_nDivisions[2] + 1;
                        if (zDim < 1)
                            zDim = 1;

                        double gridDStart = -extents().Z / 2;
                        if (zDim == 1)
                            gridDStart = 0;
                        double gridDSpacing = (zDim > 1) ? extents().Z / (zDim - 1) : 0;

                        Point3D zAxis = new Point3D(0, 0, 1);
                        // The stepping direction is rotated with the grid, so the planes follow
                        // the grid's orientation.
                        zAxis.RotateUsingTransformation(m_rotationMatrix);

                        for (int zIndex = 0; zIndex < zDim; zIndex++)
                        {
                            AddPlaneToVisual(ref visual, ETGridPlane.XY_PLANE, new Point3D(m_origin.X + gridDStart * zAxis.X, m_origin.Y + gridDStart * zAxis.Y, m_origin.Z + gridDStart * zAxis.Z));
                            gridDStart += gridDSpacing;
                        }
                        break;
                    }
                case ETGraphicGridType.YZ_PLANE_GRID:
                case ETGraphicGridType.IRREGULAR_YZ_GRAPHIC_GRID:
                    {
                        int xDim = (int)m_nDivisions[0] + 1;
                        if (xDim < 1)
                            xDim = 1;

                        double gridWStart = -extents().X / 2;
                        if (xDim == 1)
                            gridWStart = 0;
                        double gridWSpacing = (xDim > 1) ? extents().X / (xDim - 1) : 0;

                        Point3D xAxis = new Point3D(1, 0, 0);
                        xAxis.RotateUsingTransformation(m_rotationMatrix);

                        for (int xIndex = 0; xIndex < xDim; xIndex++)
                        {
                            AddPlaneToVisual(ref visual, ETGridPlane.YZ_PLANE, new Point3D(m_origin.X + gridWStart * xAxis.X, m_origin.Y + gridWStart * xAxis.Y, m_origin.Z + gridWStart * xAxis.Z));
                            gridWStart += gridWSpacing;
                        }
                        break;
                    }
                case ETGraphicGridType.ZX_PLANE_GRID:
                case ETGraphicGridType.IRREGULAR_ZX_GRAPHIC_GRID:
                    {
                        int yDim = (int)m_nDivisions[1] + 1;
                        if (yDim < 1)
                            yDim = 1;

                        double gridHStart = -extents().Y / 2;
                        if (yDim == 1)
                            gridHStart = 0;
                        double gridHSpacing = (yDim > 1) ? extents().Y / (yDim - 1) : 0;

                        Point3D yAxis = new Point3D(0, 1, 0);
                        yAxis.RotateUsingTransformation(m_rotationMatrix);

                        for (int yIndex = 0; yIndex < yDim; yIndex++)
                        {
                            AddPlaneToVisual(ref visual, ETGridPlane.ZX_PLANE, new Point3D(m_origin.X + gridHStart * yAxis.X, m_origin.Y + gridHStart * yAxis.Y, m_origin.Z + gridHStart * yAxis.Z));
                            gridHStart += gridHSpacing;
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Adds one transparent plane, sized to the grid's two in-plane extents and rotated with
        /// the grid. A plane with zero or negative size on either side is not added.
        /// </summary>
        protected void AddPlaneToVisual(ref ModelVisual3D visual, ETGridPlane gridPlane, Point3D offset)
        {
            Point3D normal = null, height = null;
            Size size_x = new Size(1, 1);
            switch (gridPlane)
            {
                case ETGridPlane.XY_PLANE:
                    normal = new Point3D(0, 0, 1);
                    height = new Point3D(0, 1, 0);
                    size_x = new Size(extents().X, extents().Y);
                    break;
                case ETGridPlane.YZ_PLANE:
                    normal = new Point3D(1, 0, 0);
                    height = new Point3D(0, 0, 1);
                    size_x = new Size(extents().Y, extents().Z);
                    break;
                case ETGridPlane.ZX_PLANE:
                    normal = new Point3D(0, 1, 0);
                    height = new Point3D(1, 0, 0);
                    size_x = new Size(extents().Z, extents().X);
                    break;
            }

            if (normal != null && height != null && size_x.Height > 0 && size_x.Width > 0)
            {
                normal.RotateUsingTransformation(m_rotationMatrix);
                height.RotateUsingTransformation(m_rotationMatrix);

                // Change the scale to 50, so that we can cover the whole parameter space.
                PlaneVisual3D planeVisual = new PlaneVisual3D()
                {
                    CenterPosition = new System.Windows.Media.Media3D.Point3D(offset.X, offset.Y, offset.Z),
                    HeightCellsCount = 2,
                    WidthCellsCount = 2,
                    Size = new Size(size_x.Width * 50, size_x.Height * 50),
                    Normal = new System.Windows.Media.Media3D.Vector3D(normal.X, normal.Y, normal.Z),
                    HeightDirection = new System.Windows.Media.Media3D.Vector3D(height.X, height.Y, height.Z),
                    Material = new DiffuseMaterial(Brushes.Transparent)
                };
                // The same transparent material is used on both faces, so the plane is present
                // from either side.
                planeVisual.BackMaterial = planeVisual.Material;
                visual.Children.Add(planeVisual);
            }
        }
    }
}
