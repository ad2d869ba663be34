using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using IXRARIX.Core.Utility;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// A canvas over a 3D viewport on which the labels of the visuals are drawn: each label is a
    /// text block placed where its model point falls on the screen, one line under another.
    /// </summary>
    public class TextCanvas : Canvas
    {
        #region Private Data

        private Viewport3DVisual mViewport;
        private FontFamily mFontFamily = new FontFamily("Segoe UI");
        private double mFontSize = 12;
        private FontWeight mFontWeight = FontWeights.Normal;
        private FontStyle mFontStyle = FontStyles.Normal;

        #endregion

        #region Public Methods

        /// <summary>
        /// The viewport whose camera places the labels; set once.
        /// </summary>
        public void SetViewport(Viewport3DVisual viewport)
        {
            mViewport = viewport;
        }

        public void SetFont(IXRARIXFont font)
        {
            if (font == null) return;
            mFontFamily = new FontFamily(font.Name);
            mFontSize = font.Size;
            mFontWeight = font.Bold ? FontWeights.Bold : FontWeights.Normal;
            mFontStyle = font.Italic ? FontStyles.Italic : FontStyles.Normal;
        }

        /// <summary>
        /// The size of the text in this canvas' font, in screen units.
        /// </summary>
        public Size MeasureText(string text)
        {
            var formatted = new FormattedText(text ?? "", CultureInfo.CurrentCulture, FlowDirection.LeftToRight,
                new Typeface(mFontFamily, mFontStyle, mFontWeight, FontStretches.Normal), mFontSize, Brushes.Black, 1.0);
            return new Size(formatted.WidthIncludingTrailingWhitespace, formatted.Height);
        }

        public void ClearAllText()
        {
            Children.Clear();
        }

        /// <summary>
        /// Draws every line of every label at the screen point of its model point. A label whose
        /// point is not on the screen is left out.
        /// </summary>
        public void UpdateText(IEnumerable<GraphicText> texts)
        {
            foreach (var text in texts)
            {
                if (text?.Paragraph == null) continue;
                Point? anchor = ToScreen(text.Location3D);
                if (!anchor.HasValue) continue;
                double y = anchor.Value.Y;
                foreach (string line in text.Paragraph.Where(l => !string.IsNullOrEmpty(l)))
                {
                    var block = new TextBlock
                    {
                        Text = line,
                        FontFamily = mFontFamily,
                        FontSize = mFontSize,
                        FontWeight = mFontWeight,
                        FontStyle = mFontStyle
                    };
                    SetLeft(block, anchor.Value.X);
                    SetTop(block, y);
                    Children.Add(block);
                    y += MeasureText(line).Height;
                }
            }
        }

        /// <summary>
        /// Where a model point falls on this canvas, or null with no viewport or camera yet.
        /// </summary>
        public Point? ToScreen(Point3D point)
        {
            if (mViewport == null) return null;
            // The world transform is that of a top visual of the viewport that has no transform
            // of its own (the layers, grids and adorners have none).
            Visual3D world = mViewport.Children.FirstOrDefault(v => v.Transform == null || v.Transform.Value.IsIdentity);
            GeneralTransform3DTo2D transform = world?.TransformToAncestor(mViewport);
            if (transform == null) return null;
            Point result;
            if (!transform.TryTransform(point, out result)) return null;
            return result;
        }

        /// <summary>
        /// The model point on the section plane (Z 0) that shows at a point of this canvas, or
        /// null with no viewport or camera yet, or a camera looking along the plane.
        /// </summary>
        public Point3D? ToModel(Point point)
        {
            if (!(mViewport?.Camera is ProjectionCamera camera)) return null;
            Rect view = mViewport.Viewport;
            if (view.Width <= 0 || view.Height <= 0) return null;
            Vector3D look = camera.LookDirection;
            look.Normalize();
            Vector3D right = Vector3D.CrossProduct(look, camera.UpDirection);
            right.Normalize();
            Vector3D up = Vector3D.CrossProduct(right, look);
            // Both offsets are in widths of the view, as the camera's width or field of view
            // spans the view's width.
            double sx = (point.X - view.Width / 2) / view.Width;
            double sy = (view.Height / 2 - point.Y) / view.Width;
            Point3D origin;
            Vector3D ray;
            if (camera is OrthographicCamera ortho)
            {
                origin = camera.Position + right * (sx * ortho.Width) + up * (sy * ortho.Width);
                ray = look;
            }
            else if (camera is PerspectiveCamera perspective)
            {
                double width = 2 * System.Math.Tan(perspective.FieldOfView * System.Math.PI / 360);
                origin = camera.Position;
                ray = look + right * (sx * width) + up * (sy * width);
            }
            else
            {
                return null;
            }
            if (System.Math.Abs(ray.Z) < 1e-12) return null;
            return origin + ray * (-origin.Z / ray.Z);
        }

        #endregion
    }
}
