/*
 * Stores fourteen capacity values for a section (pure tension and compression, pure bending, and
 * balance points for both axes and both bending signs) and turns them into a report. Each value is
 * set once by the constructor and exposed through a read-only property whose attributes carry a
 * description, display name, category and unit. Report reflects over the browsable properties of
 * CrackedResults and groups them with ReflectionUtility.PropertyCategory. It builds one
 * sub-category per group, listing that group's double-valued properties. All groups sit under one
 * summary category that has no direct results of its own.
 */
using IXRARIX.Core;
using Units = IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Utility.Reporting;
using System.ComponentModel;
using System.Reflection;
using System.Linq;

namespace IXRARIX.ConcreteSection.Data.Results {
    public class CrackedResults {

        /// <summary>
        /// These backing fields are assigned only in the constructor, so every capacity stays fixed
        /// for the life of the object.
        /// </summary>
        readonly double po;
        readonly double to;
        readonly double mox;
        readonly double moxn;
        readonly double moy;
        readonly double moyn;
        readonly double pbpx;
        readonly double mbpx;
        readonly double pbmx;
        readonly double mbmx;
        readonly double pbpy;
        readonly double mbpy;
        readonly double pbmy;
        readonly double mbmy;

        /// <summary>
        /// Arguments are positional and all doubles, in the same order as the fields. Swapping two
        /// at a call site still compiles but files a value under the wrong label. The balance-point
        /// arguments run axial then moment, for +x, -x, +y and -y.
        /// </summary>
        public CrackedResults( double po, double to, double mox, double moxn, double moy, double moyn, double pbpx, double mbpx, double pbmx, double mbmx, double pbpy, double mbpy, double pbmy, double mbmy ) {
            this.po = po;
            this.to = to;
            this.mox = mox;
            this.moxn = moxn;
            this.moy = moy;
            this.moyn = moyn;
            this.pbpx = pbpx;
            this.mbpx = mbpx;
            this.pbmx = pbmx;
            this.mbmx = mbmx;
            this.pbpy = pbpy;
            this.mbpy = mbpy;
            this.pbmy = pbmy;
            this.mbmy = mbmy;
        }

        /// <summary>
        /// Every property repeats the same attribute set: Description, DisplayName and Category
        /// from System.ComponentModel plus a Units tag. A new capacity should carry the same four
        /// attributes so it is described like the others.
        /// </summary>
        [Description( "Compressive axial load only capacity" ), DisplayName( "ϕPo" ), Category( "Pure Tension/Compression" )]
        [Units( Units.ETUnit.FORCE_UNIT )]
        public double Po => this.po;

        [Description( "Tensile axial load only capacity" ), DisplayName( "ϕTo" ), Category( "Pure Tension/Compression" )]
        [Units( Units.ETUnit.FORCE_UNIT )]
        public double To => this.to;

        [Description( "Uniaxial moment capacity, positive bending about the x-axis" ), DisplayName( "ϕMox+" ), Category( "Pure Bending" )]
        [Units( Units.ETUnit.MOMENT_UNIT )]
        public double Mox => this.mox;

        [Description( "Uniaxial moment capacity, negative bending about the x-axis" ), DisplayName( "ϕMox-" ), Category( "Pure Bending" )]
        [Units( Units.ETUnit.MOMENT_UNIT )]
        public double Moxn => this.moxn;

        [Description( "Uniaxial moment capacity, positive bending about the y-axis" ), DisplayName( "ϕMoy+" ), Category( "Pure Bending" )]
        [Units( Units.ETUnit.MOMENT_UNIT )]
        public double Moy => this.moy;

        [Description( "Uniaxial moment capacity, negative bending about the y-axis" ), DisplayName( "ϕMoy-" ), Category( "Pure Bending" )]
        [Units( Units.ETUnit.MOMENT_UNIT )]
        public double Moyn => this.moyn;

        /// <summary>
        /// Balance points come in axial and moment pairs: each Pb property matches the Mb property
        /// with the same sign and axis suffix.
        /// </summary>
        [Description( "Balanced Point: Axial (positive bending about the x-axis)" ), DisplayName( "ϕPbx+" ), Category( "Balance Points" )]
        [Units( Units.ETUnit.FORCE_UNIT )]
        public double PbPlusX => this.pbpx;

        [Description( "Balanced Point: Momemnt (positive bending about the x-axis)" ), DisplayName( "ϕMbx+" ), Category( "Balance Points" )]
        [Units( Units.ETUnit.MOMENT_UNIT )]
        public double MbPlusX => this.mbpx;

        [Description( "Balanced Point: Axial (negative bending about the x-axis)" ), DisplayName( "ϕPbx-" ), Category( "Balance Points" )]
        [Units( Units.ETUnit.FORCE_UNIT )]
        public double PbMinusX => this.pbmx;

        [Description( "Balanced Point: Moment (negative bending about the x-axis)" ), DisplayName( "ϕMbx-" ), Category( "Balance Points" )]
        [Units( Units.ETUnit.MOMENT_UNIT )]
        public double MbMinusX => this.mbmx;

        [Description( "Balanced Point: Axial (positive bending about the y-axis)" ), DisplayName( "ϕPby+" ), Category( "Balance Points" )]
        [Units( Units.ETUnit.FORCE_UNIT )]
        public double PbPlusY => this.pbpy;

        [Description( "Balanced Point: Moment (positive bending about the y-axis)" ), DisplayName( "ϕMby+" ), Category( "Balance Points" )]
        [Units( Units.ETUnit.MOMENT_UNIT )]
        public double MbPlusY => this.mbpy;

        [Description( "Balanced Point: Axial (negative bending about the y-axis)" ), DisplayName( "ϕPby-" ), Category( "Balance Points" )]
        [Units( Units.ETUnit.FORCE_UNIT )]
        public double PbMinusY => this.pbmy;

        [Description( "Balanced Point: Moment (negative bending about the y-axis)" ), DisplayName( "ϕMby-" ), Category( "Balance Points" )]
        [Units( Units.ETUnit.MOMENT_UNIT )]
        public double MbMinusY => this.mbmy;

        /// <summary>
        /// The property list comes from typeof(CrackedResults) rather than GetType(), so properties
        /// added in a derived class are not reported. categories is a deferred LINQ query, so
        /// ReportCategory runs for each group only when the sequence is enumerated.
        /// </summary>
        public ReportCategory Report() {
            var categories = ReflectionUtility.BrowsableProperties( typeof( CrackedResults ) ).GroupBy( ReflectionUtility.PropertyCategory ).Select( ReportCategory );

            // The top-level node holds only the grouped sub-categories, and its own result list is
            // empty.
            return new ReportCategory( "Interaction Summary", categories, Enumerable.Empty<ReportResult>() );
        }

        /// <summary>
        /// Builds one report node named after the group key, with no sub-categories. Only
        /// properties typed as double become DoubleReportResult rows, each reading its value from
        /// this instance. A group with no double properties still yields a node, just an empty one,
        /// rather than being dropped.
        /// </summary>
        ReportCategory ReportCategory( IGrouping<string, PropertyInfo> propertySet ) {
            return new ReportCategory( propertySet.Key, Enumerable.Empty<ReportCategory>(), propertySet.Where( prop => prop.PropertyType == typeof( double ) ).Select( prop => new DoubleReportResult( prop, this, true ) ) );
        }

    }
}
