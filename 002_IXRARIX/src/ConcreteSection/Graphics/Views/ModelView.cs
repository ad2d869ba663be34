using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media.Media3D;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Dialogs;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model;
using IXRARIX.Data.UI;
using static IXRARIX.ConcreteSection.Management.CS;
using CorePoint3D = IXRARIX.Core.Geometry.Point3D;

namespace IXRARIX.ConcreteSection.Graphics.Views
{
    /// <summary>
    /// The Model View tab: the viewport where the section is drawn. What a left click does
    /// follows the draw mode of the model filter: an arbitrary area takes a click per vertex and
    /// ends with a double click; a rectangle takes two corners; a circle and a regular polygon
    /// take the centre and a point on the outline; reinforcement is placed where clicked; with
    /// nothing to draw, a drag selects. After Add Column Line the next click puts a column line
    /// through the point. A click within a few pixels of an area's snap point takes the snap point.
    /// </summary>
    public class ModelView : GraphicView
    {
        #region Private Data

        /// <summary>
        /// The sides of a regular polygon drawn with the mouse; the area inspector changes them.
        /// </summary>
        private const int POLYGON_SIDES = 6;

        /// <summary>
        /// How near, in pixels, the cursor must be to a snap point or a column line.
        /// </summary>
        private const double NEAR_PIXELS = 6;

        private readonly List<Point3D> mPoints = new List<Point3D>();
        private bool? mColumnLineInY;

        #endregion

        #region Accessors

        /// <summary>
        /// The column line under the cursor, or null.
        /// </summary>
        public ColumnLineXY ColumnLineHit { get; private set; }

        #endregion

        #region Public Methods

        public override void OnChange(Change change)
        {
            if (change.Type == ChangeType.Project)
            {
                Escape();
            }
        }

        /// <summary>
        /// The next click puts a column line through the point: one running in Y (vertical on the
        /// plan) or in X.
        /// </summary>
        public void AddColumnLine(bool vertical)
        {
            Escape();
            mColumnLineInY = vertical;
        }

        public override void Escape()
        {
            mPoints.Clear();
            mColumnLineInY = null;
            base.Escape();
        }

        #endregion

        #region Mouse

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            if (Graphics != null && Controller.IsProjectOpen && Click(ScreenPoint(e), e.ClickCount == 2))
            {
                e.Handled = true;
            }
            base.OnMouseLeftButtonDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (Graphics != null && Controller.IsProjectOpen)
            {
                Point3D? at = Graphics.TextDrawingCanvas.ToModel(ScreenPoint(e));
                ColumnLineHit = at.HasValue ? (Controller.Project.ColumnLines.Visual as ColumnLineVisual)?.HitTest(at.Value) : null;
            }
        }

        /// <summary>
        /// Does what a click at the screen point does in the present mode; false when the click
        /// is left to the selection box.
        /// </summary>
        private bool Click(Point screen, bool doubleClick)
        {
            Point3D? at = ModelPoint(screen);
            if (!at.HasValue) return false;
            if (mColumnLineInY.HasValue)
            {
                AddColumnLineAt(at.Value, mColumnLineInY.Value);
                Escape();
                return true;
            }
            if (doubleClick && ColumnLineHit != null && ModelFilter.Filter.DrawMode == DrawMode.DRAW_NOTHING)
            {
                EditColumnLine(ColumnLineHit);
                return true;
            }
            var band = Graphics.RubberBanding;
            switch (ModelFilter.Filter.DrawMode)
            {
                case DrawMode.DRAW_AREAS:
                    if (doubleClick)
                    {
                        // The double click's first press has already added its vertex.
                        if (mPoints.Count >= 3) Controller.AddArea(mPoints.Select(ToCore).ToList());
                        Escape();
                        return true;
                    }
                    mPoints.Add(at.Value);
                    if (mPoints.Count == 1) band.Start(screen, false);
                    else band.AddPoint(screen);
                    return true;

                case DrawMode.DRAW_RECTANGLE_BOUNDARY:
                case DrawMode.DRAW_CIRCLE_BOUNDARY:
                case DrawMode.DRAW_POLYGON_BOUNDARY:
                    if (mPoints.Count == 0)
                    {
                        mPoints.Add(at.Value);
                        band.Start(screen, ModelFilter.Filter.DrawMode == DrawMode.DRAW_RECTANGLE_BOUNDARY);
                        return true;
                    }
                    AddShape(mPoints[0], at.Value);
                    Escape();
                    return true;

                case DrawMode.PLACE_REINFORCEMENT:
                    Controller.AddReinforcement(ToCore(at.Value));
                    return true;

                default:
                    return false;
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// A rectangle from corner to corner, or a circle or regular polygon from the centre
        /// through the second point.
        /// </summary>
        private static void AddShape(Point3D first, Point3D second)
        {
            Vector3D d = second - first;
            switch (ModelFilter.Filter.DrawMode)
            {
                case DrawMode.DRAW_RECTANGLE_BOUNDARY:
                    if (Math.Abs(d.X) > 0 && Math.Abs(d.Y) > 0)
                    {
                        Controller.AddRectangleBoundary(ToCore(first + d / 2), Math.Abs(d.X), Math.Abs(d.Y));
                    }
                    break;
                case DrawMode.DRAW_CIRCLE_BOUNDARY:
                    if (d.Length > 0) Controller.AddCircleBoundary(ToCore(first), d.Length);
                    break;
                case DrawMode.DRAW_POLYGON_BOUNDARY:
                    if (d.Length > 0) Controller.AddEqualSidePolygon(ToCore(first), d.Length, POLYGON_SIDES, Math.Atan2(d.Y, d.X));
                    break;
            }
        }

        /// <summary>
        /// A double click on a column line edits it in its dialog.
        /// </summary>
        private void EditColumnLine(ColumnLineXY line)
        {
            var dialog = new EditColumnlineDialog(Window.GetWindow(this), line);
            if (dialog.ShowDialog() == true)
            {
                Controller.ModifyColumnLine(line, dialog.Data);
            }
        }

        private static void AddColumnLineAt(Point3D at, bool inY)
        {
            // The project places the line by its X (a line in Y) or Y and spans it over the model.
            var direction = inY ? ColumnLineXY.ETGridLineXYDir.Y : ColumnLineXY.ETGridLineXYDir.X;
            string label = Controller.Project.ColumnLines.NextLabel(direction);
            var place = inY ? new CorePoint3D(at.X, 0, 0) : new CorePoint3D(0, at.Y, 0);
            Controller.AddColumnLine(new ColumnLineXY(direction, label, place, new CorePoint3D(place), true));
        }

        /// <summary>
        /// The model point under the screen point, taken to an area's snap point when one is near.
        /// </summary>
        private Point3D? ModelPoint(Point screen)
        {
            var canvas = Graphics.TextDrawingCanvas;
            foreach (var area in Controller.Project.Areas)
            {
                if (!(area.Visual is AreaVisual visual)) continue;
                foreach (Point3D snap in visual.SnapPoints)
                {
                    Point? s = canvas.ToScreen(snap);
                    if (s.HasValue && (s.Value - screen).Length <= NEAR_PIXELS) return snap;
                }
            }
            return canvas.ToModel(screen);
        }

        private static IPoint3D ToCore(Point3D p)
        {
            return new CorePoint3D(p.X, p.Y, 0);
        }

        #endregion
    }
}
