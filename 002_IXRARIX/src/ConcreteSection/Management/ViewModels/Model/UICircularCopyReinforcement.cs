/*
 * Places copies of a bar along a counterclockwise arc about a named center point, starting from
 * the first bar at X, Y. The sweep comes from TotalRotationAngle, which takes either the total
 * angle or the increment times the copy count, and both the checks and BarLocations use it.
 * BarLocations rotates the start point by the sweep to find the arc's end, then passes the arc and
 * copy count to GeneratePointsForCurve.
 */
using System;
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
    public class UICircularCopyReinforcement : UIBaseCopyReinforcement {
        public UICircularCopyReinforcement(RebarSize initial, bool useMetric) : base(initial, useMetric) {
            X = 0.0;
            Y = 0.0;
            Info = new CircularPattern(CS.Controller.Project.GetNamedPoints());
        }

        /// <summary>
        /// Each check returns null when it passes, so the chain gives the first failing message:
        /// start and center points, then sweep, then pattern, then base class.
        /// </summary>
        public override string IsValid() {
            return CheckStartAndCenterPoints() ?? CheckTotalAngle() ?? Info.IsValid() ?? base.IsValid();
        }

        public override IEnumerable<IPoint3D> BarLocations() {
            var total = TotalRotationAngle();

            // Near a full turn the last copy would land on the first bar, so the sweep is cut by
            // one step; with 3 copies and 2π it becomes 3π/2, a quarter turn short of the start.
            if (FullCircleRotation())
                total -= 2 * Math.PI / (Info.Copies + 1);

            var startPoint = new Point3D(X, Y);
            var end = startPoint.WithRotateAbout(Info.CenterPoint.Point, total, Vector3D.GlobalZ);
            var arc = new Arc2D(startPoint, end, Info.CenterPoint.Point, Sweep.CounterClockwise);
            var locations = new List<Point3D> ();
            arc.GeneratePointsForCurve(locations, true, Info.Copies);
            return locations;
        }

        [Description("The global X position of the first bar in the pattern")]
        [DisplayName(@"X Coordinate")]
        [Category("First Bar")]
        [Units(IXRARIX.Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        public double X { get; set; }

        [Description("The global Y position of the first bar in the pattern")]
        [DisplayName("Y Coordinate")]
        [Category("First Bar")]
        [Units(IXRARIX.Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        public double Y { get; set; }

        public CircularPattern Info { get; set; }

        private string CheckStartAndCenterPoints() {
            if (Info.CenterPoint.Point.IsSameLocation(new Point3D(X, Y)))
                return "Start and center point cannot be in the same location.";
            return null;
        }

        private string CheckTotalAngle() {
            // Sweeps up to one degree past a full turn are accepted; FullCircleRotation uses the
            // same degree below it.
            if (TotalRotationAngle() >= 2 * Math.PI + DoubleUtility.ToRadians(1.0))
                return "Total rotation angle must be less than " +
                       Unit.show(ETUnit.ANGLE_UNIT, 2 * Math.PI, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT) + ".";
            return null;
        }

        private double TotalRotationAngle() {
            return Info.TypeOfAngle == CircularPattern.AngleType.TotalAngleOfRotation
                ? Info.Angle
                : Info.IncrementAngle * Info.Copies;
        }

        private bool FullCircleRotation() {
            return TotalRotationAngle() >= 2 * Math.PI - DoubleUtility.ToRadians(1.0);
        }
    }
}
