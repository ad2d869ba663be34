/*
 * Draws a tip balloon around one child. Measuring adds fixed padding, with extra padding at the
 * top for the pointer. Arranging places the child inside that padding. Rendering fills and
 * outlines one closed shape over the render size. POINTER sets both the top padding and the
 * pointer's height, so the child always sits below the pointer.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// A tip balloon around its child (the fly-over text of the object under the mouse): a
    /// rounded box with a pointer at its top left corner, where the mouse is.
    /// </summary>
    public class BalloonDecorator : Decorator
    {
        private const double POINTER = 8;
        private const double RADIUS = 4;
        private static readonly Thickness sPadding = new Thickness(6, 4 + POINTER, 6, 4);

        public Brush Background { get; set; } = new SolidColorBrush(Color.FromRgb(0xFF, 0xFF, 0xE1));

        public Brush BorderBrush { get; set; } = Brushes.DimGray;

        protected override Size MeasureOverride(Size constraint)
        {
            // The child is measured with no limit, so the balloon takes the child's full size and
            // ignores the constraint. With no child the result is just the padding, 12 by 16.
            Size inner = new Size(double.PositiveInfinity, double.PositiveInfinity);
            Child?.Measure(inner);
            Size child = Child?.DesiredSize ?? new Size();
            return new Size(child.Width + sPadding.Left + sPadding.Right, child.Height + sPadding.Top + sPadding.Bottom);
        }

        protected override Size ArrangeOverride(Size arrangeSize)
        {
            // Clamping keeps the child's size non-negative when the balloon is arranged smaller
            // than its padding.
            Child?.Arrange(new Rect(sPadding.Left, sPadding.Top,
                NonNegative(arrangeSize.Width - sPadding.Left - sPadding.Right), NonNegative(arrangeSize.Height - sPadding.Top - sPadding.Bottom)));
            return arrangeSize;
        }

        protected override void OnRender(DrawingContext dc)
        {
            Size size = RenderSize;
            var box = new Rect(0, POINTER, size.Width, System.Math.Max(0, size.Height - POINTER));
            var geometry = new StreamGeometry();
            using (StreamGeometryContext ctx = geometry.Open())
            {
                // From the tip, the outline meets the box top at twice POINTER across and cuts
                // each corner straight by RADIUS.
                ctx.BeginFigure(new Point(0, 0), true, true);
                ctx.LineTo(new Point(POINTER * 2, POINTER), true, false);
                ctx.LineTo(new Point(box.Right - RADIUS, box.Top), true, false);
                ctx.LineTo(new Point(box.Right, box.Top + RADIUS), true, false);
                ctx.LineTo(new Point(box.Right, box.Bottom - RADIUS), true, false);
                ctx.LineTo(new Point(box.Right - RADIUS, box.Bottom), true, false);
                ctx.LineTo(new Point(box.Left + RADIUS, box.Bottom), true, false);
                ctx.LineTo(new Point(box.Left, box.Bottom - RADIUS), true, false);
            }
            geometry.Freeze();
            dc.DrawGeometry(Background, new Pen(BorderBrush, 1), geometry);
        }

        private static double NonNegative(double w)
        {
            return w < 0 ? 0 : w;
        }
    }
}
