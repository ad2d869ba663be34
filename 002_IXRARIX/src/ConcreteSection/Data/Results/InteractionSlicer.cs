using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using System;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Data.Results
{
    //Like a surface, but with just the 2D for now
    public class InteractionSlicer
    {
        public static InteractionDiagram MX(InteractionSurface surface) => MX(surface, 0);
        public static InteractionDiagram MX(InteractionSurface surface, double offset)
            => Slice(surface, new Plane3D(Vector3D.GlobalY, Vector3D.GlobalX, new Point3D(0, offset, 0)), Cartesian.X, Cartesian.Z, DiagramType.MomentX);

        public static InteractionDiagram MY(InteractionSurface surface) => MY(surface, 0);
        public static InteractionDiagram MY(InteractionSurface surface, double offset)
            => Slice(surface, new Plane3D(Vector3D.GlobalX, Vector3D.GlobalY, new Point3D(offset, 0, 0)), Cartesian.Y, Cartesian.Z, DiagramType.MomentY);

        public static InteractionDiagram PureBending(InteractionSurface surface) => PureBending(surface, 0);
        /// <summary>
        /// Diagram X is MX and diagram Y is MY, on a plane of constant P at offset.
        /// </summary>
        public static InteractionDiagram PureBending(InteractionSurface surface, double offset)
            => Slice(surface, new Plane3D(Vector3D.GlobalZ, Vector3D.GlobalX, new Point3D(0, 0, offset)), Cartesian.X, Cartesian.Y, DiagramType.Bending);

        /// <summary>
        /// The same slice as PureBending, tagged as a result diagram.
        /// </summary>
        public static InteractionDiagram Result(InteractionSurface surface, double offset)
            => Slice(surface, new Plane3D(Vector3D.GlobalZ, Vector3D.GlobalX, new Point3D(0, 0, offset)), Cartesian.X, Cartesian.Y, DiagramType.ResultDiagram);

        private static InteractionDiagram Slice(InteractionSurface surface, Plane3D plane, Cartesian x, Cartesian y, DiagramType type)
        {
            return new InteractionSlicer(surface, plane, x, y).Work(type);
        }

        private InteractionSlicer(InteractionSurface surface, Plane3D plane, Cartesian x, Cartesian y)
        {
            mSurface = surface;
            mPlane = plane;
            mX = x;
            mY = y;
        }

        private readonly InteractionSurface mSurface;
        private readonly Plane3D mPlane;
        private readonly Cartesian mX;
        private readonly Cartesian mY;

        private InteractionDiagram Work(DiagramType type)
        {
            var pts = Enumerable.Range(0, mSurface.P.Count)
                .SelectMany(IntersectPlane) //All points on current level
                .Where(pt => pt != null) //Those that intersect the level
                .DistinctByLocation(1) //And don't match any existing points
                .ToList();

            // With no edge crossing the plane there is no diagram, and callers get null.
            if (!pts.Any())
                return null;

            //Get average so we can make sort points radially - must put cx & cy in for colinear post processed points
            double cx = pts.Select(pt => pt.X).Distinct(DoubleUtility.EqualityComparer).Average();
            double cy = pts.Select(pt => pt.Y).Distinct(DoubleUtility.EqualityComparer).Average();
            var onSurface = pts.OrderBy(p => Math.Atan2(p.Y - cy, p.X - cx))
                .ToList();

            //Connect the dots
            return new InteractionDiagram(type, mPlane.DistanceToOrigin,
                Close(onSurface, p => p.X), Close(onSurface, p => p.Y), Close(onSurface, p => p.Strain), Close(onSurface, p => p.Phi), Close(onSurface, p => p.Alpha), Close(onSurface, p => p.Delta));
        }

        private class PointInfo : IPoint3D
        {
            public PointInfo(double x, double y, double strain, double phi, double alpha, double delta)
            {
                X = x;
                Y = y;
                Strain = strain;
                Phi = phi;
                Alpha = alpha;
                Delta = delta;
            }

            public double X { get; }
            public double Y { get; }
            /// <summary>
            /// Slice points are flat, so Z is always 0.
            /// </summary>
            double IPoint3D.Z => 0;

            public double Strain { get; }
            public double Phi { get; }
            public double Alpha { get; }
            public double Delta { get; }
        }

        private static double[] Close(List<PointInfo> points, Func<PointInfo, double> f)
        {
            //Add first to end to close loop
            return RunSerial(points, f).ToArray();
        }

        private IEnumerable<PointInfo> IntersectPlane(int i)
        {
            // Each surface point contributes its edge to the next point in its slice and its edge
            // to the same offset in the next slice. Either edge may give null.
            yield return Intersect(i, Symmetric(i));       //Half
            yield return Intersect(i, AntiSymmetric(i));   //Other half
        }

        private static IEnumerable<double> RunSerial(List<PointInfo> points, Func<PointInfo, double> func)
        {
            foreach (var p in points)
                yield return func(p);

            //Close the loop
            yield return func(points[0]);
        }

        /// <summary>
        /// ratio weights element i and (1 - ratio) weights element i + 1, so func must accept i +
        /// 1.
        /// </summary>
        internal static double Interpolate(int i, double ratio, Func<int, double> func)
            => ratio * func(i) + (1 - ratio) * func(i + 1);

        private PointInfo Intersect(int start, int end)
        {
            if (end < 0)
                return null;

            // Surface coordinates are (MX, MY, P). mX and mY pick which two of these become the
            // diagram's X and Y.
            var line = new Line3D(mSurface.MX[start], mSurface.MY[start], mSurface.P[start],
                    mSurface.MX[end], mSurface.MY[end], mSurface.P[end]);

            // Coincident surface points give no segment to cut, so they are skipped.
            if (line.Length <= 0)
                return null;

            var pt = mPlane.LineSegmentIntersection(line);
            if (pt == null)
                return null;

            // r1 is the fraction along the line from start. It is clamped to [0, 1] so the blended
            // strain, phi, alpha and delta stay between the two end values.
            var r1 = line.RatioFromStart(pt, false);

            r1 = r1.Bound(0, 1);
            var r2 = 1 - r1;

            return new PointInfo(pt.XYZ(mX), pt.XYZ(mY),
                r2 * mSurface.Strain[start] + r1 * mSurface.Strain[end],
                r2 * mSurface.Phi[start] + r1 * mSurface.Phi[end],
                r2 * mSurface.Alpha[start] + r1 * mSurface.Alpha[end],
                r2 * mSurface.Delta[start] + r1 * mSurface.Delta[end]);
        }

        //Assumed point ordering is: slice 1 points ordered clockwise starting from the east
        //slice 2 points, ordered in the same way
        //etc.

        //Returns the index of the point symmetrical to the specified

        private int Symmetric(int index)
        {
            var slice = GetSlice(index);
            var start = GetStart(slice);

            var offset = index - start;

            //If not within the longitudinal bars
            if (offset + 1 < mSurface.PointsPerSlice)
                return index + 1;    //Must be the lateral bar, return the next point

            //Otherwise must be a longitudinal bar, return -1,
            //then get the next symmetric point on the adjacent slice
            else
                return -1;
        }

        private int AntiSymmetric(int index)
        {
            var slice = GetSlice(index);
            var start = GetStart(slice);

            var offset = index - start;

            //Return the point at the same offset on the next slice
            var nextSlice = slice + 1;

            //Imagine half a surface with a single longitudinal bar ([]->[-]), last pt of first slice is
            //index 1, next slice is index 0, with offset 0).
            if (nextSlice == mSurface.SliceCount)
                nextSlice = 0;

            var nextStart = GetStart(nextSlice);

            return nextStart + offset;
        }

        private int GetSlice(int index)
        {
            for (int i = 0; i < mSurface.SliceCount; i++)
                if (index < (i + 1) * mSurface.PointsPerSlice)
                    return i;

            // Thrown for any index at or beyond SliceCount * PointsPerSlice.
            throw new IndexOutOfRangeException();
        }

        private int GetStart(int slice) => mSurface.PointsPerSlice * slice;

        //Returns an interpolated point where the ray towards the target intersects the diagram
        public static DiagramPoint Intersect(double xTarget, double yTarget, InteractionDiagram slice)
        {
            if (slice != null)
            {
                double xLast = slice.XValues.ExtremeOrZero();
                double yLast = slice.YValues.ExtremeOrZero();

                //Avoid a wild extreme
                //We wont get a divide by 0, but we can use an extreme value if the target is zero.
                double xTar = xTarget.IsZero() ? 1 : xTarget;
                double yTar = yTarget.IsZero() ? 1 : yTarget;

                //Shorten the line - and also avoid intersecting with end line - so (1 + stuff). Extreme could be using for
                //moment, because we take abs
                var multExtreme = new double[] { Math.Abs(xLast / xTar) * 2, Math.Abs(yLast / yTar) * 2, 100 }.Max();
                // The ray runs from the origin past the target by a factor of at least 100, or
                // twice the diagram's largest extreme over the target, so it always reaches beyond
                // the closed diagram. E.g. an extreme of 500 with a target of 50 gives max(20,
                // 100) = 100. The unaltered targets are used here, so a (0, 0) target gives a
                // zero-length ray.
                var ray = new Line3D(0, 0, xTarget * multExtreme, yTarget * multExtreme);

                // Only the first crossed segment is returned. The closing segment is included
                // because the last point repeats the first.
                for (int i = 0; i < slice.XValues.Count - 1; i++)
                {
                    var p1 = new Point3D(slice.XValues[i], slice.YValues[i]);
                    var p2 = new Point3D(slice.XValues[i + 1], slice.YValues[i + 1]);

                    var line = new Line3D(p1, p2);
                    var intersect = line.SegmentIntersection(ray);

                    if (intersect != null)
                    {
                        //Distance of next point to intersection, relative to the segment length
                        var dIP = p2.DistanceTo(intersect) / line.Length;

                        //Interpolate
                        //Assuming that the curve is smooth enough to do this, but not a good idea if not, i.e. intersecting a discontinuity
                        //Staying interpolation, however, because points are close and its fast
                        return new DiagramPoint(intersect.X, intersect.Y,
                            Interpolate(i, dIP, x => slice.Strains[x]),
                            Interpolate(i, dIP, x => slice.Phi[x]),
                            Interpolate(i, dIP, x => slice.Alpha[x]),
                            Interpolate(i, dIP, x => slice.Delta[x]));
                    }

                }
            }

            return null;
        }
    }

    public class InteractionSurface : IDiagram//3D surface
    {
        private readonly Matrix mData;

        public InteractionSurface(double[] mx, double[] p, double[] my, double[] strains, double[] phis, double[] alpha, double[] delta, int sliceCount, int pointsPerSlice)
        {
            // The row order mx, p, my, strains, phis, alpha, delta fixes the GetRow indices below.
            IReadOnlyList<double>[] data = new double[][] { mx, p, my, strains, phis, alpha, delta };
            mData = new Matrix(data);
            SliceCount = sliceCount;
            PointsPerSlice = pointsPerSlice;
        }

        public double Offset => 0;
        public DiagramType Type => DiagramType.Surface;

        public int SliceCount { get; }
        public int PointsPerSlice { get; }

        public IReadOnlyList<double> MX => mData.GetRow(0);
        public IReadOnlyList<double> P => mData.GetRow(1);
        public IReadOnlyList<double> MY => mData.GetRow(2);
        public IReadOnlyList<double> Strain => mData.GetRow(3);
        public IReadOnlyList<double> Phi => mData.GetRow(4);
        public IReadOnlyList<double> Alpha => mData.GetRow(5);
        public IReadOnlyList<double> Delta => mData.GetRow(6);
    }

    public class DiagramPoint
    {
        public readonly double X;
        public readonly double Y;
        public readonly double SteelStrain;
        public readonly double Phi;
        public readonly double Alpha;
        public readonly double Delta;

        public DiagramPoint(double x, double y, double strain, double phi, double alpha, double delta)
        {
            X = x;
            Y = y;
            SteelStrain = strain;
            Phi = phi;
            Alpha = alpha;
            Delta = delta;
        }
    }
}
