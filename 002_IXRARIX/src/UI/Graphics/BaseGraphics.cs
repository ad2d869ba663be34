using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Media3D;
using IXRARIX.Data.Preferences;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// The base of a graphics view: a control holding a 3D viewport and the text canvas over it.
    /// It knows the size of a screen pixel in model units, which the visuals drawn in pixels
    /// scale by, and tells the visuals when the drawing preferences change.
    /// </summary>
    public class BaseGraphics : UserControl
    {
        #region Static Fields

        private static double sPixelSize;

        /// <summary>
        /// Raised when a drawing preference (colour, size, font) changes, for the visuals to
        /// rebuild their shared geometry and brushes.
        /// </summary>
        public static event EventHandler PreferencesChangedEvent;

        #endregion

        #region Accessors

        /// <summary>
        /// Model units per screen pixel of the last view that measured it.
        /// </summary>
        public static double PixelSize => sPixelSize;

        /// <summary>
        /// Model units per screen pixel of this view; setting it is what PixelSize reports.
        /// </summary>
        protected double mPixelSize
        {
            get => sPixelSize;
            set => sPixelSize = value;
        }

        public virtual Ab3d.DirectX.Controls.DXViewportView DXViewportView => null;

        public virtual TextCanvas TextDrawingCanvas => null;

        #endregion

        #region Public Methods

        /// <summary>
        /// The size of a text in model units.
        /// </summary>
        public virtual Size MeasureGraphicText(string theText)
        {
            var canvas = TextDrawingCanvas;
            if (canvas == null) return Size.Empty;
            Size s = canvas.MeasureText(theText);
            return new Size(s.Width * mPixelSize, s.Height * mPixelSize);
        }

        /// <summary>
        /// Where a model point falls on the text canvas; the origin when it can't be placed.
        /// </summary>
        public Point GetTextCanvasPoint(Point3D pt)
        {
            return TextDrawingCanvas?.ToScreen(pt) ?? new Point();
        }

        #endregion

        #region Protected Methods

        protected void InitializeTextCanvas(TextCanvas canvas, FontPreference font)
        {
            canvas?.SetFont(font?.FontValue);
        }

        protected void OnPreferencesChanged(object sender)
        {
            PreferencesChangedEvent?.Invoke(sender, EventArgs.Empty);
        }

        #endregion
    }
}
