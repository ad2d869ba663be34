using System;

using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    /// <summary>
    /// The four vertices are expected to be stored in order around the outline.
    /// </summary>
    public class Quad2D
    {
        public Point2D[] p = new Point2D[4]; // array of points
        public int VertexCount=4; // points counter
        public double SubgradeModulus=0.0; // lb/in^3

        /// <summary>
        /// This computes the area of the 4 sided polygon
        /// </summary>
        /// <returns></returns>
        public double Area()
        {
            // compute area of polygon by the shoelace formula
            double area = 0.0;
            // This always uses four vertices, whatever VertexCount holds. For the unit square
            // (0,0),(1,0),(1,1),(0,1) the terms are 0, 1, 1 and 0, giving an area of 1.
            for (int i = 1; i <= 4; ++i)
            {
                int next = i % 4 + 1;
                // This index is the previous vertex: for i=1, next is 2 and prev is 4.
                int prev = (i + 2) % 4 + 1;
                area += p[i - 1].X * (p[next - 1].Y - p[prev - 1].Y);
            }
            // The result is positive for counter-clockwise order and negative for clockwise order.
            area /= 2.0;

            return area;
        }

        /// <summary>
        /// This returns the center of the polygon
        /// </summary>
        /// <returns></returns>
        public Point2D center()
        {
            // This is the mean of the vertices, which equals the area centroid only for
            // parallelograms.
            double x=0.0;
            double y=0.0;
            for (int i = 0; i < VertexCount; ++i)
            {
                x += p[i].X;
                y += p[i].Y;
            }
            // With no vertices, the origin is returned rather than dividing by zero.
            if (VertexCount > 0)
            {
                x /= VertexCount;
                y /= VertexCount;
            }
            return new Point2D (x, y);
        }

        /// <summary>
        /// This determines if a point matches one of the polygon's vertices
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public bool Contains(Point2D pt)
        {
            int i;
            // The first vertex within tolerance wins, so duplicate vertices report the lower
            // index.
            for (i = 0; i < VertexCount; ++i)
            {
                if (DoubleUtility.Equals(p[i].X, pt.X))
                {
                    if (DoubleUtility.Equals(p[i].Y, pt.Y))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// This returns the index of the vertex matching the point, or -1
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public int ContainsIndex(Point2D pt)
        {
            int i;

            for (i = 0; i < VertexCount; ++i)
            {
                if (DoubleUtility.Equals(p[i].X, pt.X))
                {
                    if(DoubleUtility.Equals(p[i].Y, pt.Y))
                        return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// This determine if the provided point is contained
        /// or is on the polygon
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public bool PointIsInsideOrOnBoundary(Point2D pt)
        {
            bool c=false;
            int i, j;
            double yPos;
            double xPos;

            xPos = pt.X;
            yPos = pt.Y;
            // j is the vertex after i, and it wraps from 3 back to 0 to close the outline.
            for (i = 0, j = 1; i < 4; ++i, j = (j + 1) % 4)
            {
                Point2D p1 = p[i];
                Point2D p2 = p[j];
                // A zero-length edge can neither bound nor cross anything, so it is skipped.
                if (p1.Equals(p2))
                    continue;

                Line2D edge = new Line2D(p1, p2);
                // Boundary hits are caught before the ray test, which alone would treat edge
                // points inconsistently.
                if (edge.is_on_segment(pt, DoubleUtility.Tolerance))
                    return true;

                if (DoubleUtility.IsZero(p1.distance_to(pt)))
                    return true;

                // The edge must straddle the horizontal line through the point. This also ensures
                // the divisor below is never zero.
                if ((p[i].Y >= yPos) != (p[j].Y >= yPos))
                {
                    if (p[i].X + (yPos - p[i].Y) / (p[j].Y - p[i].Y) * (p[j].X - p[i].X) < xPos)
                    {
                        // Each edge crossed to the left of the point flips the state, so an odd
                        // count means the point is inside.
                        c = !c;
                    }
                }
            }
            return c;
        }
    }
}
