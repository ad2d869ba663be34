using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Core
{
    public class GeometryTests
    {
        // An L-shaped section outline: a 4 x 1 flange with a 1 x 2 web standing on its left end.
        private static Polygon3D LShape()
        {
            return new Polygon3D(new Point3D(0, 0), new Point3D(4, 0), new Point3D(4, 1),
                                 new Point3D(1, 1), new Point3D(1, 3), new Point3D(0, 3));
        }

        [Fact]
        public void ConcaveOutlineAreaAndCentroid()
        {
            var poly = LShape();

            // Flange 4 at (2, 0.5) and web 2 at (0.5, 2): area 6, centroid (1.5, 1).
            Assert.Equal(6.0, poly.Area, 9);
            Assert.Equal(1.5, poly.Centroid.X, 9);
            Assert.Equal(1.0, poly.Centroid.Y, 9);
            Assert.False(poly.HasClockwiseOrdering);

            poly.ReverseCorners();
            Assert.True(poly.HasClockwiseOrdering);
            Assert.Equal(6.0, poly.Area, 9);
        }

        [Fact]
        public void ConcaveOutlineContainment()
        {
            var poly = LShape();
            HitDetails details;

            Assert.True(poly.IsPointInArea(new Point3D(0.5, 2), false, DoubleUtility.Tolerance, out details));
            // The notch between web and flange lies inside the bounding box but outside the outline.
            Assert.False(poly.IsPointInArea(new Point3D(3, 2), true, DoubleUtility.Tolerance, out details));

            // A point on the flange's top edge (corner 2 to corner 3) counts only when asked.
            Assert.False(poly.IsPointInArea(new Point3D(2.5, 1), false, DoubleUtility.Tolerance, out details));
            Assert.True(poly.IsPointInArea(new Point3D(2.5, 1), true, DoubleUtility.Tolerance, out details));
            Assert.Equal(2, details.SideIndex);
        }

        [Fact]
        public void Line2DIntersection()
        {
            var diagonal = new Line2D(new Point2D(0, 0), new Point2D(4, 4));
            var other = new Line2D(new Point2D(0, 4), new Point2D(4, 0));

            Point2D pt = null;
            Assert.True(diagonal.intersection(other, ref pt));
            Assert.Equal(2.0, pt.X, 9);
            Assert.Equal(2.0, pt.Y, 9);

            // The infinite lines still meet at (2, 2), beyond the end of this short segment.
            var shortSegment = new Line2D(new Point2D(0, 0), new Point2D(1, 1));
            Assert.False(shortSegment.intersection(other, ref pt));
        }

        [Fact]
        public void LongRayMeetsOnlyTheSegmentAhead()
        {
            // As the unity check does: a ray from the origin through the demand, 1e11 times as long.
            var ray = new Line3D(Point3D.Origin, new Point3D(3e11, 4e11));
            var ahead = new Line3D(new Point3D(6, -10), new Point3D(6, 20));
            var behind = new Line3D(new Point3D(-6, -10), new Point3D(-6, 20));

            Point3D crossing = ahead.SegmentIntersection(ray);
            Assert.Equal(6.0, crossing.X, 6);
            Assert.Equal(8.0, crossing.Y, 6);
            Assert.Null(behind.SegmentIntersection(ray));
        }
    }
}
