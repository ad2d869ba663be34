using System.Collections.Generic;
using System.Linq;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Mesher
{
    /// <summary>
    /// A region of one material: an outline with holes cut from it. The outline and the holes are
    /// held as copies, so a later change to the polygons passed in does not reach the region.
    /// </summary>
    public class MeshArea : IMeshArea
    {
        private Polygon3D mBoundary;
        private readonly List<IPolygon3D> mHoles;

        public MeshArea(int id, string name, IPolygon3D boundary, IMeshMaterial material, double weight)
        {
            Debugging.AssertObject(boundary, "boundary sent to MeshArea");

            ID = id;
            Name = name;
            mBoundary = new Polygon3D(boundary.CornerPoints);
            mHoles = new List<IPolygon3D>();
            Material = material;
            Weight = weight;
        }

        public int ID { get; }

        public string Name { get; }

        public IMeshMaterial Material { get; }

        public double Weight { get; }

        public IPolygon3D Boundary => mBoundary;

        public IReadOnlyList<IPolygon3D> Holes => mHoles;

        /// <summary>
        /// The outline first, then the holes.
        /// </summary>
        public IEnumerable<IPolygon3D> AllBoundaries => new[] { Boundary }.Concat(mHoles);

        /// <summary>
        /// The outline's area less the holes' areas.
        /// </summary>
        public double NetArea => mBoundary.Area - mHoles.Sum(h => h.Area);

        public void AddHole(IPolygon3D hole)
        {
            mHoles.Add(new Polygon3D(hole.CornerPoints));
        }

        public void ReverseBoundary()
        {
            mBoundary.ReverseCorners();
        }

        /// <summary>
        /// A copy moved by (dx, dy) in plan.
        /// </summary>
        public MeshArea CopyAndMove(double dx, double dy)
        {
            var copy = new MeshArea(ID, Name, Moved(mBoundary, dx, dy), Material, Weight);
            foreach (var hole in mHoles)
            {
                copy.AddHole(Moved(hole, dx, dy));
            }
            return copy;
        }

        /// <summary>
        /// Tests the outline alone; the holes are not looked at.
        /// </summary>
        public bool IsPointInArea(IPoint3D pt, bool includeOnBoundary, double tolerance, out HitDetails details)
        {
            return mBoundary.IsPointInArea(pt, includeOnBoundary, tolerance, out details);
        }

        public bool IsPointInHole(IPoint3D pt, bool includeOnBoundary)
        {
            return mHoles.Any(h => h.IsPointInArea(pt, includeOnBoundary, DoubleUtility.Tolerance, out _));
        }

        /// <summary>
        /// A point strictly inside a hole is a hole hit; any other point inside or on the outline
        /// is an area hit.
        /// </summary>
        public ETAreaHit HitTest(IPoint3D pt, HitDetails details)
        {
            if (!mBoundary.IsPointInArea(pt, true, DoubleUtility.Tolerance, out HitDetails hit))
            {
                return ETAreaHit.NO_HIT;
            }
            if (details != null)
            {
                details.SideIndex = hit.SideIndex;
            }
            return IsPointInHole(pt, false) ? ETAreaHit.HOLE_HIT : ETAreaHit.AREA_HIT;
        }

        private static Polygon3D Moved(IPolygon3D polygon, double dx, double dy)
        {
            return new Polygon3D(polygon.CornerPoints.Select(p => new Point3D(p.X + dx, p.Y + dy, p.Z)));
        }
    }
}
