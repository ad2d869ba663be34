using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Windows.Shapes;

using IXRARIX.ConcreteSection.Data;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Utilities;
using static IXRARIX.ConcreteSection.Data.StickeyNote;
using static IXRARIX.ConcreteSection.Management.CS;

namespace IXRARIX.ConcreteSection.Graphics
{
    /// <summary>
    /// The canvas over the view on which the sticky notes are drawn. A 2D note keeps its place
    /// on the screen (an attached one its offset in pixels from its object); a 3D note keeps its
    /// place in the model (an attached one its offset from its object) and moves with the view.
    /// An attached note is joined to its object by a line.
    /// </summary>
    public class NotesCanvas : TextCanvas
    {
        #region Private Data

        private static NotesCanvas sCanvas;
        private readonly List<(Rect Box, StickeyNote Note)> mDrawn = new List<(Rect Box, StickeyNote Note)>();

        #endregion

        #region Accessors

        /// <summary>
        /// The viewport whose camera places the notes; set once. New notes are placed through the
        /// canvas of the last viewport set.
        /// </summary>
        public Viewport3DVisual Viewport
        {
            set
            {
                SetViewport(value);
                sCanvas = this;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Gives a new note its location from the point where it was made on the screen: the
        /// point itself for a 2D note, the model point under it for a 3D one, and either taken
        /// from its object's place for an attached note. False when the point can't be placed.
        /// </summary>
        public static bool SetNoteLocation(StickeyNote note, Point point)
        {
            if (sCanvas == null) return false;
            bool is2D = note.Type == NoteType.Absolute2D || note.Type == NoteType.Relative2D;
            Point3D? anchor = note.IsRelative ? GeometryUtility.ToMediaPoint3D(note.AttachedTo.AnnotationPoint) : (Point3D?)null;
            if (is2D)
            {
                Point? from = anchor.HasValue ? sCanvas.ToScreen(anchor.Value) : new Point();
                if (!from.HasValue) return false;
                note.Location = new Core.Geometry.Point3D(point.X - from.Value.X, point.Y - from.Value.Y, 0);
                return true;
            }
            Point3D? at = sCanvas.ToModel(point);
            if (!at.HasValue) return false;
            Vector3D offset = at.Value - (anchor ?? new Point3D());
            note.Location = new Core.Geometry.Point3D(offset.X, offset.Y, offset.Z);
            return true;
        }

        /// <summary>
        /// The note drawn under the point, or null.
        /// </summary>
        public StickeyNote HitTest(Point pt)
        {
            return mDrawn.LastOrDefault(d => d.Box.Contains(pt)).Note;
        }

        /// <summary>
        /// Draws the notes of the project that belong to the view shown.
        /// </summary>
        public void UpdateText(GraphicMode mode)
        {
            Children.Clear();
            mDrawn.Clear();
            if (!Controller.IsProjectOpen) return;
            NoteView view = mode == GraphicMode.Results ? NoteView.ResultViewNote : NoteView.ModelViewNote;
            foreach (StickeyNote note in Controller.Project.Notes.Where(n => n.ViewType == NoteView.AllViewsNote || n.ViewType == view))
            {
                Point? anchor = note.IsRelative ? ToScreen(GeometryUtility.ToMediaPoint3D(note.AttachedTo.AnnotationPoint)) : null;
                Point? place;
                if (note.Type == NoteType.Absolute2D || note.Type == NoteType.Relative2D)
                {
                    Point from = anchor ?? new Point();
                    place = new Point(from.X + note.Location.X, from.Y + note.Location.Y);
                }
                else
                {
                    place = ToScreen(GeometryUtility.ToMediaPoint3D(note.Position));
                }
                if (!place.HasValue || (note.IsRelative && !anchor.HasValue)) continue;

                if (anchor.HasValue)
                {
                    Children.Add(new Line { X1 = anchor.Value.X, Y1 = anchor.Value.Y, X2 = place.Value.X, Y2 = place.Value.Y, Stroke = Brushes.DimGray });
                }
                var box = new Border
                {
                    Background = Brushes.LightYellow,
                    BorderBrush = Brushes.DimGray,
                    BorderThickness = new Thickness(1),
                    Padding = new Thickness(3),
                    Child = new TextBlock { Text = note.Text }
                };
                box.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
                SetLeft(box, place.Value.X);
                SetTop(box, place.Value.Y);
                Children.Add(box);
                mDrawn.Add((new Rect(place.Value, box.DesiredSize), note));
            }
        }

        #endregion
    }
}
