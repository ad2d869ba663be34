/*
 * Gathers the corner points of every outline polygon of a shape and reduces them to the low and
 * high corners of their bounding box, taking only X and Y.
 */
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Bounding box of a shape's outlines.
    /// </summary>
    public static class ShapeGeometryExtensions
    {
        /// <summary>
        /// The corners of every outline of the shape.
        /// </summary>
        public static IEnumerable<IPoint3D> AllBoundaryPoints(this IShapeGeometry shape)
        {
            return Enumerable.Range(0, shape.Outlines).SelectMany(i => shape.OutlinePolygon(i).CornerPoints);
        }

        public static Point3D MaxBoundary(this IShapeGeometry shape)
        {
            // The list lets both Max calls share one walk over the outlines. A shape with no
            // corners makes Max throw InvalidOperationException.
            var corners = shape.AllBoundaryPoints().ToList();
            return new Point3D(corners.Max(p => p.X), corners.Max(p => p.Y));
        }

        public static Point3D MinBoundary(this IShapeGeometry shape)
        {
            // The list lets both Min calls share one walk over the outlines. A shape with no
            // corners makes Min throw.
            var corners = shape.AllBoundaryPoints().ToList();
            return new Point3D(corners.Min(p => p.X), corners.Min(p => p.Y));
        }
    }
}
