/*
 * Holds three 2D vertices in p and computes the triangle's area, its centroid, the integral of a
 * linear function over it, and whether a point lies inside it. Integrate builds a plane through
 * the vertices, lifted to the given heights. It evaluates that plane at the centroid and scales by
 * Area. PointInTriangle solves for barycentric coordinates using dot products of edge vectors.
 */
using System;
using IXRARIX.Core.Utility;

namespace IXRARIX.Core.Geometry
{
    public class Triangle2D
    {
        /// <summary>
        /// Area loops over p.Length, while the other methods index only entries 0 to 2.
        /// </summary>
        public Point2D[] p = new Point2D[3];

        /// <summary>
        /// Calcula el área del triangulo
        /// </summary>
        /// <returns>área del triangulo (valor absoluto)</returns>
        public double Area()
        {
            double sum = 0;
            int prev;
            int next;

            // Shoelace formula with 1-based indices; j starts at p.Length so the first vertex's
            // predecessor is the last, and next wraps back to 1.
            for (int i = 1, j = p.Length; i <= p.Length; j = i++)
            {
                prev = (j == 0) ? p.Length : j;
                next = (i == p.Length) ? 1 : i + 1;

                // For (0,0),(2,0),(0,2) the terms are 0, 2*(2-0)=4 and 0, so the sum is 4 and the
                // area after halving is 2.
                sum += p[i - 1].X * (p[next - 1].Y - p[prev - 1].Y);
            }

            sum *= 0.5;

            // The signed sum is negative for clockwise vertices; the absolute value makes the
            // result independent of vertex order.
            return Math.Abs(sum);
        }

        /// <summary>
        /// Calcula el centroide asumiendo que el triangulo esta definido en 2D, solo se consideran los puntos X, Y, en este punto si se quiere obtener en 3D son sumatorias trivales de los puntos
        /// </summary>
        /// <returns>Punto (X,Y) que es el centro geometrico (centroide) del triangulo</returns>
        public Point2D centroid()
        {
            double sumArea = 0, sumAx = 0, sumAy = 0, CentroidX = 0, CentroidY = 0;
            int index = 0, next;          

            for (int i = 0; i < 3; i++)
            {
                index = i;
                next = i + 1;

                if (next == 3)    // zero index - 
                    next = 0;

                double x1 = p[index].X;
                double x2 = p[next].X;

                double y1 = p[index].Y;
                double y2 = p[next].Y;

                double areaElement;

                // Signed area terms; the sign cancels in the division below. For
                // (0,0),(3,0),(0,3), sumArea=4.5 and sumAx=13.5, giving X=1.
                areaElement = 0.5 * (x1 * y2 - x2 * y1);
                sumArea += areaElement;

                sumAx += areaElement * (x1 + x2);

                sumAy += areaElement * (y1 + y2);
            }


            // Collinear vertices give zero area, and the centroid is then left at (0,0).
            if (!DoubleUtility.IsZero(sumArea))
            {
                CentroidX = sumAx / (3.0 * sumArea);
                CentroidY = sumAy / (3.0 * sumArea);
            }
            return new Point2D(CentroidX, CentroidY);

        }

        public double Integrate(double[] function)
        {
            // Expects one value per vertex, in the same order as p; any other length returns 0.
            if (function.Length != 3)
                return 0.0;

            Point3D[] arrPts = new Point3D[3];

            Plane3D plane3d;

            for (int i = 0; i < 3; i++)
            {
                arrPts[i] = new Point3D(p[i].X, p[i].Y, function[i]);
            }

            plane3d = new Plane3D(arrPts[0], arrPts[1], arrPts[2]);
            Point2D offSetPoint = centroid();
            // Solves the plane equation for z at the centroid. For a linear function this equals
            // the mean of the vertex values, so z times the area is the integral.
            double z = -(plane3d.Normal.X * offSetPoint.X + plane3d.Normal.Y * offSetPoint.Y - plane3d.D) / plane3d.Normal.Z;
            if (DoubleUtility.IsZero(plane3d.Normal.Z))
            {
                return 0.0;
            }

            return z * Area();
        }

        public bool PointInTriangle(Point2D pt)
        {
            // Reversing all three vectors together leaves every dot product unchanged, so u and v
            // do not depend on edge direction.
            Vector2D v0 = new Vector2D(p[2], p[0]),
            v1 = new Vector2D(p[1], p[0]),
            v2 = new Vector2D(pt, p[0]);


            double dot00 = v0.Dot(v0);
            double dot01 = v0.Dot(v1);
            double dot02 = v0.Dot(v2);
            double dot11 = v1.Dot(v1);
            double dot12 = v1.Dot(v2);


            // Zero when the edges are parallel, as in a degenerate triangle.
            double denom = dot00 * dot11 - dot01 * dot01;
            if (DoubleUtility.IsZero(denom))
                return false;

            double invDenom = 1 / denom;
            // The checks that follow use strict inequalities, so points on an edge or vertex count
            // as outside.
            double u = (dot11 * dot02 - dot01 * dot12) * invDenom;
            double v = (dot00 * dot12 - dot01 * dot02) * invDenom;

            // Check if point is in triangle
            return (u > 0) && (v > 0) && (u + v < 1);
        }
    }
}
