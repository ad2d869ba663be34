using System;
using System.Collections.Generic;

using IXRARIX.Core.Interfaces;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// A circular arc in plan about a centre, from a start point to the direction of an end point,
    /// turning the given way. The radius is the start point's distance from the centre.
    /// </summary>
    public class Arc2D : IArc2D
    {
        private readonly Point3D mStart;
        private readonly Point3D mCenter;
        private readonly double mRadius;
        private readonly double mStartAngle;
        private readonly double mSweepAngle;

        public Arc2D(IPoint3D start, IPoint3D end, IPoint3D center, Sweep sweep)
        {
            mStart = new Point3D(start);
            mCenter = new Point3D(center);
            mRadius = Math.Sqrt((start.X - center.X) * (start.X - center.X) + (start.Y - center.Y) * (start.Y - center.Y));
            mStartAngle = Math.Atan2(start.Y - center.Y, start.X - center.X);

            // The turn from start to end, in [0, 2π) counter-clockwise; a clockwise arc turns the
            // other way round, so its sweep is negative.
            double turn = Math.Atan2(end.Y - center.Y, end.X - center.X) - mStartAngle;
            turn = ((turn % (2.0 * Math.PI)) + 2.0 * Math.PI) % (2.0 * Math.PI);
            mSweepAngle = sweep == Sweep.CounterClockwise ? turn : (turn > 0.0 ? turn - 2.0 * Math.PI : 0.0);
        }

        /// <summary>
        /// Adds to points the points that split the arc into the given number of equal pieces: all
        /// segments + 1 of them from start to end with includeEnds, else the segments - 1 inner ones.
        /// </summary>
        public void GeneratePointsForCurve(List<Point3D> points, bool includeEnds, int segments)
        {
            int first = includeEnds ? 0 : 1;
            int last = includeEnds ? segments : segments - 1;
            for (int i = first; i <= last; i++)
            {
                double angle = mStartAngle + mSweepAngle * i / segments;
                points.Add(new Point3D(mCenter.X + mRadius * Math.Cos(angle), mCenter.Y + mRadius * Math.Sin(angle), mStart.Z));
            }
        }
    }
}
