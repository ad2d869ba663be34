/*
 * Draws a model's column (grid) lines and, when the model filter asks for them, dimension lines
 * for those grid lines and for the outside edges of every area that has a visual. Class-wide size,
 * colour, font size, preferences and a frozen unit line mesh are static. They are built lazily by
 * UpdateStaticObjects and rebuilt whenever the preferences-changed event fires. UpdateGeometry
 * rebuilds the whole picture container from scratch and shares it with the line view.
 * RefreshGeometry, UpdateSelection and HandleHighlight each call it, the last passing the column
 * line under the cursor so it is drawn highlighted.
 */
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Graphics.Views;
using IXRARIX.Data.UI;
using IXRARIX.UI.Framework;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Utilities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Windows.Threading;
using System.Windows.Controls.Primitives;
using System.Windows.Shapes;
using System.Windows.Controls;
using Point3D = System.Windows.Media.Media3D.Point3D;
using Vector3D = System.Windows.Media.Media3D.Vector3D;

namespace IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model
{
    public class ColumnLineVisual : CSBaseVisual3D
    {
        #region Fields
        /// <summary>
        /// Line thickness shared by all instances; set by UpdateStaticObjects to 1.33 times the
        /// configured column line thickness.
        /// </summary>
        public static double columnSize;
        public static Color columnColor;
        /// <summary>
        /// Base font size before scaling by PixelSize in the FontSize property.
        /// </summary>
        public static double columnLineFontSize;

        protected double maxMemberDimension;
        protected Vector3D extrudeVector;
        /// <summary>
        /// The grid-line data drawn by this visual; when null, UpdateGeometry leaves the container
        /// empty.
        /// </summary>
        protected ColumnLines mColumLines;
        #endregion

        #region Static Fields
        /// <summary>
        /// Shared preferences; replaced as a whole by UpdateStaticObjects, and its brushes may be
        /// swapped by the Preferences getter.
        /// </summary>
        public static BaseVisual3D.PreferenceData columnPreferences;
        /// <summary>
        /// Also acts as the "static objects built" marker: a null value makes InitializeClass and
        /// Preferences call UpdateStaticObjects.
        /// </summary>
        protected static MeshGeometry3D columnLine;
         #endregion

        #region Static
        private static void OnPreferencesChange(Object sender, EventArgs args)
        {
            UpdateStaticObjects();
        }

        static ColumnLineVisual()
        {
            // Runs before UpdateStaticObjects has set columnSize and columnColor, so these
            // preferences only hold until the first lazy build replaces them.
            columnPreferences = new PreferenceData(columnSize, Brushes.DimGray, new SolidColorBrush(columnColor), 0.8);

            columnLine = null;

            // Subscribing here keeps the static meshes and colours in step with later preference
            // edits for every instance.
            BaseGraphics.PreferencesChangedEvent += new EventHandler(OnPreferencesChange);
        }

        public static void UpdateStaticObjects()
        {
            // Example: a configured thickness of 3 gives a columnSize of 3.99.
            columnSize = GraphicSizes.ColumnLineThickness * 1.33;
            columnColor = ColorUtility.ToMediaColor(ProgramColors.DimensionLineColorPreference.ColorValue);
            columnLineFontSize = GraphicSizes.ColumnLineFontSize;
            columnPreferences = new PreferenceData(columnSize, Brushes.DimGray, new SolidColorBrush(columnColor), 0.8,
                new SolidColorBrush(Colors.Black), 0);

            //Needs to have a layer of z so that the highlight covers up the base geom. I tried xy and it did not work.
            columnLine = Line(new Point3D(0, 0, 0), new Point3D(0, 0, 1), columnSize, 4, false, false);

            // The mesh is shared by all instances, so its collections and the mesh itself are
            // frozen after building.
            columnLine.Positions.Freeze();
            columnLine.TriangleIndices.Freeze();
            columnLine.Freeze();
        }
        #endregion

        public ColumnLineVisual(ColumnLines c, VisualObjectType type, GraphicObjectLayer myLayer)
            : base(c, type, myLayer)
        {
            mColumLines = c;

            pictureViewTransform = new VisualTransform(VisualTransform.ETTransformType.LINE_TRANSFORM);
            lineViewTransform = new VisualTransform(VisualTransform.ETTransformType.LINE_TRANSFORM);
        }

        /// <summary>
        /// Initialize the static content for this class.
        /// </summary>
        protected override void InitializeClass()
        {
            if (columnLine == null)
            {
                UpdateStaticObjects();
            }
        }

        /// <summary>
        /// Lazily builds the static objects, then keeps the normal and line brushes matched to the
        /// current columnColor, replacing both with one new brush only when the colour differs.
        /// </summary>
        protected override BaseVisual3D.PreferenceData Preferences
        {
            get
            {
                if (columnLine == null)
                {
                    UpdateStaticObjects();
                }

                if (mColumLines != null)
                {
                    Color c = ColumnLineVisual.columnColor;
                    if (columnPreferences.NormalBrush.Color != c)
                    {
                        columnPreferences.NormalBrush = new SolidColorBrush(c);
                        columnPreferences.LineBrush = columnPreferences.NormalBrush;
                    }
                }

                return columnPreferences;
            }
        }

        /// <summary>
        /// Font size converted by the view's pixel size; e.g. 12 × 0.5 = 6. It is also the hit
        /// tolerance in HitTest.
        /// </summary>
        private double FontSize { get { return columnLineFontSize * PixelSize; } }

        private void UpdateGeometry(ColumnLineXY highlightColumnLine = null)
        {
            // The container is rebuilt from nothing on each call, so grid lines, dimensions and
            // highlight never accumulate.
            this.pictureViewVisuals.Children.Clear();

            if (mColumLines != null)
            {
                if (ModelFilter.Filter.ShowColumnLines)
                {
                    // Passes the selected and highlighted colours plus the optional column line to
                    // draw highlighted; null draws none highlighted.
                    ColumnLineDrawing.DrawColumnLines(mColumLines, this.pictureViewVisuals, ColumnLineVisual.columnSize,
                        ColumnLineVisual.columnColor, this, FontSize, PixelSize, Preferences.SelectedBrush.Color,
                        Preferences.HighlightedBrush.Color, highlightColumnLine);
                }

                if (ModelFilter.Filter.ShowDimensionLines)
                {
                    ColumnLineDrawing.DrawColumnLineDimensions(mColumLines, this.pictureViewVisuals, ColumnLineVisual.columnSize,
                        ColumnLineVisual.columnColor, this, FontSize, PixelSize, ETUnit.LENGTH_SMALL_UNIT);

                    // Edges already given a dimension line, used to skip later edges that match
                    // one of them.
                    List<ILine3D> dimensionlines = new List<ILine3D>();
                    List<DimensionLine> outlines = new List<DimensionLine>();

                    foreach (Area outlinedarea in CS.Controller.Project.Areas)
                    {
                        if (outlinedarea.HasVisual)
                        {
                            // The second OrderBy is a stable sort, so edges end up ordered by
                            // midpoint X with midpoint Y breaking ties.
                            foreach (ILine3D edge in outlinedarea.OutsideBoundary.Sides.ToList().OrderBy(l => l.MidPoint().Y).OrderBy(l => l.MidPoint().X))
                            {
                                bool found = false;
                                foreach (ILine3D existingline in dimensionlines)
                                {
                                    // Only a candidate of equal length that is parallel counts as
                                    // a duplicate, and then only if one of the three endpoint
                                    // tests below matches.
                                    if (DoubleUtility.Equals(existingline.Length, edge.Length))
                                    {
                                        // Lines are same length.
                                        if (edge.IsParallel(existingline))
                                        {
                                            // Lines are Parallel.
                                            if (edge.StartPoint.IsSameLocation(existingline.StartPoint) && edge.EndPoint.IsSameLocation(existingline.EndPoint))
                                            {
                                                // Start and End same.
                                                found = true;
                                                break;
                                            }
                                            else if (edge.StartPoint.IsSameLocation(existingline.EndPoint) && edge.EndPoint.IsSameLocation(existingline.StartPoint))
                                            {
                                                // Start and End same but flipped.
                                                found = true;
                                                break;
                                            }
                                            else
                                            {
                                                // Check distance between the points, if the distance between is the same from the other end point, same line but moved completely.
                                                double startstartdist = edge.StartPoint.DistanceSquaredTo(existingline.StartPoint) + edge.StartPoint.DistanceSquaredTo(existingline.EndPoint);
                                                double endenddist = edge.EndPoint.DistanceSquaredTo(existingline.StartPoint) + edge.EndPoint.DistanceSquaredTo(existingline.EndPoint);

                                                // Matches when the edge's start and end points have
                                                // the same sum of squared distances to the existing
                                                // line's two endpoints.
                                                if (DoubleUtility.Equals(startstartdist, endenddist))
                                                {
                                                    //Same line slightly different location (distance from points to other line endpoints the same).
                                                    found = true;
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                }
                                if (found == false)
                                {
                                    // Not Found

                                    IPoint3D s = edge.StartPoint;
                                    IPoint3D e = edge.EndPoint;

                                    // Crossing the edge direction with the area normal gives an
                                    // in-plane vector perpendicular to the edge, used as the
                                    // dimension offset direction.
                                    IXRARIX.Core.Geometry.Vector3D direction = new IXRARIX.Core.Geometry.Vector3D(e, s, false);
                                    IVector3D normal = outlinedarea.NormalDirection;
                                    direction = direction.Cross(normal);

                                    //Check the direction of the extension by finding the mid point and adding the vector. If no hit, invert the direction.
                                    IXRARIX.Core.Geometry.Point3D midpt = new IXRARIX.Core.Geometry.Point3D((s.X + e.X) / 2, (s.Y + e.Y) / 2, 0);
                                    midpt.X += direction.X;
                                    midpt.Y += direction.Y;
                                    // If the probe lands inside the area, the offset points
                                    // inward, so X and Y are negated to place the dimension
                                    // outside the outline.
                                    if (outlinedarea.HitTest(midpt) != ETAreaHit.NO_HIT)
                                    {
                                        direction.X = -direction.X;
                                        direction.Y = -direction.Y;
                                    }

                                    DimensionLine dimensionline = new DimensionLine(s, e, direction);

                                    outlines.Add(dimensionline);
                                    dimensionlines.Add(edge);
                                }
                            }
                        }
                    }

                    // Snapshot of the dimension lines known to DimensionLine, compared against
                    // each new outline dimension.
                    List<DimensionLine> CurrLines = DimensionLine.CurrentLines.ToList();
                    foreach (DimensionLine dimline in outlines)
                    {
                        // Extra offset handed to DrawDimensionLine: 0 by default, 0.75 if the
                        // segment overlaps any other current dimension line. It does not grow with
                        // the number of overlaps.
                        double extra = 0;
                        Line3D current = new Line3D(dimline.Start, dimline.End);
                        foreach (DimensionLine existline in CurrLines)
                        {
                            if (existline != dimline)
                            {
                                Line3D existing = new Line3D(existline.Start, existline.End);
                                if (current.SegmentCompare(existing) == SegmentRelation.Overlap)
                                    extra = 0.75;
                            }
                        }

                        ColumnLineDrawing.DrawDimensionLine(dimline, this.pictureViewVisuals, ColumnLineVisual.columnSize,
                            ColumnLineVisual.columnColor, this, extra, ETUnit.LENGTH_SMALL_UNIT);
                    }
                }
            }

            // The line view reuses the same container as the picture view.
            this.lineViewVisuals = this.pictureViewVisuals;
            // Marks the material as unset so the next SetMaterial call applies it to the new
            // children.
            this.materialState = CurrentMaterialState.UnAssigned;
        }

        protected override void RefreshGeometry()
        {
            // SetMaterial must follow UpdateGeometry because UpdateGeometry resets the material
            // state.
            UpdateGeometry();
            SetMaterial();

            base.RefreshGeometry();
        }

        /// <summary>
        /// Returns the first grid line whose drawing lies within FontSize of the point, or null if
        /// none does.
        /// </summary>
        public ColumnLineXY HitTest(Point3D pt)
        {
            foreach (var item in mColumLines.GridLines)
            {
                if (ColumnLineDrawing.Hits(item, pt, FontSize)) 
                {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// Always returns an empty list; this visual supplies no text labels through this property.
        /// </summary>
        public override List<GraphicText> Text
        {
            get
            {
                List<GraphicText> text = new List<GraphicText>();

                string buf1, buf2;
                GetMemberPropertyBuffers(out buf1, out buf2);

                return text;
            }
        }

        private void GetMemberPropertyBuffers(out string buf1, out string buf2)
        {
            buf1 = "";
            buf2 = "";
        }

        public override void UpdateSelection()
        {
            // Rebuilds without a highlight argument, so any column line highlight is cleared.
            SetTransformation(BaseVisual3D.ETGraphicChangeType.Position);
            UpdateGeometry();
        }

        /// <summary>
        /// Only in Model view: takes the column line the model view reports under the cursor and
        /// redraws with it highlighted. Returns true only in that case; false means nothing was
        /// highlighted here.
        /// </summary>
        public bool HandleHighlight(DiffuseMaterial mat)
        {
            if (GraphicsViewport.ActiveViewType == Controls.CSGraphicMode.Model)
            {
                MainWindow mw = Application.Current.MainWindow as MainWindow;
                ModelView mv = mw.TabbedWindowFrame.ModelView;
                if (mv != null)
                {
                    ColumnLineXY column = mv.ColumnLineHit;
                    if (column != null)
                    {
                        UpdateGeometry(column);
                        return true;
                    }
                }
            }
            return false;
        }

    }
}
