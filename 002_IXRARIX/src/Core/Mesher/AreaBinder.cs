using System;
using System.Collections.Generic;
using System.Linq;

using Clipper2Lib;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Mesher
{
    /// <summary>
    /// Joins overlapping and touching areas into the separate regions they make together, each an
    /// outline with its holes (polygon union by Clipper2).
    /// </summary>
    public class AreaBinder
    {
        // Coordinates are kept to this many decimals while joining.
        private const int cPrecision = 6;

        private readonly bool mSubtractHoles;

        /// <param name="subtractHoles">Whether the holes passed to Bind are cut from the regions.</param>
        public AreaBinder(bool subtractHoles)
        {
            mSubtractHoles = subtractHoles;
        }

        /// <summary>
        /// Joins the sources (outline, ID, name, weight, material) and cuts the holes from them.
        /// Each region takes the ID, name, weight and material of the first source that lies in it.
        /// Regions inside a hole of another region come out as regions of their own.
        /// </summary>
        /// <returns>False when nothing is left or the join fails.</returns>
        public bool Bind(List<Tuple<IPolygon3D, int, string, double, IMeshMaterial>> sources, List<IPolygon3D> holes, out List<MeshArea> results)
        {
            results = new List<MeshArea>();

            var clipper = new ClipperD(cPrecision);
            clipper.AddSubject(new PathsD(sources.Select(s => ToPath(s.Item1))));
            if (mSubtractHoles)
            {
                clipper.AddClip(new PathsD(holes.Select(ToPath)));
            }
            var tree = new PolyTreeD();
            if (!clipper.Execute(ClipType.Difference, FillRule.NonZero, tree))
            {
                return false;
            }

            AddRegions(tree, sources, results);
            return results.Count > 0;
        }

        private static void AddRegions(PolyPathD parent, List<Tuple<IPolygon3D, int, string, double, IMeshMaterial>> sources, List<MeshArea> results)
        {
            for (int i = 0; i < parent.Count; i++)
            {
                var outer = parent[i];
                var outline = ToPolygon(outer.Polygon);
                var source = sources.FirstOrDefault(s => s.Item1.CornerPoints.Any(p => outline.IsPointInArea(p, true, 1e-5, out _))) ?? sources[0];
                var region = new MeshArea(source.Item2, source.Item3, outline, source.Item5, source.Item4);
                for (int j = 0; j < outer.Count; j++)
                {
                    var hole = outer[j];
                    region.AddHole(ToPolygon(hole.Polygon));
                    AddRegions(hole, sources, results);
                }
                results.Add(region);
            }
        }

        private static PathD ToPath(IPolygon3D polygon)
        {
            return new PathD(polygon.CornerPoints.Select(p => new PointD(p.X, p.Y)));
        }

        private static Polygon3D ToPolygon(PathD path)
        {
            return new Polygon3D(path.Select(p => new Point3D(p.x, p.y)));
        }
    }
}
