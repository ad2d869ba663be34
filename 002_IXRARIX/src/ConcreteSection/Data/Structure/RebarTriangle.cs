/*
 * Holds one triangular boundary with an integer owner and its steel, and reads area and centroid
 * from the boundary polygon.
 */
using System.Collections.Generic;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Materials;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class RebarTriangle
    {
        private readonly int mOwner;
        private readonly IPolygon3D mBoundary;
        private readonly Steel mSteel;
        /// <summary>
        /// Returns null when Polygon3D cannot build a polygon from the points. Otherwise clockwise
        /// corners are reversed, so every triangle made here has counter-clockwise ordering. The
        /// corner count is checked only by the constructor's assertion.
        /// </summary>
        public static RebarTriangle TryConstruct(int owner, IEnumerable<IPoint3D> boundary, Steel steel)
        {
            var poly = Polygon3D.TryConstructPolygon3D(boundary);
            if (poly != null)
            {
                if (poly.HasClockwiseOrdering)
                {
                    poly.ReverseCorners();
                }
                return new RebarTriangle(owner, poly, steel);
            }
            return null;
        }
        public RebarTriangle(int owner, Polygon3D boundary, Steel steel)
        {
            Debugging.AssertObject(boundary, "boundary sent to Plate");
            Debugging.AssertCondition(boundary.CornerCount == 3, "plates should be triangles");
            mOwner = owner;
            mBoundary = boundary;
            mSteel = steel;
        }
        public int Owner => mOwner;
        public IPolygon3D Boundary => mBoundary;
        /// <summary>
        /// Area and Centroid are read from the boundary on each access rather than stored.
        /// </summary>
        public double Area => Boundary.Area;
        public IPoint3D Centroid => Boundary.Centroid;
        public Steel Steel => mSteel;
    }
}
