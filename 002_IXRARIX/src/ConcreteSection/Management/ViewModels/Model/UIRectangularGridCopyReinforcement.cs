/*
 * Lays copies of a bar on a rectangular grid whose corner is the first bar at X, Y, using a copy
 * count and spacing for each axis from the pattern. BarLocations builds a sequence of coordinates
 * for each axis and yields every X and Y pairing. With 2 copies in X and 1 in Y this gives 3 by 2,
 * six points.
 */
using System.Collections.Generic;
using System.ComponentModel;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Design.Members.Concrete;
using IPoint3D = IXRARIX.Core.Interfaces.IPoint3D;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Model {
    public class UIRectangularGridCopyReinforcement : UIBaseCopyReinforcement {
        public UIRectangularGridCopyReinforcement(RebarSize initial, bool useMetric)
            : base(initial, useMetric) {
            X = 0.0;
            Y = 0.0;
            Info = new RectangularPattern();
        }

        public override string IsValid() {
            return Info.IsValid() ?? base.IsValid();
        }

        public override IEnumerable<IPoint3D> BarLocations() {
            // With no copies the axis holds only the start coordinate, which also avoids
            // stepping by an unused spacing. Otherwise the range runs Copies spacings wide. For
            // example, X 0, copies 2 and spacing 100 give the ticks 0, 100 and 200.
            IEnumerable<double> xTicks = Info.CopiesX < 1
                ? MoreLinq.SequenceOne(X)
                : MoreLinq.InclusiveRange_Step(X, X + Info.CopiesX * Info.SpacingX, Info.SpacingX);
            IEnumerable<double> yTicks = Info.CopiesY < 1
                ? MoreLinq.SequenceOne(Y)
                : MoreLinq.InclusiveRange_Step(Y, Y + Info.CopiesY * Info.SpacingY, Info.SpacingY);
            // X is the outer loop, so points come out column by column with Y varying fastest; as
            // an iterator, the method reads X, Y and Info only when enumerated.
            foreach (var x in xTicks) {
                foreach (var y in yTicks) {
                    yield return new Point3D(x, y);
                }
            }
        }

        [Category("First Bar")]
        [DisplayName(@"X Coordinate")]
        [Description("The global X position of the first bar in the pattern")]
        [Units(IXRARIX.Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        public double X { get; set; }

        [Category("First Bar")]
        [DisplayName(@"Y Coordinate")]
        [Description("The global Y position of the first bar in the pattern")]
        [Units(IXRARIX.Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        public double Y { get; set; }

        /// <summary>
        /// Assigned only in the constructor, so the pattern instance stays the same for this
        /// object's life.
        /// </summary>
        public RectangularPattern Info { get; }
    }
}
