/*
 * Places copies of a bar at even steps along a straight line from the first bar at X, Y.
 */
using System.Collections.Generic;
using System.ComponentModel;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Design.Members.Concrete;
using IPoint3D = IXRARIX.Core.Interfaces.IPoint3D;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Model {
    public class UILinearCopyReinforcement : UIBaseCopyReinforcement {
        public UILinearCopyReinforcement(RebarSize initial, bool useMetric) : base(initial, useMetric) {
            X = 0.0;
            Y = 0.0;
            Info = new LinearPattern();
        }

        public override string IsValid() {
            // The pattern's message takes priority because ?? stops at the first non-null result.
            return Info.IsValid() ?? base.IsValid();
        }

        public override IEnumerable<IPoint3D> BarLocations() {
            // The line reaches Copies spacings from the start on each axis; with X 0, 3 copies and
            // SpacingX 50 it ends at X 150, and DivisionPoints spreads the bars over it.
            var line = new Line3D(X, Y, X + Info.Copies * Info.SpacingX, Y + Info.Copies * Info.SpacingY);
            return line.DivisionPoints(Info.Copies, true);
        }

        [DisplayName(@"X Coordinate")]
        [Description("The global X position of the first bar in the pattern")]
        [Category("First Bar")]
        [Units(IXRARIX.Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        public double X { get; set; }

        [DisplayName(@"Y Coordinate")]
        [Description("The global Y position of the first bar in the pattern")]
        [Category("First Bar")]
        [Units(IXRARIX.Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        public double Y { get; set; }

        public LinearPattern Info { get; set; }
    }
}
