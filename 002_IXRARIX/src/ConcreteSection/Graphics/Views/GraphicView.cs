using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using System.Windows.Media.Media3D;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.Core.Units;
using IXRARIX.Data;
using IXRARIX.UI.Graphics;
using static IXRARIX.ConcreteSection.Management.CS;

namespace IXRARIX.ConcreteSection.Graphics.Views
{
    /// <summary>
    /// A tab that shows the 3D viewport with the mouse work the model and result views share: a
    /// left drag draws a box that selects what is inside it (a click selects what is under the
    /// cursor), a zoom box zooms to the box dragged, and the context menu makes sticky notes.
    /// </summary>
    public abstract class GraphicView : BaseView
    {
        #region Private Data

        /// <summary>
        /// A drag shorter than this many pixels is a click.
        /// </summary>
        protected const double CLICK_PIXELS = 3;

        private bool mZoomBoxNext;
        private bool mBoxing;

        /// <summary>
        /// The note a left press fell on; the drag moves it instead of drawing a box.
        /// </summary>
        private StickeyNote mNote;

        #endregion

        #region Accessors

        protected GraphicsViewport Graphics => Viewport as GraphicsViewport;

        public override IEnumerable<FrameworkElement> GetContextMenu
        {
            get
            {
                var graphics = Graphics;
                if (graphics == null) return null;
                return new FrameworkElement[]
                {
                    MenuItem("New Note", graphics.PopupNewAbsolute2DStickey),
                    MenuItem("New Note in the Model", graphics.PopupNewAbsolute3DStickey),
                    MenuItem("New Note on the Selection", graphics.PopupNewConnected2DStickey),
                    MenuItem("New Note on the Selection in the Model", graphics.PopupNewConnected3DStickey)
                };
            }
        }

        #endregion

        #region Public Methods

        public override void ZoomToObject(BaseData dataItem)
        {
            if (dataItem?.Visual is BaseVisual3D visual)
            {
                Graphics?.ZoomToVisual(visual);
            }
        }

        /// <summary>
        /// The next left drag draws a zoom box instead of a selection box.
        /// </summary>
        public override void StartZoomBox()
        {
            mZoomBoxNext = true;
        }

        public override void Escape()
        {
            mZoomBoxNext = false;
            mBoxing = false;
            Graphics?.RubberBanding.Stop();
            if (IsMouseCaptured) ReleaseMouseCapture();
        }

        #endregion

        #region Mouse

        /// <summary>
        /// Where the mouse is on the viewport's canvases.
        /// </summary>
        protected Point ScreenPoint(MouseEventArgs e)
        {
            return e.GetPosition(Graphics.TextDrawingCanvas);
        }

        /// <summary>
        /// A left press starts a box, or a line when it falls on a note; a view that draws takes
        /// the press first.
        /// </summary>
        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            if (e.Handled || Graphics == null) return;
            mNote = Graphics.NoteHit(ScreenPoint(e));
            Graphics.RubberBanding.Start(ScreenPoint(e), mNote == null);
            mBoxing = true;
            CaptureMouse();
            e.Handled = true;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (Graphics == null) return;
            Point screen = ScreenPoint(e);
            if (Graphics.RubberBanding.IsActive)
            {
                Graphics.RubberBanding.MoveTo(screen);
            }
            if (Controller.IsProjectOpen)
            {
                // The status bar shows the model point under the cursor.
                Point3D? at = Graphics.TextDrawingCanvas.ToModel(screen);
                UICommands.MouseLocationChanged.Execute(at.HasValue ? "X = " + Unit.ShowWithUnit(at.Value.X, ETUnit.LENGTH_SMALL_UNIT) + ", Y = " + Unit.ShowWithUnit(at.Value.Y, ETUnit.LENGTH_SMALL_UNIT) : null, this);
            }
        }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            var band = Graphics?.RubberBanding;
            // A band a drawing view started (a rectangle being drawn) is left to it.
            if (band == null || !mBoxing) return;
            mBoxing = false;
            Point start = band.StartPoint, end = ScreenPoint(e);
            band.Stop();
            if (IsMouseCaptured) ReleaseMouseCapture();
            bool click = System.Math.Abs(end.X - start.X) < CLICK_PIXELS && System.Math.Abs(end.Y - start.Y) < CLICK_PIXELS;
            if (mNote != null)
            {
                // A note dragged has its corner where the mouse lets go.
                var moved = new StickeyNote(mNote);
                if (!click && NotesCanvas.SetNoteLocation(moved, end)) Controller.ModifyNote(mNote, moved);
                mNote = null;
            }
            else if (mZoomBoxNext)
            {
                mZoomBoxNext = false;
                if (!click) Graphics.ZoomToBox(start, end, Graphics.ActualWidth, Graphics.ActualHeight);
            }
            else if (click)
            {
                Graphics.SelectWhatsInsideBox(new Point(start.X - CLICK_PIXELS, start.Y - CLICK_PIXELS), new Point(start.X + CLICK_PIXELS, start.Y + CLICK_PIXELS));
            }
            else
            {
                Graphics.SelectWhatsInsideBox(start, end);
            }
            e.Handled = true;
        }

        #endregion

        #region Private Methods

        private static MenuItem MenuItem(string header, RoutedEventHandler click)
        {
            var item = new MenuItem { Header = header };
            item.Click += click;
            return item;
        }

        #endregion
    }
}
