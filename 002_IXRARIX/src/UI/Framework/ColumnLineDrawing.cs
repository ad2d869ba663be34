using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Data.UI;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Graphics.Objects;

namespace IXRARIX.UI.Framework
{
    /// <summary>
    /// Draws column lines and dimensions into a visual's models, in the model's XY plane: each
    /// column line as a thin bar with its label in a bubble past its end, the distances between
    /// neighbouring column lines, and dimension lines with their length. Sizes given in pixels
    /// are scaled by the pixel size; the font size is in model units.
    /// </summary>
    public static class ColumnLineDrawing
    {
        /// <summary>
        /// The bubble's diameter in font sizes.
        /// </summary>
        private const double BUBBLE = 2.0;

        public static void DrawColumnLines(ColumnLines lines, Model3DGroup target, double columnSize, Color columnColor, BaseVisual3D visual,
                                           double fontSize, double pixelSize, Color selectedColor, Color highlightColor, ColumnLineXY highlight)
        {
            foreach (ColumnLineXY line in lines.GridLines)
            {
                Color color = line == highlight ? highlightColor
                            : line == lines.SelectedGridLine ? selectedColor
                            : columnColor;
                Point start = new Point(line.StartPos.X, line.StartPos.Y);
                Point end = new Point(line.EndPos.X, line.EndPos.Y);
                target.Children.Add(Bar(start, end, columnSize * pixelSize, color));
                Vector along = end - start;
                if (along.Length <= 0) continue;
                along.Normalize();
                Point center = end + along * fontSize * BUBBLE / 2;
                target.Children.Add(Label(center, line.Label, fontSize * BUBBLE, color, true));
            }
        }

        /// <summary>
        /// The distance between each pair of neighbouring parallel column lines, drawn past the
        /// start of the lines.
        /// </summary>
        public static void DrawColumnLineDimensions(ColumnLines lines, Model3DGroup target, double columnSize, Color columnColor, BaseVisual3D visual,
                                                    double fontSize, double pixelSize, ETUnit unit)
        {
            DimensionLine.ClearCurrentLines();
            foreach (var group in lines.GridLines.GroupBy(l => l.Direction))
            {
                var sorted = group.OrderBy(l => l.Offset).ToList();
                for (int i = 1; i < sorted.Count; i++)
                {
                    ColumnLineXY a = sorted[i - 1], b = sorted[i];
                    // Lines along X are spaced in Y and measured at their start, and the other way.
                    IPoint3D s = a.StartPos;
                    var start = group.Key == ColumnLineXY.ETGridLineXYDir.X
                        ? new Core.Geometry.Point3D(s.X, a.Offset, 0) : new Core.Geometry.Point3D(a.Offset, s.Y, 0);
                    var finish = group.Key == ColumnLineXY.ETGridLineXYDir.X
                        ? new Core.Geometry.Point3D(s.X, b.Offset, 0) : new Core.Geometry.Point3D(b.Offset, s.Y, 0);
                    var away = group.Key == ColumnLineXY.ETGridLineXYDir.X
                        ? new Core.Geometry.Vector3D(-fontSize * BUBBLE, 0, 0) : new Core.Geometry.Vector3D(0, -fontSize * BUBBLE, 0);
                    DrawDimensionLine(new DimensionLine(start, finish, away), target, columnSize * pixelSize, columnColor, visual, 0, unit);
                }
            }
        }

        /// <summary>
        /// A dimension line set off from its points by its direction (and by extra times that
        /// again, to clear another), with ties back to the points and its length in the middle.
        /// </summary>
        public static void DrawDimensionLine(DimensionLine line, Model3DGroup target, double size, Color color, BaseVisual3D visual, double extra, ETUnit unit)
        {
            Vector offset = new Vector(line.Direction.X, line.Direction.Y) * (1 + extra);
            Point s = new Point(line.Start.X, line.Start.Y);
            Point e = new Point(line.End.X, line.End.Y);
            double length = (e - s).Length;
            if (length <= 0) return;
            double thickness = Math.Max(size, length * 1e-3);
            target.Children.Add(Bar(s + offset, e + offset, thickness, color));
            target.Children.Add(Bar(s, s + offset * 1.2, thickness, color));
            target.Children.Add(Bar(e, e + offset * 1.2, thickness, color));
            string text = Unit.ShowWithUnit(length, unit);
            double height = Math.Max(offset.Length * 0.6, thickness * 6);
            Point middle = new Point((s.X + e.X) / 2, (s.Y + e.Y) / 2) + offset * 1.5;
            target.Children.Add(Label(middle, text, height, color, false));
        }

        /// <summary>
        /// Whether a point is on a column line or its bubble, within a font size.
        /// </summary>
        public static bool Hits(ColumnLineXY line, Point3D pt, double fontSize)
        {
            Point p = new Point(pt.X, pt.Y);
            Point a = new Point(line.StartPos.X, line.StartPos.Y);
            Point b = new Point(line.EndPos.X, line.EndPos.Y);
            Vector ab = b - a;
            if (ab.Length <= 0) return (p - a).Length <= fontSize;
            double t = Math.Max(0, Math.Min(1, Vector.Multiply(p - a, ab) / ab.LengthSquared));
            if ((p - (a + ab * t)).Length <= fontSize) return true;
            ab.Normalize();
            Point bubble = b + ab * fontSize * BUBBLE / 2;
            return (p - bubble).Length <= fontSize * BUBBLE / 2;
        }

        private static GeometryModel3D Bar(Point a, Point b, double width, Color color)
        {
            Vector along = b - a;
            var mesh = new MeshGeometry3D();
            if (along.Length > 0)
            {
                Vector side = new Vector(-along.Y, along.X);
                side.Normalize();
                side *= width / 2;
                foreach (Point p in new[] { a - side, b - side, b + side, a + side })
                {
                    mesh.Positions.Add(new Point3D(p.X, p.Y, 0));
                }
                foreach (int k in new[] { 0, 1, 2, 0, 2, 3 })
                {
                    mesh.TriangleIndices.Add(k);
                }
            }
            var material = new DiffuseMaterial(new SolidColorBrush(color));
            return new GeometryModel3D(mesh, material) { BackMaterial = material };
        }

        /// <summary>
        /// A square of the given size centred on the point, showing the text (in a circle for a
        /// column line's bubble).
        /// </summary>
        private static GeometryModel3D Label(Point center, string text, double size, Color color, bool bubble)
        {
            var block = new TextBlock
            {
                Text = text ?? "",
                Foreground = new SolidColorBrush(color),
                HorizontalAlignment = HorizontalAlignment.Center,
                VerticalAlignment = VerticalAlignment.Center
            };
            var holder = new Border
            {
                Width = 40,
                Height = 40,
                CornerRadius = new CornerRadius(bubble ? 20 : 0),
                BorderBrush = bubble ? new SolidColorBrush(color) : null,
                BorderThickness = new Thickness(bubble ? 2 : 0),
                Background = Brushes.Transparent,
                Child = new Viewbox { Child = block, Margin = new Thickness(6) }
            };
            double h = size / 2;
            var mesh = ViewCube.Quad(new Point3D(center.X - h, center.Y - h, 0), new Vector3D(size, 0, 0), new Vector3D(0, size, 0));
            var material = new DiffuseMaterial(new VisualBrush(holder));
            return new GeometryModel3D(mesh, material);
        }
    }
}
