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

        #endregion
    }
}
