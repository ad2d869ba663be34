/*
 * Merges the section's areas into one outline with holes and answers point and distance queries
 * against it. UpdateBoundary rebuilds the outline from scratch each time it is called. While no
 * outline exists, each query returns an empty result (null, 0, NO_HIT, false or double.MaxValue)
 * instead of touching the outline. Holes are handed to the binder with the solid areas rather than
 * kept here as separate areas.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Engineering;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Materials;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class ModelBoundary
    {
        private MeshArea mBoundary;

        public ModelBoundary()
        {
            mBoundary = null;
        }

        public void UpdateBoundary(IEnumerable<Area> areas, IXRARIX.Data.Materials.Concrete material)
        {
            // The outline is cleared first, so an empty area list or a failed bind leaves no stale
            // outline.
            mBoundary = null;

            if (!areas.Any())
            {
                // there are no areas defined.
                return;
            }

            List<Tuple<IPolygon3D, int, string, double, IMeshMaterial>> sources = new List<Tuple<IPolygon3D, int, string, double, IMeshMaterial>>();
            List<IPolygon3D> holes = new List<IPolygon3D>();

            foreach (var area in areas)
            {
                if (!area.IsHole)
                {
                    // Each non-hole area carries its ID, its name, the value 1 and the one shared
                    // material. Hole areas contribute only their outside polygon.
                    sources.Add(Tuple.Create<IPolygon3D, int, string, double, IMeshMaterial>(area.OutsideBoundary, area.ID, area.Name, 1, material));
                }
                else
                {
                    holes.Add(area.OutsideBoundary);
                }
            }

            AreaBinder ab = new AreaBinder(true);
            List<MeshArea> results;

            // The result is kept only when binding succeeds and gives exactly one region. Two
            // separate areas that do not join give two results, and so no boundary.
            if (ab.Bind(sources, holes, out results) && results.Count==1)
            {
                // a real boundry was created
                mBoundary = results[0];

                if (mBoundary.Boundary.HasClockwiseOrdering)
                {
                    // always want counterclockwise
                    mBoundary.ReverseBoundary();
                }
            }
        }


        public bool HasABoundary
        {
            get
            {
                return mBoundary != null;
            }
        }

        public IMeshArea MeshArea
        {
            get
            {
                return mBoundary;
            }
        }

        public IPolygon3D OutsideBoundary
        {
            get
            {
                return mBoundary?.Boundary;
            }
        }


        public double NetArea
        {
            get
            {
                return mBoundary?.NetArea ?? 0;
            }
        }

        public bool IsPointOnConcreteBoundary(IPoint3D pt, bool includeOnBoundary)
        {
            HitDetails details;

            // Edges of the outline count only when includeOnBoundary is true. A point inside a
            // hole is rejected in either case.
            return HasABoundary && mBoundary.IsPointInArea(pt, includeOnBoundary, DoubleUtility.Tolerance, out details) &&
                   !mBoundary.IsPointInHole(pt, false);
        }

        public ETAreaHit HitTest(IPoint3D pt)
        {
            if (HasABoundary)
            {
                return mBoundary.HitTest(pt, null);
            }

            return ETAreaHit.NO_HIT;
        }

        public ETAreaHit InsideHitTest(IPoint3D pt)
        {
            HitDetails details;

            // Only points that pass IsPointInArea with edges excluded, within the tolerance, go on
            // to the hit test. All other points return NO_HIT.
            if (HasABoundary && mBoundary.IsPointInArea(pt, false, DoubleUtility.Tolerance, out details))
            {
                return mBoundary.HitTest(pt, null);
            }

            return ETAreaHit.NO_HIT;
        }


        public double DistanceToBoundary(IPoint3D pt)
        {
            // The distance stays double.MaxValue when there is no boundary or the point is not
            // inside it.
            double dist = double.MaxValue;

            HitDetails details;

            if (HasABoundary && mBoundary.IsPointInArea(pt, false, DoubleUtility.Tolerance, out details))
            {

                // Scans every side of every boundary in AllBoundaries and keeps the smallest
                // distance to a segment.
                foreach (var boundary in mBoundary.AllBoundaries)
                {
                    foreach (var side in boundary.Sides)
                    {
                        double newDist = side.ShortestDistanceToSegment(pt);
                        if (newDist < dist)
                        {
                            dist = newDist;
                        }
                    }
                }
            }

            return dist;
        }
    }
}
