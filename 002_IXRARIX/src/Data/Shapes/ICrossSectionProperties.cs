/*
 * Extends the principal-axis properties of IAnalysisBlob with data stated in the shape's own x and
 * y axes. These are overall depth and width, centroidal moments and product of inertia, elastic
 * and plastic section moduli, shear-center coordinates, radii of gyration and the centroid
 * location. The angle, channel, circle, double-angle, pipe and rectangle interfaces each extend it
 * with their own dimensions. Code that needs only these values can therefore accept any of those
 * shapes through this one interface.
 */
using System.ComponentModel;
using System.Linq;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.Data.Shapes
{
    public interface ICrossSectionProperties : IAnalysisBlob
    {
        #region Dimensions
        /// <summary>
        /// Depth and Width are the only members here with a POSITIVE_VALUE range; the rest carry
        /// just a unit kind, and Ixy and the shear-center offsets can take either sign.
        /// </summary>
        [Core.Utility.Reflection.Units(Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE)]
        [Category("Dimensions"), DisplayName("Depth"), Abbreviation("d"),
         Description("Overall length in the Y direction, length units.")]
        double Depth { get; }

        [Core.Utility.Reflection.Units(Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE)]
        [Category("Dimensions"), DisplayName("Width"), Abbreviation("b"),
         Description("Overall length in the X direction, length units.")]
        double Width { get; }
        #endregion

        #region Cross-Section Properties
        /// <summary>
        /// Ixy is zero when x or y is a symmetry axis. With Ix and Iy, the principal moments of
        /// IAnalysisBlob follow as (Ix + Iy) / 2 ± sqrt(((Ix − Iy) / 2)² + Ixy²). For example, Ix =
        /// 10, Iy = 4 and Ixy = 4 give 7 ± 5, so I1 = 12 and I2 = 2.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.INERTIA_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Ixy" ), Description( "Product of inertia about the centroidal x and y axes, length^4 units." )]
        double Ixy { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.INERTIA_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Ix" ), Description( "Moment of inertia about the centroidal x axis, length^4 units." )]
        double Ix { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.INERTIA_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Iy" ), Description( "Moment of inertia about the centroidal y axis, length^4 units." )]
        double Iy { get; }

        /// <summary>
        /// About the centroid, Ip = Ix + Iy, which also equals I1 + I2; the example above gives 14
        /// either way.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.INERTIA_UNIT )]
        [Category("Cross-Section Properties"), DisplayName("Ip"), Description( "Polar moment of inertia about the centroid, length^4 units." )]
        double Ip { get; }

        /// <summary>
        /// Each modulus is the centroidal moment divided by the distance to the extreme fibre on
        /// that side: Ix = 120 with fibres 4 above and 6 below gives SxPlus = 30 and SxMinus = 20.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT )]
        [Category("Cross-Section Properties"), DisplayName("Sxplus"), Description( "Elastic Section Modulus about the x axis in the positive y direction, length^3 units." )]
        double SxPlus { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Sxminus" ), Description( "Elastic Section Modulus about the x axis in the negative y direction, length^3 units." )]
        double SxMinus { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Syplus" ), Description( "Elastic Section Modulus about the y axis in the positive x direction, length^3 units." )]
        double SyPlus { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Syminus" ), Description( "Elastic Section Modulus about the y axis in the negative x direction, length^3 units." )]
        double SyMinus { get; }

        /// <summary>
        /// Plastic moduli are taken about the plastic neutral axis, which can differ from the
        /// centroidal axis used by the elastic moduli, so Zx is not obtained from SxPlus or
        /// SxMinus.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Zx" ), Description( "Plastic section modulus about the x plastic neutral axis, length^3 units." )]
        double Zx { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.SECTION_MODULUS_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Zy" ), Description( "Plastic section modulus about the y plastic neutral axis, length^3 units." )]
        double Zy { get; }

        /// <summary>
        /// Nullable, like Ro and H, so a shape can leave its shear center unset; when set, both
        /// values are offsets from the centroid along x and y.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Xsc" ), Description( "X coordinate of the shear center relative to the centroid, length units." )]
        double? ShearCenterX { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Ysc" ), Description( "Y coordinate of the shear center relative to the centroid, length units." )]
        double? ShearCenterY { get; }

        /// <summary>
        /// The same shear-center offset as a point in the principal axes, typed as IPoint3D rather
        /// than as two nullable doubles like the x and y values.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ),
         DisplayName( "Principal S.C." ), Description( "Coordinate of the shear center, relative to the centroid,\r\nin the principal coordinate system." )]
        IPoint3D PrincipalShearCenter { get; }

        /// <summary>
        /// By definition r1 = sqrt(I1 / Area), so I1 = 12 with Area = 3 gives r1 = 2; r2 follows
        /// the same way from I2.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "r1" ), Description( "Radius of gyration about the major principal axis, length units." )]
        double R1 { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "r2" ), Description( "Radius of gyration about the minor principal axis, length units." )]
        double R2 { get; }

        /// <summary>
        /// Likewise rx = sqrt(Ix / Area) and ry = sqrt(Iy / Area), so Ix = 10 with Area = 2.5 gives
        /// rx = 2.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "rx" ), Description( "Radius of gyration about the x axis, length units." )]
        double Rx { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "ry" ), Description( "Radius of gyration about the y axis, length units." )]
        double Ry { get; }

        /// <summary>
        /// Ro and H both relate to the shear center, and like its coordinates they are nullable, so
        /// callers must handle null for either.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "ro" ), Description( "Polar radius of gyration about the shear center, length units." )]
        double? Ro { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.UNITLESS_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "H" ), Description( "AISC flexural constant, derived from the polar radius of gyration about the shear center (see AISC 360 E4, unitless.)" )]
        double? H { get; }

        /// <summary>
        /// Measured from the extreme left and bottom edges, not from the centroid like the
        /// shear-center offsets. CentroidX therefore lies between 0 and Width, and CentroidY
        /// between 0 and Depth; a symmetric shape 8 wide has CentroidX = 4.
        /// </summary>
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Xc" ), Description( "X coordinate of the cross-section's centroid relative to the extreme left side of the shape, length units." )]
        double CentroidX { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT )]
        [Category( "Cross-Section Properties" ), DisplayName( "Yc" ), Description( "Y coordinate of the cross-section's centroid relative to the extreme bottom of the shape, length units." )]
        double CentroidY { get; }
        #endregion
    }
}
