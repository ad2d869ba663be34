/*
 * Maps polar coordinates to Cartesian points and keeps three axis ranges in the inherited
 * m_pStart, m_pEnd and m_nDivisions arrays: radius (axis 0), angle (axis 1) and height (axis 2).
 * The range setters differ in which inputs they take, but each one writes all six bounds and then
 * calls UpdateGridData so the base class can rebuild the grid from them. Radius and angle start at
 * zero, and height is placed around zero. A separate method builds a stack of transparent circles
 * from the same ranges.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Ab3d.DXEngine;
using Ab3d.Common.Cameras;
using Ab3d.Visuals;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using Point3D = IXRARIX.Core.Geometry.Point3D;


namespace IXRARIX.UI.Graphics.Grids
{
    public class PolarGrid : BaseGrid
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public PolarGrid(PolarGrid g) : base(g)
        { }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public override BaseGrid clone()
        { return new PolarGrid(this); }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
protected override Point3D gridPoint(double r, double theta, double z)
        {
            double x, y;
            // Theta is used in radians by Math.Cos and Math.Sin; for example, r = 2 and theta =
            // π/2 give roughly (0, 2, z).
            x = r * Math.Cos(theta);
            y = r * Math.Sin(theta);
            return new Point3D(x, y, z);
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]

public override void UpdateGridData(bool bDoXGridLines, bool bDoYGridLines, bool bDoZGridLines)
        { base.UpdateGridData(bDoXGridLines, bDoYGridLines, bDoZGridLines); }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public override void setExtents(Point3D ext)
        {
            double dz = ext.Z / 2;
            // The radius and angle run from 0, while Z is centred on zero with half the extent on either side.
            m_pStart[0] = 0;
            m_pEnd[0] = ext.X;
            m_pStart[1] = 0;
            m_pEnd[1] = ext.Y;
            m_pStart[2] = -dz;
            m_pEnd[2] = dz;
            // This is called last, so the rebuild sees all six new bounds.
            UpdateGridData();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public override void setSpacing(Point3D sp)
        {
            double dx, dy, dz;
            // Each span is the spacing times the current division count; for example, a spacing of
            // 0.5 with 4 radial divisions gives a radius end of 2, and the Z span is then split
            // evenly about zero.
            dx = sp.X * m_nDivisions[0]; dy = sp.Y * m_nDivisions[1]; dz = sp.Z * m_nDivisions[2];
            m_pStart[0] = 0;
            m_pEnd[0] = dx;
            m_pStart[1] = 0;
            m_pEnd[1] = dy;
            m_pStart[2] = -dz / 2;
            m_pEnd[2] = dz / 2;
            UpdateGridData();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public override void setDivisions(Point3D divs)
        {
            Point3D ext;
            Point3D sp;
            double x, y, z;

            sp = new Point3D(0, 0, 0);

            m_nDivisions[0] = (int)divs.X;
            m_nDivisions[1] = (int)divs.Y;
            m_nDivisions[2] = (int)divs.Z;

            ext = extents();

            // An axis with zero divisions keeps a spacing of 0, which collapses its range to zero
            // length.
            if (m_nDivisions[0] != 0) sp.X = ext.X / m_nDivisions[0];
            // The angular spacing always comes from a full turn, whatever extents().Y is; for
            // example, 8 divisions give π/4.
            if (m_nDivisions[1] != 0) sp.Y = 2 * Math.PI / m_nDivisions[1];
            if (m_nDivisions[2] != 0) sp.Z = ext.Z / m_nDivisions[2];

            // Multiplying back gives roughly the old X and Z extents, while the angle end becomes
            // 2π.
            x = m_nDivisions[0] * sp.X;
            y = m_nDivisions[1] * sp.Y;
            z = m_nDivisions[2] * sp.Z;

            m_pStart[0] = 0;
            m_pEnd[0] = x;
            m_pStart[1] = 0;
            m_pEnd[1] = y;
            m_pStart[2] = -z / 2.0;
            m_pEnd[2] = z / 2.0;
            UpdateGridData();
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]

public override void setExtentsAndSpacing(Point3D ext, Point3D sp)
        {
            Point3D p;

            double x, y, z;
            double temp;

            p = ext;
            // An axis whose spacing or extent is zero is skipped and keeps its previous division
            // count.
            if (!DoubleUtility.IsZero(sp.X) && !DoubleUtility.IsZero(p.X))
            {
                // A ratio that is not whole raises the extent to the next multiple of the spacing;
                // for example, an extent of 5 with a spacing of 2 gives a ratio of 2.5, so p.X
                // becomes 6 and there are 3 divisions.
                if (!DoubleUtility.IsZero(modf((p.X / sp.X), out temp))) p.X = ((int)(p.X / sp.X) + 1) * sp.X;
                m_nDivisions[0] = (int)(p.X / sp.X);
            }
            if (!DoubleUtility.IsZero(sp.Y) && !DoubleUtility.IsZero(p.Y))
            {
                if (!DoubleUtility.IsZero(modf((p.Y / sp.Y), out temp))) p.Y = ((int)(p.Y / sp.Y) + 1) * sp.Y;
                m_nDivisions[1] = (int)(p.Y / sp.Y);
            }
            if (!DoubleUtility.IsZero(sp.Z) && !DoubleUtility.IsZero(p.Z))
            {
                if (!DoubleUtility.IsZero(modf((p.Z / sp.Z), out temp))) p.Z = ((int)(p.Z / sp.Z) + 1) * sp.Z;
                // Here p.Z acts as a half-height, because the range below runs from -z to z, so
                // the division count is doubled; for example, p.Z = 3 with a spacing of 1 gives 6.
                m_nDivisions[2] = (int)(2 * p.Z / sp.Z);
            }

            x = p.X;
            y = p.Y;
            z = p.Z;

            m_pStart[0] = 0;
            m_pEnd[0] = x;
            m_pStart[1] = 0;
            m_pEnd[1] = y;
            m_pStart[2] = -z;
            m_pEnd[2] = z;

            UpdateGridData();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public override ModelVisual3D GetHitTestModel()
        {
            Point3D A, B;
            System.Windows.Size size;
            ETGraphicGridType type;
            double z, dz;
            int nz;

            System.Windows.Media.Media3D.ModelVisual3D v;
            int i;

            Ab3d.Visuals.CircleVisual3D c;

            A = null;
            B = null;
            size = new System.Windows.Size(1.0, 1.0);
            type = this.m_type;

            // Only the polar grid type sets the axes; any other type returns null. A is the circle
            // normal and B is its up direction.
            if (type == ETGraphicGridType.POLAR_GRAPHIC_GRID)
            {
                A = new Point3D(0, 0, 1);
                B = new Point3D(0, 1, 0);
                size = new System.Windows.Size(extents().X, extents().Y);
            }

            if (B == null || A == null)
                return null;

            z = 0;
            nz = (int)m_nDivisions[2];
            // With no Z extent or no Z divisions, dz stays 0 and every circle sits at z = 0. The
            // loop still counts from m_nDivisions[2], not from nz.
            if (extents().Z <= 0) nz = 0;

            dz = 0;
            if (nz > 0) dz = extents().Z / nz;
            // For example, a Z extent of 4 with 2 divisions places circles at -2, 0 and 2.
            if (dz > 0) z = -extents().Z / 2;

            // The axes are turned by the grid's rotation matrix, so the circles follow the grid's
            // orientation.
            B.RotateUsingTransformation(m_rotationMatrix);
            A.RotateUsingTransformation(m_rotationMatrix);

            v = new ModelVisual3D();

            for (i = 0; i <= m_nDivisions[2]; i++, z += dz)
            {
                c = new Ab3d.Visuals.CircleVisual3D();
                c.CenterPosition = new System.Windows.Media.Media3D.Point3D(m_origin.X + z * A.X, m_origin.Y + z * A.Y, m_origin.Z + z * A.Z);
                c.Normal = new System.Windows.Media.Media3D.Vector3D(A.X, A.Y, A.Z);
                c.Segments = 20;
                // The radius comes from the X extent.
                c.Radius = size.Width;
                c.UpDirection = new System.Windows.Media.Media3D.Vector3D(B.X, B.Y, B.Z);

                // A transparent brush on both faces keeps the circles invisible while they remain
                // in the visual tree.
                c.Material = new DiffuseMaterial(Brushes.Transparent);
                c.BackMaterial = c.Material;

                v.Children.Add(c);
            }

            return v;
        }

    }
}
