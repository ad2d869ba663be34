/*
 * Builds a spherical grid on top of BaseGrid: the x, y and z axes hold radius, theta and phi, and
 * gridPoint turns each (r, theta, phi) triple into Cartesian coordinates. The setters (setExtents,
 * setSpacing, setExtentsAndSpacing, setDivisions) derive one of extents, spacing and division
 * counts from the others. They then store start and end in m_pStart and m_pEnd, copy the y and z
 * spacing into m_theta and m_phi, and call UpdateGridData. GetHitTestModel builds one transparent
 * sphere per radial division, centred on m_origin.
 */
using System;

using Ab3d.Visuals;

using IXRARIX.Core.Geometry;


using IXRARIX.Core.Graphics;


using IXRARIX.Core.Utility;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Point3D = IXRARIX.Core.Geometry.Point3D;

namespace IXRARIX.UI.Graphics.Grids
{
  public class SphericalGrid : BaseGrid
  {
    /// <summary>
    /// Angular steps, taken from the y and z spacing by the setters and replaced by GetHitTestModel
    /// with its own per-division angles.
    /// </summary>
    private double m_theta;
    private double m_phi;

    public SphericalGrid(SphericalGrid g)
      : base(g)
    {
    }

    public override BaseGrid clone()
    {
      return new SphericalGrid(this);
    }

    protected override Point3D gridPoint(double r, double theta, double phi)
    {
      // Phi is measured from the z axis, so r=2, phi=0 gives (0, 0, 2) whatever theta is.
      double x = r * Math.Sin(phi) * Math.Cos(theta);
      double y = r * Math.Sin(phi) * Math.Sin(theta);
      double z = r * Math.Cos(phi);

      return new Point3D(x, y, z);
    }

    public override void UpdateGridData(bool bDoXGridLines, bool bDoYGridLines, bool bDoZGridLines)
    {
      // The first flag is forced to false, so the radial (x) lines are never requested here.
      base.UpdateGridData(false, bDoYGridLines, bDoZGridLines);
    }

    public override void setExtents(Point3D ext)
    {
      // Spacing is taken from the requested extents; an axis with zero divisions
      // keeps spacing 0.
      Point3D spacing = new Point3D(0, 0, 0);
      if (m_nDivisions[0] != 0.0)
         spacing.X = ext.X / m_nDivisions[0];
      if (m_nDivisions[1] != 0.0)
         spacing.Y = ext.Y / m_nDivisions[1];
      if (m_nDivisions[2] != 0.0)
         spacing.Z = ext.Z / m_nDivisions[2];

      m_pStart[0] = 0;
      m_pStart[1] = 0;
      m_pStart[2] = 0;
      m_pEnd[0] = ext.X;
      m_pEnd[1] = ext.Y;
      m_pEnd[2] = ext.Z / 2.0;

      setSpacing(spacing);
    }

    /// <summary>
    /// Extents are recomputed as division count times spacing, so the end values set just before in
    /// setExtents are replaced; 4 divisions at spacing 2.5 give an end of 10.
    /// </summary>
    public override void setSpacing(Point3D sp)
    {
      m_pStart[0] = 0;
      m_pStart[1] = 0;
      m_pStart[2] = 0;

      Point3D ext = new Point3D(m_nDivisions[0] * sp.X, m_nDivisions[1] * sp.Y, m_nDivisions[2] * sp.Z);
      double xExtent = ext.X, yExtent = ext.Y, zExtent = ext.Z;

      m_pEnd[0] = xExtent;
      m_pEnd[1] = yExtent;
      m_pEnd[2] = zExtent;

      m_theta = sp.Y;
      m_phi = sp.Z;
      UpdateGridData();
    }

    public override void setExtentsAndSpacing(Point3D ext, Point3D sp)
    {
      double intPart;

      Point3D size = ext;

      // Each axis rounds its extent up to a whole multiple of the spacing when modf of the
      // quotient is not zero: size 10 and spacing 3 give 12 and 4 divisions. A zero spacing or
      // size leaves that axis's division count unchanged.
      if (!DoubleUtility.IsZero(sp.X) && !DoubleUtility.IsZero(size.X))
      {
        if (!DoubleUtility.IsZero(modf(size.X / sp.X, out intPart)))
          size.X = ((int)(size.X / sp.X) + 1) * sp.X;
        m_nDivisions[0] = (int)(size.X / sp.X);
      }

      if (!DoubleUtility.IsZero(sp.Y) && !DoubleUtility.IsZero(size.Y))
      {
        if (!DoubleUtility.IsZero(modf(size.Y / sp.Y, out intPart)))
          size.Y = ((int)(size.Y / sp.Y) + 1) * sp.Y;
        m_nDivisions[1] = (int)(size.Y / sp.Y);
      }

      if (!DoubleUtility.IsZero(sp.Z) && !DoubleUtility.IsZero(size.Z))
      {
        if (!DoubleUtility.IsZero(modf(size.Z / sp.Z, out intPart)))
          size.Z = ((int)(size.Z / sp.Z) + 1) * sp.Z;
        // The z count is doubled: size 6 and spacing 2 give 6 divisions, not 3.
        m_nDivisions[2] = (int)(2 * size.Z / sp.Z);
      }

      m_pStart[0] = 0;
      m_pStart[1] = 0;
      m_pStart[2] = 0;
      m_pEnd[0] = size.X;
      m_pEnd[1] = size.Y;
      m_pEnd[2] = size.Z;

      m_theta = sp.Y;
      m_phi = sp.Z;
      UpdateGridData();
    }

    public override void setDivisions(Point3D divs)
    {
      // Spacing comes from the current extents and the old counts, so it stays fixed while the
      // extents change: extent 10 over 5 divisions gives spacing 2, and 8 new divisions give
      // extent 16. An axis with zero old divisions gets spacing 0 and extent 0.
      Point3D ext = extents();

      Point3D sp = new Point3D(0, 0, 0);
      if (m_nDivisions[0] != 0.0)
        sp.X = ext.X / m_nDivisions[0];
      if (m_nDivisions[1] != 0.0)
        sp.Y = ext.Y / m_nDivisions[1];
      if (m_nDivisions[2] != 0.0)
        sp.Z = ext.Z / m_nDivisions[2];

      m_nDivisions[0] = (int)divs.X;
      m_nDivisions[1] = (int)divs.Y;
      m_nDivisions[2] = (int)divs.Z;

      double xExtent = m_nDivisions[0] * sp.X;
      double yExtent = m_nDivisions[1] * sp.Y;
      double zExtent = m_nDivisions[2] * sp.Z;

      m_pStart[0] = 0;
      m_pStart[1] = 0;
      m_pStart[2] = 0;
      m_pEnd[0] = xExtent;
      m_pEnd[1] = yExtent;
      m_pEnd[2] = zExtent;

      m_theta = sp.Y;
      m_phi = sp.Z;
      UpdateGridData();
    }

    public override ModelVisual3D GetHitTestModel()
    {
      ModelVisual3D modelVisual;
      double radius;
      double dRadius;
      int dCount;
      IXRARIXSphereVisual3D obj;

      modelVisual = new ModelVisual3D();
      radius = extents().X;
      dRadius = 0.0;

      // Shell radii step evenly up to the x extent: extent 10 with 4 divisions gives 2.5, 5, 7.5
      // and 10. With no radial divisions the loop does not run and the visual is empty.
      if (m_nDivisions[0] > 0.0)
      {
        dRadius = radius / (double)(m_nDivisions[0]);
        radius = dRadius;
      }

      if (m_nDivisions[1] > 0.0)
        m_theta = 1.5707963267948966 / (double)(m_nDivisions[1]);

      if (m_nDivisions[2] > 0.0)
        m_phi = 1.5707963267948966 / (double)(m_nDivisions[2]);

      dCount = 0;
      while (dCount < m_nDivisions[0])
      {
        obj = new IXRARIXSphereVisual3D();
        obj.CenterPosition = new System.Windows.Media.Media3D.Point3D(m_origin.X, m_origin.Y, m_origin.Z);
        obj.Radius = radius;
        radius += dRadius;
        // If a property setter throws, that shell is left out, but the radius has already advanced
        // for the next one.
        try
        {
          obj.Theta = m_theta;
          obj.Phi = m_phi;
          obj.PhiSegments = (int)(m_nDivisions[2]);
          obj.Segments = (int)(m_nDivisions[1]);
          obj.Material = new DiffuseMaterial(Brushes.Transparent);
          obj.BackMaterial = obj.Material;
          modelVisual.Children.Add(obj);
        }
        catch (Exception)
        { }
        dCount++;
      }

      return modelVisual;
    }
  }
}
