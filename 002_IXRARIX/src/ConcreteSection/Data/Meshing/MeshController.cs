using System;
using System.Collections.Generic;
using System.Linq;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Meshing
{
    /// <summary>
    /// Meshes a section into triangles: the concrete outline with its holes and with the bars cut
    /// out of it, and each bar on its own. Each region is triangulated by ear clipping, its holes
    /// first joined to the outline by bridges, and its diagonals flipped to a Delaunay
    /// triangulation; then every triangle larger than the size asked for at its centroid is cut in
    /// two across its longest side, together with the triangle on the other side of that side, so
    /// the mesh stays conforming, and flipped again around each cut.
    /// </summary>
    public static class MeshController
    {
        /// <summary>
        /// Beyond this the size asked for is taken as a mistake rather than waited for.
        /// </summary>
        private const int cMaximumElements = 200000;

        #region Meshing

        /// <summary>
        /// Meshes the model's concrete outline and its bars, elements at most the outline's net area
        /// (less its holes) over the refinement. A model that cannot be meshed gives a result
        /// carrying the error.
        /// </summary>
        public static MeshingResult RunMesher(MeshingInput input, TaskProgress progress, Action checkForCancel)
        {
            progress.StartNew("Meshing");
            try
            {
                var model = input.Model;
                var concrete = model.Boundary.MeshArea;
                if (concrete == null)
                {
                    return new MeshingResult(new PipelineError("There is no concrete to mesh.",
                        new[] { "The solid areas must join into one region." }));
                }

                double size = model.Boundary.NetArea / input.Refinement;
                progress.ReportProgress("Meshing the section", 0);
                var mesh = Mesh(concrete, model.Reinforcement.SelectMany(r => r.MeshAreas()), pt => size, checkForCancel);
                return new MeshingResult(new MeshData(mesh), Enumerable.Empty<string>());
            }
            catch (IXRARIXException e)
            {
                return new MeshingResult(new PipelineError("Meshing failed.", new[] { e.Message }));
            }
            finally
            {
                progress.Reset();
            }
        }

        /// <summary>
        /// Meshes the concrete region and the bars. maxArea gives the largest element area wanted
        /// at a point; elements are also cut while their longest side is more than twice its root,
        /// so none is a long sliver.
        /// </summary>
        internal static CSMesh Mesh(IMeshArea concrete, IEnumerable<IMeshArea> bars, Func<IPoint3D, double> maxArea, Action checkForCancel)
        {
            var builder = new Builder();
            var barList = bars.ToList();

            // A bar outside the concrete is meshed on its own, without cutting the outline.
            var cut = barList.Where(b => IsConcreteAt(concrete, b.Boundary.Centroid)).Select(b => b.Boundary);
            builder.Triangulate(concrete.Boundary, concrete.Holes.Concat(cut), concrete);
            foreach (var bar in barList)
            {
                checkForCancel();
                builder.Triangulate(bar.Boundary, bar.Holes, bar);
                // The inside of a hollow bar within the concrete is filled with concrete.
                foreach (var hole in bar.Holes.Where(h => IsConcreteAt(concrete, h.Centroid)))
                {
                    builder.Triangulate(hole, Enumerable.Empty<IPolygon3D>(), concrete);
                }
            }
            builder.Refine(maxArea, checkForCancel);
            return builder.ToMesh();
        }

        private static bool IsConcreteAt(IMeshArea concrete, IPoint3D pt)
        {
            return concrete.Boundary.IsPointInArea(pt, false, DoubleUtility.Tolerance, out _) &&
                   !concrete.Holes.Any(h => h.IsPointInArea(pt, true, DoubleUtility.Tolerance, out _));
        }

        #endregion

        /// <summary>
        /// The nodes and triangles while they are being made. Nodes at the same place are one node,
        /// so regions that meet share their corners and sides.
        /// </summary>
        private sealed class Builder
        {
            private const double cKeyStep = 1e-7;

            private readonly List<double> mX = new List<double>();
            private readonly List<double> mY = new List<double>();
            private readonly Dictionary<(long, long), int> mLookup = new Dictionary<(long, long), int>();
            // Corners of each triangle, counter-clockwise, and the region it belongs to.
            private readonly List<int[]> mTriangles = new List<int[]>();
            private readonly List<IMeshArea> mOwners = new List<IMeshArea>();
            // The triangles on each side, by its two nodes, lower first.
            private readonly Dictionary<(int, int), List<int>> mSides = new Dictionary<(int, int), List<int>>();

            #region Nodes

            private int Node(double x, double y)
            {
                var key = ((long)Math.Round(x / cKeyStep), (long)Math.Round(y / cKeyStep));
                if (!mLookup.TryGetValue(key, out int index))
                {
                    index = mX.Count;
                    mX.Add(x);
                    mY.Add(y);
                    mLookup.Add(key, index);
                }
                return index;
            }

            /// <summary>
            /// Twice the signed area of a, b, c: positive when they turn counter-clockwise.
            /// </summary>
            private double Cross(int a, int b, int c)
            {
                return Cross(mX[a], mY[a], mX[b], mY[b], mX[c], mY[c]);
            }

            private static double Cross(double ax, double ay, double bx, double by, double cx, double cy)
            {
                return (bx - ax) * (cy - ay) - (by - ay) * (cx - ax);
            }

            /// <summary>
            /// The polygon's corners as nodes, in the turning direction asked for, without repeats.
            /// </summary>
            private List<int> Ring(IPolygon3D polygon, bool counterClockwise)
            {
                var ring = new List<int>();
                foreach (var pt in polygon.CornerPoints)
                {
                    int node = Node(pt.X, pt.Y);
                    if (ring.Count == 0 || ring[ring.Count - 1] != node)
                    {
                        ring.Add(node);
                    }
                }
                while (ring.Count > 1 && ring[0] == ring[ring.Count - 1])
                {
                    ring.RemoveAt(ring.Count - 1);
                }
                if (polygon.HasClockwiseOrdering == counterClockwise)
                {
                    ring.Reverse();
                }
                return ring;
            }

            #endregion

            #region Triangulation

            public void Triangulate(IPolygon3D outline, IEnumerable<IPolygon3D> holes, IMeshArea owner)
            {
                var ring = Ring(outline, true);
                // Holes are joined from the right-most one leftwards, so each bridge runs to the
                // right through concrete that no later bridge has to cross.
                foreach (var hole in holes.Select(h => Ring(h, false)).Where(h => h.Count >= 3).OrderByDescending(h => h.Max(n => mX[n])))
                {
                    ring = Bridge(ring, hole);
                }
                ClipEars(ring, owner);
            }

            /// <summary>
            /// Joins a hole (clockwise) into the ring (counter-clockwise) along a bridge from the
            /// hole's right-most corner M to a ring corner P that M sees, walking the bridge out and
            /// back.
            /// </summary>
            private List<int> Bridge(List<int> ring, List<int> hole)
            {
                int m = Enumerable.Range(0, hole.Count).Aggregate((a, b) => mX[hole[b]] > mX[hole[a]] ? b : a);
                double mx = mX[hole[m]], my = mY[hole[m]];

                // The nearest side crossed by the ray from M towards +X. Only upward sides are
                // looked at: on a counter-clockwise ring these are the ones the ray leaves through.
                int side = -1;
                double ix = double.MaxValue;
                for (int i = 0; i < ring.Count; i++)
                {
                    int a = ring[i], b = ring[(i + 1) % ring.Count];
                    if (mY[a] <= my && my <= mY[b] && mY[a] < mY[b])
                    {
                        double x = mX[a] + (my - mY[a]) * (mX[b] - mX[a]) / (mY[b] - mY[a]);
                        if (x >= mx && x < ix)
                        {
                            ix = x;
                            side = i;
                        }
                    }
                }
                if (side < 0)
                {
                    throw new IXRARIXException("A hole lies outside its outline.");
                }

                // P is the end of that side farther to the right. A corner inside the triangle M, I,
                // P would block the view; then the one at the smallest angle from the ray is taken.
                int p = mX[ring[(side + 1) % ring.Count]] > mX[ring[side]] ? ring[(side + 1) % ring.Count] : ring[side];
                double bestCos = -2;
                foreach (int r in ring.Distinct())
                {
                    if (r == p || !InTriangle(mX[r], mY[r], mx, my, ix, my, mX[p], mY[p]))
                    {
                        continue;
                    }
                    double dx = mX[r] - mx, dy = mY[r] - my;
                    double cos = dx / Math.Sqrt(dx * dx + dy * dy);
                    if (cos > bestCos)
                    {
                        bestCos = cos;
                        p = r;
                    }
                }
                // A corner that earlier bridges visit twice is left at the visit whose inside
                // angle the bridge enters.
                int pos = Enumerable.Range(0, ring.Count).Where(j => ring[j] == p)
                                    .OrderBy(j => InsideAngle(ring[(j + ring.Count - 1) % ring.Count], p, ring[(j + 1) % ring.Count], mx, my) ? 0 : 1)
                                    .First();

                var joined = new List<int>(ring.Count + hole.Count + 2);
                joined.AddRange(ring.Take(pos + 1));
                joined.AddRange(hole.Skip(m));
                joined.AddRange(hole.Take(m + 1));
                joined.Add(ring[pos]);
                joined.AddRange(ring.Skip(pos + 1));
                return joined;
            }

            /// <summary>
            /// True when (x, y) lies inside the triangle a, b, c or on its sides, but is none of its
            /// corners; the triangle may turn either way.
            /// </summary>
            private static bool InTriangle(double x, double y, double ax, double ay, double bx, double by, double cx, double cy)
            {
                if ((x == ax && y == ay) || (x == bx && y == by) || (x == cx && y == cy))
                {
                    return false;
                }
                double d1 = Cross(ax, ay, bx, by, x, y), d2 = Cross(bx, by, cx, cy, x, y), d3 = Cross(cx, cy, ax, ay, x, y);
                return (d1 >= 0 && d2 >= 0 && d3 >= 0) || (d1 <= 0 && d2 <= 0 && d3 <= 0);
            }

            /// <summary>
            /// True when the direction from corner b towards (x, y) lies within the inside angle of
            /// a counter-clockwise ring at b, whose neighbours are a and c.
            /// </summary>
            private bool InsideAngle(int a, int b, int c, double x, double y)
            {
                double toNext = Cross(mX[b], mY[b], mX[c], mY[c], x, y);
                double toPrevious = Cross(mX[b], mY[b], x, y, mX[a], mY[a]);
                return Cross(a, b, c) > 0 ? toNext > 0 && toPrevious > 0 : toNext > 0 || toPrevious > 0;
            }

            /// <summary>
            /// True when r lies inside the counter-clockwise triangle a, b, c or on its sides.
            /// </summary>
            private bool Inside(int r, int a, int b, int c)
            {
                return Cross(a, b, r) >= 0 && Cross(b, c, r) >= 0 && Cross(c, a, r) >= 0;
            }

            /// <summary>
            /// Cuts off ears (a corner whose two neighbours see each other inside the ring) until
            /// one triangle is left. A corner on a straight line between its neighbours is never an
            /// ear; when nothing else is left to clip, one such corner is dropped.
            /// </summary>
            private void ClipEars(List<int> ring, IMeshArea owner)
            {
                int count = ring.Count;
                var next = Enumerable.Range(0, count).Select(i => (i + 1) % count).ToArray();
                var prev = Enumerable.Range(0, count).Select(i => (i + count - 1) % count).ToArray();
                double scale = ring.Max(n => Math.Abs(mX[n]) + Math.Abs(mY[n]));
                double eps = 1e-12 * scale * scale;

                int at = 0;
                int tried = 0;
                while (count > 3)
                {
                    int a = prev[at], c = next[at];
                    if (IsEar(ring, next, a, at, c, eps))
                    {
                        mTriangles.Add(new[] { ring[a], ring[at], ring[c] });
                        mOwners.Add(owner);
                        Remove(at);
                        at = a;
                        tried = 0;
                        continue;
                    }
                    at = c;
                    if (++tried > count)
                    {
                        int straight = FindStraight(ring, next, prev, at, eps);
                        if (straight < 0)
                        {
                            throw new IXRARIXException("An area could not be meshed; check that its outline does not cross itself.");
                        }
                        Remove(straight);
                        at = prev[straight];
                        tried = 0;
                    }
                }
                if (Cross(ring[prev[at]], ring[at], ring[next[at]]) > eps)
                {
                    mTriangles.Add(new[] { ring[prev[at]], ring[at], ring[next[at]] });
                    mOwners.Add(owner);
                }

                void Remove(int i)
                {
                    next[prev[i]] = next[i];
                    prev[next[i]] = prev[i];
                    count--;
                }
            }

            private bool IsEar(List<int> ring, int[] next, int a, int b, int c, double eps)
            {
                int na = ring[a], nb = ring[b], nc = ring[c];
                if (Cross(na, nb, nc) <= eps)
                {
                    return false;
                }
                for (int j = next[c]; j != a; j = next[j])
                {
                    int r = ring[j];
                    if (r != na && r != nb && r != nc && Inside(r, na, nb, nc))
                    {
                        return false;
                    }
                }
                return true;
            }

            /// <summary>
            /// A corner that lies on the straight line between its neighbours, going on in the same
            /// direction, or -1.
            /// </summary>
            private int FindStraight(List<int> ring, int[] next, int[] prev, int start, double eps)
            {
                int i = start;
                do
                {
                    int a = ring[prev[i]], b = ring[i], c = ring[next[i]];
                    bool onward = (mX[b] - mX[a]) * (mX[c] - mX[b]) + (mY[b] - mY[a]) * (mY[c] - mY[b]) > 0;
                    if (Math.Abs(Cross(a, b, c)) <= eps && onward)
                    {
                        return i;
                    }
                    i = next[i];
                } while (i != start);
                return -1;
            }

            #endregion

            #region Refinement

            /// <summary>
            /// Cuts every triangle that is too large in two across its longest side, until none is
            /// too large.
            /// </summary>
            public void Refine(Func<IPoint3D, double> maxArea, Action checkForCancel)
            {
                for (int t = 0; t < mTriangles.Count; t++)
                {
                    AddSides(t);
                }
                MakeDelaunay(mSides.Keys.ToList(), new Stack<int>());

                var work = new Stack<int>(Enumerable.Range(0, mTriangles.Count));
                while (work.Count > 0)
                {
                    int t = work.Pop();
                    if (TooLarge(mTriangles[t], maxArea))
                    {
                        Bisect(t, work);
                        checkForCancel();
                    }
                }
            }

            /// <summary>
            /// Flips the diagonal of every two triangles of one region whose corners lie on one
            /// another's circumcircle (Lawson's flips), so the ear clipping's slivers become the
            /// fattest triangles the outline allows before any is cut. The triangles flipped are
            /// pushed on flipped, to be looked at again.
            /// </summary>
            private void MakeDelaunay(IEnumerable<(int, int)> sides, Stack<int> flipped)
            {
                var work = new Stack<(int, int)>(sides);
                while (work.Count > 0)
                {
                    var key = work.Pop();
                    var pair = mSides[key];
                    if (pair.Count != 2 || mOwners[pair[0]] != mOwners[pair[1]])
                    {
                        continue;
                    }
                    int t1 = pair[0], t2 = pair[1];
                    int c = mTriangles[t1].First(n => n != key.Item1 && n != key.Item2);
                    int d = mTriangles[t2].First(n => n != key.Item1 && n != key.Item2);
                    // a, b run counter-clockwise in t1, so a, d, b, c is the quadrilateral in turn.
                    int k = Array.IndexOf(mTriangles[t1], c);
                    int a = mTriangles[t1][(k + 1) % 3], b = mTriangles[t1][(k + 2) % 3];
                    if (!InCircle(a, b, c, d))
                    {
                        continue;
                    }
                    RemoveSides(t1);
                    RemoveSides(t2);
                    mTriangles[t1] = new[] { a, d, c };
                    mTriangles[t2] = new[] { d, b, c };
                    AddSides(t1);
                    AddSides(t2);
                    flipped.Push(t1);
                    flipped.Push(t2);
                    work.Push(Key(a, d));
                    work.Push(Key(d, b));
                    work.Push(Key(b, c));
                    work.Push(Key(c, a));
                }
            }

            /// <summary>
            /// True when d lies strictly inside the circle through the counter-clockwise triangle a,
            /// b, c.
            /// </summary>
            private bool InCircle(int a, int b, int c, int d)
            {
                double ax = mX[a] - mX[d], ay = mY[a] - mY[d];
                double bx = mX[b] - mX[d], by = mY[b] - mY[d];
                double cx = mX[c] - mX[d], cy = mY[c] - mY[d];
                double det = (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay) + (cx * cx + cy * cy) * (ax * by - bx * ay);
                double scale = (ax * ax + ay * ay) * (bx * bx + by * by) + (cx * cx + cy * cy) * (ax * ax + ay * ay);
                return det > 1e-12 * scale;
            }

            /// <summary>
            /// Cuts triangle t across its longest side, and the triangle on the other side of it
            /// too. When that side is not the neighbour's longest, the neighbour is cut across its
            /// own longest side first, and so on outwards; so no cut makes an angle smaller than
            /// half the smallest angle there was (longest-edge bisection).
            /// </summary>
            private void Bisect(int t, Stack<int> work)
            {
                // Walk from t towards longer sides until a side is the longest of both its
                // triangles; cut there. t itself goes back on the work, to be cut in a later round
                // if it still needs it (the flips after a cut may have changed it).
                int s = t;
                var (a, b) = LongestSide(mTriangles[s]);
                for (int n = Neighbour(s, a, b); n >= 0; n = Neighbour(s, a, b))
                {
                    var (c, d) = LongestSide(mTriangles[n]);
                    if (SquaredLength(c, d) <= SquaredLength(a, b) * (1 + 1e-9))
                    {
                        break;
                    }
                    s = n;
                    (a, b) = (c, d);
                }
                if (mTriangles.Count >= cMaximumElements)
                {
                    throw new IXRARIXException("The mesh asked for has more than " + cMaximumElements + " elements.");
                }
                int m = Node(0.5 * (mX[a] + mX[b]), 0.5 * (mY[a] + mY[b]));
                var changed = new List<int>();
                foreach (int x in mSides[Key(a, b)].ToList())
                {
                    changed.Add(x);
                    changed.Add(Split(x, a, b, m));
                }
                MakeDelaunay(changed.SelectMany(x => Enumerable.Range(0, 3).Select(i => Key(mTriangles[x][i], mTriangles[x][(i + 1) % 3]))).ToList(), work);
                work.Push(t);
                foreach (int x in changed)
                {
                    work.Push(x);
                }
            }

            private int Neighbour(int t, int a, int b) => mSides[Key(a, b)].FirstOrDefault(x => x != t, -1);

            private bool TooLarge(int[] t, Func<IPoint3D, double> maxArea)
            {
                double area = 0.5 * Cross(t[0], t[1], t[2]);
                var centroid = new Point3D((mX[t[0]] + mX[t[1]] + mX[t[2]]) / 3, (mY[t[0]] + mY[t[1]] + mY[t[2]]) / 3);
                double limit = maxArea(centroid);
                var (a, b) = LongestSide(t);
                return area > limit || SquaredLength(a, b) > 4 * limit;
            }

            private (int, int) LongestSide(int[] t)
            {
                int k = Enumerable.Range(0, 3).Aggregate((i, j) => SquaredLength(t[j], t[(j + 1) % 3]) > SquaredLength(t[i], t[(i + 1) % 3]) ? j : i);
                return (t[k], t[(k + 1) % 3]);
            }

            private double SquaredLength(int a, int b)
            {
                double dx = mX[b] - mX[a], dy = mY[b] - mY[a];
                return dx * dx + dy * dy;
            }

            /// <summary>
            /// Cuts triangle s (which has side a-b) at m, the middle of a-b: s keeps one half and
            /// the other is added. Returns the added one.
            /// </summary>
            private int Split(int s, int a, int b, int m)
            {
                int[] t = mTriangles[s];
                int k = Enumerable.Range(0, 3).First(i => Key(t[i], t[(i + 1) % 3]) == Key(a, b));
                int u = t[k], v = t[(k + 1) % 3], w = t[(k + 2) % 3];

                RemoveSides(s);
                mTriangles[s] = new[] { u, m, w };
                mTriangles.Add(new[] { m, v, w });
                mOwners.Add(mOwners[s]);
                int added = mTriangles.Count - 1;
                AddSides(s);
                AddSides(added);
                return added;
            }

            private static (int, int) Key(int a, int b) => a < b ? (a, b) : (b, a);

            private void AddSides(int t)
            {
                for (int i = 0; i < 3; i++)
                {
                    var key = Key(mTriangles[t][i], mTriangles[t][(i + 1) % 3]);
                    if (!mSides.TryGetValue(key, out var list))
                    {
                        mSides.Add(key, list = new List<int>(2));
                    }
                    list.Add(t);
                }
            }

            private void RemoveSides(int t)
            {
                for (int i = 0; i < 3; i++)
                {
                    mSides[Key(mTriangles[t][i], mTriangles[t][(i + 1) % 3])].Remove(t);
                }
            }

            #endregion

            /// <summary>
            /// The finished mesh. Nodes that no triangle uses are left out.
            /// </summary>
            public CSMesh ToMesh()
            {
                var nodes = new List<MeshNode>();
                var map = new Dictionary<int, MeshNode>();
                MeshNode Get(int n)
                {
                    if (!map.TryGetValue(n, out var node))
                    {
                        node = new MeshNode(nodes.Count, mX[n], mY[n]);
                        nodes.Add(node);
                        map.Add(n, node);
                    }
                    return node;
                }

                var elements = mTriangles.Select((t, i) => new CSElement(mOwners[i].ID, Get(t[0]), Get(t[1]), Get(t[2]), mOwners[i].Material)).ToList();
                return new CSMesh(nodes, elements);
            }
        }
    }
}
