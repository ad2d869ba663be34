using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Windows.Shapes;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// The band the mouse drags over a view: a box from the point where it started to the
    /// cursor (a zoom or selection box), or a line through the points clicked so far to the
    /// cursor (a shape being drawn). It is drawn on a screen canvas over the viewport, in a colour
    /// that stands out from the view's background.
    /// </summary>
    public class RubberBanding : ModelVisual3D
    {
        #region Private Data

        private readonly Canvas mCanvas;
        private readonly Rectangle mBox;
        private readonly Polyline mLine;
        private Point mStart;
        private bool mIsBox;

        #endregion

        public RubberBanding(Canvas screenCanvas, Brush background)
        {
            mCanvas = screenCanvas;
            Brush band = IsLight(background) ? Brushes.Black : Brushes.White;
            mBox = new Rectangle { Stroke = band, StrokeThickness = 1, StrokeDashArray = new DoubleCollection { 4, 2 } };
            mLine = new Polyline { Stroke = band, StrokeThickness = 1 };
        }

        #region Accessors

        public bool IsActive { get; private set; }

        /// <summary>
        /// Where the band started, in screen units of the canvas.
        /// </summary>
        public Point StartPoint => mStart;

        #endregion

        #region Public Methods

        /// <summary>
        /// Starts a band at the point: a box, or a line that further points are added to.
        /// </summary>
        public void Start(Point point, bool box)
        {
            Stop();
            IsActive = true;
            mIsBox = box;
            mStart = point;
            if (box)
            {
                mCanvas.Children.Add(mBox);
            }
            else
            {
                mLine.Points.Add(point);
                mLine.Points.Add(point);
                mCanvas.Children.Add(mLine);
            }
            MoveTo(point);
        }

        /// <summary>
        /// Fixes the line's last point where it is and starts a new one there.
        /// </summary>
        public void AddPoint(Point point)
        {
            if (!IsActive || mIsBox) return;
            mLine.Points[mLine.Points.Count - 1] = point;
            mLine.Points.Add(point);
        }

        /// <summary>
        /// Takes the free end of the band to the cursor.
        /// </summary>
        public void MoveTo(Point point)
        {
            if (!IsActive) return;
            if (mIsBox)
            {
                Canvas.SetLeft(mBox, System.Math.Min(mStart.X, point.X));
                Canvas.SetTop(mBox, System.Math.Min(mStart.Y, point.Y));
                mBox.Width = System.Math.Abs(point.X - mStart.X);
                mBox.Height = System.Math.Abs(point.Y - mStart.Y);
            }
            else
            {
                mLine.Points[mLine.Points.Count - 1] = point;
            }
        }

        /// <summary>
        /// Takes the band off the screen.
        /// </summary>
        public void Stop()
        {
            IsActive = false;
            mCanvas.Children.Remove(mBox);
            mCanvas.Children.Remove(mLine);
            mLine.Points.Clear();
        }

        #endregion

        #region Private Methods

        private static bool IsLight(Brush background)
        {
            if (!(background is SolidColorBrush solid)) return true;
            Color c = solid.Color;
            return 0.299 * c.R + 0.587 * c.G + 0.114 * c.B > 127;
        }

        #endregion
    }
}
