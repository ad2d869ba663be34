/*
 * Holds the transformed properties of an uncracked section and its four cracking moments as
 * read-only values set once in the constructor. Each public double carries DisplayName,
 * Description and Units attributes as metadata. Report turns the double properties that
 * ReflectionUtility.BrowsableProperties returns for this type into DoubleReportResult entries, so
 * the report's lines follow from these property declarations rather than from a hand-written list.
 */
using System.ComponentModel;
using System.Linq;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Utility.Reporting;

namespace IXRARIX.ConcreteSection.Data.Results {
    /// <summary>
    /// Encapsulates the results of an uncracked section analysis (transformed section properties).
    /// Also uses the Fcr property, the modulus of rupture of the concrete, to find the cracking load (directional moment).
    /// </summary>
    public class UncrackedResults {
        /// <summary>
        /// The backing fields are readonly and set only by the constructor, so each instance is
        /// fixed once built.
        /// </summary>
        private readonly double mN;
        private readonly double mArea;
        private readonly double mXcg;
        private readonly double mYcg;
        private readonly double mIx;
        private readonly double mIy;
        private readonly double mIxy;
        private readonly double mSxPlus;
        private readonly double mSxMinus;
        private readonly double mSyPlus;
        private readonly double mSyMinus;
        private readonly double mFcr;
        private readonly double mMxCrTop;
        private readonly double mMxCrBottom;
        private readonly double mMyCrRight;
        private readonly double mMyCrLeft;

        /// <summary>
        /// Arguments are stored as given, with nothing derived or checked here. For example, by the
        /// descriptions below a fcr of 0.5 and an SxPlus of 200 would give an MxCrTop of 100, but
        /// whatever mcrxtop is passed is kept. The last two parameters come left then right, the
        /// reverse of the field order, so positional callers must pass the left moment before the
        /// right.
        /// </summary>
        public UncrackedResults( double _n, double area, double xcg, double ycg, double ix, double iy, double ixy, double sxplus, double sxminus, double syplus, double syminus, double _fcr, double mcrxtop, double mcrxbot, double mcryleft, double mcryright ) {
            mN = _n;
            mArea = area;
            mXcg = xcg;
            mYcg = ycg;
            mIx = ix;
            mIy = iy;
            mIxy = ixy;
            mSxPlus = sxplus;
            mSxMinus = sxminus;
            mSyPlus = syplus;
            mSyMinus = syminus;
            mFcr = _fcr;
            mMxCrTop = mcrxtop;
            mMxCrBottom = mcrxbot;
            mMyCrLeft = mcryleft;
            mMyCrRight = mcryright;
        }

        /// <summary>
        /// The Description gives the ratio as Es/Ec, but no moduli are held here; the value is just
        /// the _n argument.
        /// </summary>
        [DisplayName( "n" )]
        [Description( "Modular ratio (Es/Ec)" )]
        [Units( ETUnit.UNITLESS_UNIT )]
        public double n {
            get { return mN; }
        }

        [Units( ETUnit.AREA_SMALL_UNIT )]
        [DisplayName( "Area" )]
        [Description( "Cross-sectional area" )]
        public double Area {
            get { return mArea; }
        }

        [Units( ETUnit.LENGTH_SMALL_UNIT )]
        [DisplayName( "Xc" )]
        [Description( "X coordinate of the cross-section's centroid relative to the global origin" )]
        public double Xcg {
            get { return mXcg; }
        }

        [DisplayName( "Yc" )]
        [Units( ETUnit.LENGTH_SMALL_UNIT )]
        [Description( "Y coordinate of the cross-section's centroid relative to the global origin" )]
        public double Ycg {
            get { return mYcg; }
        }

        [DisplayName( "Ix" )]
        [Description( "Moment of inertia about the centroidal x-axis" )]
        [Units( ETUnit.INERTIA_UNIT )]
        public double Ix {
            get { return mIx; }
        }

        [Units( ETUnit.INERTIA_UNIT )]
        [DisplayName( "Iy" )]
        [Description( "Moment of inertia about the centroidal y-axis" )]
        public double Iy {
            get { return mIy; }
        }

        [Units( ETUnit.INERTIA_UNIT )]
        [Description( "Product of inertia about the centroidal x and y-axes" )]
        [DisplayName( "Ixy" )]
        public double Ixy {
            get { return mIxy; }
        }

        [DisplayName( "Sx+" )]
        [Description( "Elastic Section Modulus about the x-axis in the positive y direction" )]
        [Units( ETUnit.SECTION_MODULUS_UNIT )]
        public double SxPlus {
            get { return mSxPlus; }
        }

        [DisplayName( "Sx-" )]
        [Units( ETUnit.SECTION_MODULUS_UNIT )]
        [Description( "Elastic Section Modulus about the x-axis in the negative y direction" )]
        public double SxMinus {
            get { return mSxMinus; }
        }

        [Description( "Elastic Section Modulus about the y-axis in the positive x direction" )]
        [DisplayName( "Sy+" )]
        [Units( ETUnit.SECTION_MODULUS_UNIT )]
        public double SyPlus {
            get { return mSyPlus; }
        }

        [Units( ETUnit.SECTION_MODULUS_UNIT )]
        [Description( "Elastic Section Modulus about the y-axis in the negative x direction" )]
        [DisplayName( "Sy-" )]
        public double SyMinus {
            get { return mSyMinus; }
        }

        /// <summary>
        /// The formula in the Description is not applied here; the value is whatever _fcr was
        /// passed.
        /// </summary>
        [DisplayName( "fcr" )]
        [Description( "Modulus of rupture, 7.5 * sqrt(f'c)" )]
        [Units( ETUnit.STRESS_UNIT )]
        public double fcr {
            get { return mFcr; }
        }

        /// <summary>
        /// Like the other three cracking moments, this is stored rather than computed from fcr and
        /// SxPlus, so it matches them only if the caller made it so.
        /// </summary>
        [Units( ETUnit.MOMENT_UNIT )]
        [DisplayName( "Mcr Top" )]
        [Description( "Cracking moment, fcr * Sx+" )]
        public double MxCrTop {
            get { return mMxCrTop; }
        }

        [Description( "Cracking moment, fcr * Sx-" )]
        [Units( ETUnit.MOMENT_UNIT )]
        [DisplayName( "Mcr Bottom" )]
        public double MxCrBottom {
            get { return mMxCrBottom; }
        }

        [Description( "Cracking moment, fcr * Sy+" )]
        [Units( ETUnit.MOMENT_UNIT )]
        [DisplayName( "Mcr Right" )]
        public double MyCrRight {
            get { return mMyCrRight; }
        }

        [Description( "Cracking moment, fcr * Sy-" )]
        [DisplayName( "Mcr Left" )]
        [Units( ETUnit.MOMENT_UNIT )]
        public double MyCrLeft {
            get { return mMyCrLeft; }
        }

        /// <summary>
        /// Builds a category with no subcategories whose entries come from reflection over this
        /// type. Only properties of type double are kept, and each becomes a DoubleReportResult
        /// bound to this instance, so the values are read from this object.
        /// </summary>
        public ReportCategory Report() {
            return new ReportCategory( "Uncracked Transformed Properties", Enumerable.Empty<ReportCategory>(),
                ReflectionUtility.BrowsableProperties( typeof( UncrackedResults ) )
                    .Where( prop => prop.PropertyType == typeof( double ) )
                    .Select( prop => new DoubleReportResult( prop, this, true ) ) );
        }
    }
}
