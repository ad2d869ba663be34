using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using IXRARIX.Core.Engineering;
using IXRARIX.Core.Units;
using IXRARIX.Data;
using IXRARIX.UI.Filters;
using IXRARIX.UI.Utilities;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// The visual of one data object in the 3D scene. It keeps two sets of geometry, one for the
    /// picture view and one for the line view, each with its transform; Update places, shapes,
    /// colours and shows or hides it by the filter of its view. Every visual made is known to the
    /// class, so the viewport can clear, rebuild or recolour them all at once.
    /// </summary>
    public abstract class BaseVisual3D : ModelVisual3D
    {
        #region Types

        /// <summary>
        /// Which view a visual belongs to.
        /// </summary>
        public enum VisualObjectType
        {
            MODEL_OBJECT,
            RESULT_OBJECT,
        }

        /// <summary>
        /// What changed about a visual's object: its position, its shape, or anything.
        /// </summary>
        public enum ETGraphicChangeType
        {
            Everything,
            Position,
            Shape,
        }

        /// <summary>
        /// The size and brushes a kind of visual is drawn with. The size is in pixels; an opacity
        /// below one draws the visual see-through.
        /// </summary>
        public class PreferenceData
        {
            public PreferenceData(double pixelSize, SolidColorBrush normalBrush, SolidColorBrush lineBrush, double opacity = 1.0,
                SolidColorBrush outlineBrush = null, double outlineSize = 0)
            {
                PixelSize = pixelSize;
                Opacity = opacity;
                NormalBrush = WithOpacity(normalBrush, opacity);
                LineBrush = lineBrush;
                OutlineBrush = outlineBrush;
                OutlineSize = outlineSize;
            }

            public double PixelSize { get; }

            public double Opacity { get; }

            /// <summary>
            /// Replaced by a visual kind whose colour preference changed.
            /// </summary>
            public SolidColorBrush NormalBrush { get; set; }

            public SolidColorBrush LineBrush { get; set; }

            /// <summary>
            /// The edge drawn round the visual, OutlineSize pixels wide; none at zero.
            /// </summary>
            public SolidColorBrush OutlineBrush { get; }

            public double OutlineSize { get; }

            /// <summary>
            /// The brush of the object's material, when the filter colours by material.
            /// </summary>
            public Brush MaterialBrush { get; set; }

            public SolidColorBrush SelectedBrush => new SolidColorBrush(selectedMaterialColor);

            public SolidColorBrush HighlightedBrush => new SolidColorBrush(highlightedColor);

            private static SolidColorBrush WithOpacity(SolidColorBrush brush, double opacity)
            {
                if (brush == null || opacity >= 1.0) return brush;
                SolidColorBrush clone = brush.Clone();
                clone.Opacity = opacity;
                return clone;
            }
        }

        /// <summary>
        /// Which material a visual was last given.
        /// </summary>
        public enum CurrentMaterialState
        {
            UnAssigned,
            Normal,
            Selected,
            Highlighted,
        }

        #endregion

        #region Static Fields

        private static readonly List<BaseVisual3D> sAllVisuals = new List<BaseVisual3D>();

        protected static Color selectedMaterialColor = Colors.Orange;
        protected static Color highlightedColor = Colors.Gold;
        protected static Color adornerColor = Colors.DeepSkyBlue;
        protected static double AdornerPixelSize = 8;
        protected static double loadArrowPixelLength = 40;
        protected static double loadArrowPixelLineThickness = 2;
        protected static int maximumLoadArrowCount = 5;

        #endregion

        #region Private Data

        protected BaseData dataObject;
        protected GraphicObjectLayer myLayer;
        protected Material myMaterial;

        /// <summary>
        /// The brush a result colouring replaced the visual's own with, or null.
        /// </summary>
        protected Brush mGradientBrush;

        /// <summary>
        /// The models of each view; a visual may use one group for both.
        /// </summary>
        protected Model3DGroup pictureViewVisuals = new Model3DGroup();
        protected Model3DGroup lineViewVisuals = new Model3DGroup();
        protected GeometryModel3D pictureViewLines;
        protected GeometryModel3D pictureViewObject;
        protected GeometryModel3D lineViewPlane;
        protected CurrentMaterialState materialState = CurrentMaterialState.UnAssigned;
        private bool mNoPixelScale;
        protected VisualTransform pictureViewTransform;
        protected VisualTransform lineViewTransform;
        private readonly List<Point3D> mSnapPoints = new List<Point3D>();
        private readonly Model3DGroup mSnapMarkers = new Model3DGroup();

        #endregion

        #region Constructors

        protected BaseVisual3D(BaseData o, VisualObjectType type, GraphicObjectLayer layer)
        {
            dataObject = o;
            ObjectType = type;
            myLayer = layer;
            InitializeClass();
            myMaterial = new DiffuseMaterial(Preferences?.NormalBrush ?? Brushes.Gray);
            lock (sAllVisuals)
            {
                sAllVisuals.Add(this);
            }
        }

        #endregion

        #region Accessors

        public BaseData DataObject => dataObject;

        public VisualObjectType ObjectType { get; }

        public bool IsSelected => dataObject != null && dataObject.IsSelected;

        public Material Material => myMaterial;

        /// <summary>
        /// The box round what the visual draws, in the model's axes.
        /// </summary>
        public Rect3D Bounds => VisualTreeHelper.GetDescendantBounds(this);

        /// <summary>
        /// The size of a screen pixel in model units.
        /// </summary>
        public static double PixelSize => BaseGraphics.PixelSize;

        /// <summary>
        /// The transform of the geometry now drawn.
        /// </summary>
        public VisualTransform CurrentTransform
        {
            get
            {
                bool lines = DrawingQuality == GraphicObjectLayer.DrawingQualityType.LINE_VIEW_QUALITY ||
                             DrawingQuality == GraphicObjectLayer.DrawingQualityType.TRANSPARENT_LINE_VIEW_QUALITY;
                return (lines ? lineViewTransform : pictureViewTransform) ?? lineViewTransform ?? pictureViewTransform;
            }
        }

        /// <summary>
        /// The filter's quality, see-through when this kind of visual is drawn with an opacity
        /// below one.
        /// </summary>
        public GraphicObjectLayer.DrawingQualityType DrawingQuality
        {
            get
            {
                bool transparent = Preferences != null && Preferences.Opacity < 1.0;
                if (ModelDrawingQuality == GraphicQuality.LINE_VIEW)
                {
                    return transparent ? GraphicObjectLayer.DrawingQualityType.TRANSPARENT_LINE_VIEW_QUALITY
                                       : GraphicObjectLayer.DrawingQualityType.LINE_VIEW_QUALITY;
                }
                return transparent ? GraphicObjectLayer.DrawingQualityType.TRANSPARENT_PICTURE_VIEW_QUALITY
                                   : GraphicObjectLayer.DrawingQualityType.PICTURE_VIEW_QUALITY;
            }
        }

        public abstract IBaseFilter Filter { get; }

        protected abstract PreferenceData Preferences { get; }

        public virtual GraphicQuality ModelDrawingQuality => Filter?.DrawingQuality ?? GraphicQuality.PICTURE_VIEW;

        public virtual GraphicMode ActiveViewType => GraphicMode.Model;

        /// <summary>
        /// Whether the filter shows the object.
        /// </summary>
        public virtual bool FilterVisible => true;

        /// <summary>
        /// Whether the object is to be drawn now: shown by its filter, in a shown layer.
        /// </summary>
        public virtual bool CurrentlyVisible => FilterVisible && IsLayerVisible(myLayer);

        public virtual bool DrawLoadsAway => false;

        public virtual List<GraphicText> Text => null;

        public virtual string FlyOverText => null;

        /// <summary>
        /// Whether the mouse over the visual shows its fly-over text.
        /// </summary>
        public virtual bool CanHaveFlyBy => true;

        protected virtual Brush DrawingBrush => Preferences?.NormalBrush ?? Brushes.Gray;

        protected virtual double DisplacementAmplificationFactor => 0;

        protected virtual bool HaveSnapPoints => false;

        #endregion

        #region Static Methods

        /// <summary>
        /// Takes every visual out of the scene and forgets them all (a project closed or opened).
        /// </summary>
        public static void ClearAllVisuals()
        {
            foreach (var visual in AllVisuals())
            {
                visual.Detach();
            }
            lock (sAllVisuals)
            {
                sAllVisuals.Clear();
            }
        }

        /// <summary>
        /// Rebuilds the geometry of every visual of the type (after the drawing quality changed).
        /// </summary>
        public static void CreateVisualGeometry(VisualObjectType type)
        {
            foreach (var visual in AllVisuals().Where(v => v.ObjectType == type))
            {
                visual.Update();
            }
        }

        public static void UpdateVisualMaterial(VisualObjectType type)
        {
            foreach (var visual in AllVisuals().Where(v => v.ObjectType == type))
            {
                visual.SetMaterial();
            }
        }

        /// <summary>
        /// Scales the pixel-sized geometry of every visual to a new pixel size (after a zoom).
        /// </summary>
        public static void UpdatePixelSizeTransform(double pixelSize)
        {
            foreach (var visual in AllVisuals())
            {
                visual.ApplyPixelSize(pixelSize);
            }
        }

        /// <summary>
        /// Gives every visual its material again, for the selection and highlight colours now set.
        /// </summary>
        public static void UpdateStaticObjects()
        {
            foreach (var visual in AllVisuals())
            {
                visual.SetMaterial();
            }
        }

        /// <summary>
        /// A straight arrow along dir, built in pixels: a shaft of the given length and thickness
        /// and a head of headRatio thicknesses each side. A negative arrow points back to the
        /// origin instead of away from it.
        /// </summary>
        protected static MeshGeometry3D Arrow(Vector3D dir, double length, double thickness, bool negative, int headRatio)
        {
            dir.Normalize();
            double head = thickness * headRatio * 2;
            Point3D origin = new Point3D();
            Point3D end = origin + dir * length;
            var mesh = new MeshGeometry3D();
            if (negative)
            {
                AddBox(mesh, origin + dir * head, end, thickness);
                AddCone(mesh, origin + dir * head, origin, thickness * headRatio);
            }
            else
            {
                AddBox(mesh, origin, end - dir * head, thickness);
                AddCone(mesh, end - dir * head, end, thickness * headRatio);
            }
            return mesh;
        }

        /// <summary>
        /// A curved arrow about axis (a moment), built in pixels: an arc of the given radius
        /// through angle radians with a head at its end, or at its start when negative.
        /// </summary>
        protected static MeshGeometry3D ArcArrow(Vector3D axis, double radius, double thickness, bool negative, double angle)
        {
            axis.Normalize();
            Vector3D u = Vector3D.CrossProduct(axis, Math.Abs(axis.Z) < 0.9 ? new Vector3D(0, 0, 1) : new Vector3D(1, 0, 0));
            u.Normalize();
            Vector3D v = Vector3D.CrossProduct(axis, u);
            const int segments = 12;
            var mesh = new MeshGeometry3D();
            Point3D At(double a) => new Point3D() + u * (radius * Math.Cos(a)) + v * (radius * Math.Sin(a));
            for (int i = 0; i < segments; i++)
            {
                AddBox(mesh, At(angle * i / segments), At(angle * (i + 1) / segments), thickness);
            }
            double headAngle = Math.Min(angle / 4, thickness * 6 / Math.Max(radius, 1e-9));
            if (negative)
            {
                AddCone(mesh, At(headAngle), At(0), thickness * 3);
            }
            else
            {
                AddCone(mesh, At(angle - headAngle), At(angle), thickness * 3);
            }
            return mesh;
        }

        /// <summary>
        /// A square bar from start to end of the given thickness.
        /// </summary>
        protected static MeshGeometry3D Line(Point3D start, Point3D end, double thickness)
        {
            var mesh = new MeshGeometry3D();
            AddBox(mesh, start, end, thickness);
            return mesh;
        }

        /// <summary>
        /// The edges of a closed polygon through the points, as bars of the given width.
        /// </summary>
        protected static MeshGeometry3D Polygon(List<Point3D> points, double width)
        {
            MeshGeometry3D mesh = new MeshGeometry3D();
            for (int i = 0; i < points.Count && points.Count > 1; i++)
            {
                MergeMeshGeometries(Line(points[i], points[(i + 1) % points.Count], width), ref mesh);
            }
            return mesh;
        }

        /// <summary>
        /// A bar from start to end with the given number of sides round it, thickness across, and
        /// its two ends closed when closeEnds. The corners lie on the two cross axes, or, when
        /// flatOnAxes, are turned half a side so the faces do.
        /// </summary>
        protected static MeshGeometry3D Line(Point3D start, Point3D end, double thickness, int sides, bool closeEnds, bool flatOnAxes = false)
        {
            var mesh = new MeshGeometry3D();
            Vector3D along = end - start;
            if (along.Length <= 0 || sides < 3) return mesh;
            Square(along, out Vector3D a, out Vector3D b);
            var ring = Enumerable.Range(0, sides).Select(i => 2 * Math.PI * (flatOnAxes ? i + 0.5 : i) / sides)
                                 .Select(t => (a * Math.Cos(t) + b * Math.Sin(t)) * thickness / 2).ToList();
            for (int i = 0; i < sides; i++)
            {
                Vector3D p = ring[i], q = ring[(i + 1) % sides];
                AddTriangle(mesh, start + p, start + q, end + q);
                AddTriangle(mesh, start + p, end + q, end + p);
                if (closeEnds)
                {
                    AddTriangle(mesh, start, start + q, start + p);
                    AddTriangle(mesh, end, end + p, end + q);
                }
            }
            return mesh;
        }

        private static List<BaseVisual3D> AllVisuals()
        {
            lock (sAllVisuals)
            {
                return sAllVisuals.ToList();
            }
        }

        private static void Square(Vector3D along, out Vector3D a, out Vector3D b)
        {
            a = Vector3D.CrossProduct(along, Math.Abs(along.Z) < 0.9 ? new Vector3D(0, 0, 1) : new Vector3D(1, 0, 0));
            a.Normalize();
            b = Vector3D.CrossProduct(along, a);
            b.Normalize();
        }

        private static void AddBox(MeshGeometry3D mesh, Point3D start, Point3D end, double thickness)
        {
            Vector3D along = end - start;
            if (along.Length <= 0) return;
            Square(along, out Vector3D a, out Vector3D b);
            a *= thickness / 2;
            b *= thickness / 2;
            int first = mesh.Positions.Count;
            foreach (Point3D p in new[] { start, end })
            {
                mesh.Positions.Add(p - a - b);
                mesh.Positions.Add(p + a - b);
                mesh.Positions.Add(p + a + b);
                mesh.Positions.Add(p - a + b);
            }
            for (int i = 0; i < 4; i++)
            {
                int j = (i + 1) % 4;
                AddQuad(mesh, first + i, first + j, first + 4 + j, first + 4 + i);
            }
            AddQuad(mesh, first + 3, first + 2, first + 1, first);
            AddQuad(mesh, first + 4, first + 5, first + 6, first + 7);
        }

        private static void AddCone(MeshGeometry3D mesh, Point3D baseCenter, Point3D tip, double radius)
        {
            Vector3D along = tip - baseCenter;
            if (along.Length <= 0) return;
            Square(along, out Vector3D a, out Vector3D b);
            const int sides = 8;
            int first = mesh.Positions.Count;
            mesh.Positions.Add(tip);
            mesh.Positions.Add(baseCenter);
            for (int i = 0; i < sides; i++)
            {
                double t = 2 * Math.PI * i / sides;
                mesh.Positions.Add(baseCenter + a * (radius * Math.Cos(t)) + b * (radius * Math.Sin(t)));
            }
            for (int i = 0; i < sides; i++)
            {
                int p = first + 2 + i;
                int q = first + 2 + (i + 1) % sides;
                mesh.TriangleIndices.Add(first);
                mesh.TriangleIndices.Add(p);
                mesh.TriangleIndices.Add(q);
                mesh.TriangleIndices.Add(first + 1);
                mesh.TriangleIndices.Add(q);
                mesh.TriangleIndices.Add(p);
            }
        }

        private static void AddQuad(MeshGeometry3D mesh, int a, int b, int c, int d)
        {
            mesh.TriangleIndices.Add(a);
            mesh.TriangleIndices.Add(b);
            mesh.TriangleIndices.Add(c);
            mesh.TriangleIndices.Add(a);
            mesh.TriangleIndices.Add(c);
            mesh.TriangleIndices.Add(d);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Places, shapes and colours the visual and shows or hides it.
        /// </summary>
        public virtual void Update()
        {
            SetTransformation(ETGraphicChangeType.Everything);
            RefreshGeometry();
            SetMaterial(false);
            UpdateFilterVisibility();
        }

        /// <summary>
        /// Draws the visual as its object is selected or not.
        /// </summary>
        public virtual void UpdateSelection()
        {
            lineViewTransform?.UpdateSelection(IsSelected);
            if (pictureViewTransform != lineViewTransform)
            {
                pictureViewTransform?.UpdateSelection(IsSelected);
            }
            SetMaterial(false);
        }

        public virtual void UpdateSnapPoints()
        {
        }

        /// <summary>
        /// The points of the visual a click snaps to.
        /// </summary>
        public IReadOnlyList<Point3D> SnapPoints => mSnapPoints;

        /// <summary>
        /// Enters the visual in its layer when it is to be drawn and takes it out when not.
        /// </summary>
        public virtual void UpdateFilterVisibility()
        {
            if (myLayer == null) return;
            bool inLayer = myLayer.Children.Contains(this);
            if (CurrentlyVisible && !inLayer)
            {
                myLayer.Children.Add(this);
            }
            else if (!CurrentlyVisible && inLayer)
            {
                myLayer.Children.Remove(this);
            }
        }

        /// <summary>
        /// Colours the visual: the highlight colour, the selection colour or its drawing brush.
        /// </summary>
        public virtual void SetMaterial(bool highlight = false)
        {
            Brush brush = highlight ? Preferences?.HighlightedBrush
                        : IsSelected ? Preferences?.SelectedBrush
                        : DrawingBrush;
            myMaterial = new DiffuseMaterial(brush ?? Brushes.Gray);
            materialState = highlight ? CurrentMaterialState.Highlighted : IsSelected ? CurrentMaterialState.Selected : CurrentMaterialState.Normal;
            AssignMaterial(pictureViewVisuals);
            if (lineViewVisuals != pictureViewVisuals)
            {
                AssignMaterial(lineViewVisuals);
            }
        }

        /// <summary>
        /// Draws the visual with another brush, or with its own again for null.
        /// </summary>
        public void ReplaceNormalBrush(Brush brush)
        {
            mGradientBrush = brush;
            if (brush == null)
            {
                SetMaterial(false);
                return;
            }
            myMaterial = new DiffuseMaterial(brush);
            AssignMaterial(pictureViewVisuals);
        }

        /// <summary>
        /// Takes the visual out of the scene and forgets it.
        /// </summary>
        public void RemoveVisual()
        {
            Detach();
            lock (sAllVisuals)
            {
                sAllVisuals.Remove(this);
            }
        }

        public virtual int loadArrowCount(double loadLength, double loadArrowLength)
        {
            if (loadArrowLength <= 0) return 1;
            return Math.Max(1, Math.Min(maximumLoadArrowCount, (int)(loadLength / loadArrowLength)));
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Once per visual, before anything else: builds the shared geometry of the kind.
        /// </summary>
        protected virtual void InitializeClass()
        {
        }

        /// <summary>
        /// Shows the geometry of the drawing quality now chosen.
        /// </summary>
        protected virtual void RefreshGeometry()
        {
            bool lines = DrawingQuality == GraphicObjectLayer.DrawingQualityType.LINE_VIEW_QUALITY ||
                         DrawingQuality == GraphicObjectLayer.DrawingQualityType.TRANSPARENT_LINE_VIEW_QUALITY;
            Model3DGroup wanted = lines ? lineViewVisuals : pictureViewVisuals;
            if (Content != wanted)
            {
                Content = wanted;
            }
        }

        /// <summary>
        /// Gives the geometry the transform of the drawing quality now chosen, at the present
        /// pixel size; the derived visual then sets its position or line.
        /// </summary>
        protected virtual void SetTransformation(ETGraphicChangeType type = ETGraphicChangeType.Everything)
        {
            ApplyPixelSize(PixelSize);
            if (lineViewTransform != null)
            {
                lineViewVisuals.Transform = lineViewTransform.Transform;
            }
            if (pictureViewTransform != null)
            {
                pictureViewVisuals.Transform = pictureViewTransform.Transform;
            }
        }

        /// <summary>
        /// Enters the visual in its layer if it is not there yet.
        /// </summary>
        protected void AddIfNotInLayer()
        {
            if (myLayer != null && !myLayer.Children.Contains(this))
            {
                myLayer.Children.Add(this);
            }
        }

        /// <summary>
        /// Drops the pixel scale of the geometry of a visual whose geometry is already built in
        /// model units.
        /// </summary>
        protected void ClearPixelTransformations()
        {
            mNoPixelScale = true;
            ApplyPixelSize(1);
        }

        /// <summary>
        /// Adds the positions and triangles of part to whole (made when null).
        /// </summary>
        protected static void MergeMeshGeometries(MeshGeometry3D part, ref MeshGeometry3D whole)
        {
            if (whole == null) whole = new MeshGeometry3D();
            if (part == null) return;
            int first = whole.Positions.Count;
            foreach (Point3D p in part.Positions)
            {
                whole.Positions.Add(p);
            }
            foreach (int i in part.TriangleIndices)
            {
                whole.TriangleIndices.Add(first + i);
            }
        }

        protected virtual void AssignMaterial(Model3D model)
        {
            if (model is Model3DGroup group)
            {
                foreach (Model3D child in group.Children)
                {
                    AssignMaterial(child);
                }
            }
            else if (model is GeometryModel3D geometry && !geometry.IsFrozen)
            {
                geometry.Material = myMaterial;
            }
        }

        /// <summary>
        /// Where a model point falls on the text canvas of the view.
        /// </summary>
        protected virtual Point GetTextCanvasPoint(Point3D pt)
        {
            return new Point();
        }

        /// <summary>
        /// Whether the layer and every layer above it are shown.
        /// </summary>
        protected static bool IsLayerVisible(GraphicObjectLayer layer)
        {
            for (var l = layer; l != null; l = l.Parent)
            {
                if (!l.Visible) return false;
            }
            return true;
        }

        #endregion

        private void ApplyPixelSize(double pixelSize)
        {
            double size = mNoPixelScale ? 1 : pixelSize;
            lineViewTransform?.UpdatePixelSize(size);
            pictureViewTransform?.UpdatePixelSize(size);
        }

        private void Detach()
        {
            if (myLayer != null && myLayer.Children.Contains(this))
            {
                myLayer.Children.Remove(this);
            }
        }

        #region Shape and Text Helpers

        /// <summary>
        /// Takes away the visual's snap points and their marks.
        /// </summary>
        protected void CreateSnapPoints()
        {
            mSnapPoints.Clear();
            mSnapMarkers.Children.Clear();
            pictureViewVisuals.Children.Remove(mSnapMarkers);
            lineViewVisuals.Children.Remove(mSnapMarkers);
        }

        /// <summary>
        /// Adds as snap points the corners of a closed outline and perEdge points splitting each
        /// of its edges evenly, and marks them in both views.
        /// </summary>
        protected void CreateSnapPoints(List<Point3D> corners, double perEdge)
        {
            int count = (int)perEdge;
            for (int i = 0; i < corners.Count; i++)
            {
                Point3D a = corners[i], b = corners[(i + 1) % corners.Count];
                mSnapPoints.Add(a);
                for (int k = 1; k <= count; k++)
                {
                    mSnapPoints.Add(a + (b - a) * k / (count + 1));
                }
            }
            double size = AdornerPixelSize * PixelSize;
            var marker = new DiffuseMaterial(new SolidColorBrush(adornerColor));
            foreach (Point3D p in mSnapPoints)
            {
                mSnapMarkers.Children.Add(new GeometryModel3D(Line(p - new Vector3D(0, 0, size / 2), p + new Vector3D(0, 0, size / 2), size), marker));
            }
            if (!pictureViewVisuals.Children.Contains(mSnapMarkers)) pictureViewVisuals.Children.Add(mSnapMarkers);
            if (!lineViewVisuals.Children.Contains(mSnapMarkers)) lineViewVisuals.Children.Add(mSnapMarkers);
        }

        /// <summary>
        /// Adds a line of label text to the first buffer while it holds no more than max
        /// characters, and to the second after that.
        /// </summary>
        protected static void addToBuffers(ref string buf1, ref string buf2, int max, ref int lines, string text)
        {
            if (string.IsNullOrEmpty(text)) return;
            if (buf2.Length == 0 && buf1.Length + text.Length + 1 <= max)
            {
                buf1 = buf1.Length == 0 ? text : buf1 + "\n" + text;
            }
            else if (buf2.Length + text.Length + 1 <= max)
            {
                buf2 = buf2.Length == 0 ? text : buf2 + "\n" + text;
            }
            lines++;
        }

        /// <summary>
        /// A solid made by pushing flat outlines (with their holes) along Z: the sides of every
        /// outline and hole and, when closeEnds, the two end faces. The solid runs from Z 0 to
        /// depth, or, when topAligned, from top - depth up to top. Every loop of n corners gives
        /// 4n positions, four rings of its corners in order (top face, bottom face, top and bottom
        /// of the sides), so a colour per corner can be laid on as texture coordinates.
        /// </summary>
        protected static MeshGeometry3D CreateExtrudedMeshGeometry(List<List<Point>> outlines, List<List<Point>> holes, bool closeEnds,
            double depth = 1.0, bool topAligned = false, double top = 0.0)
        {
            double z0 = topAligned ? top - depth : 0;
            double z1 = topAligned ? top : depth;
            if (z1 < z0)
            {
                double t = z0;
                z0 = z1;
                z1 = t;
            }
            var mesh = new MeshGeometry3D();
            var inners = holes.Where(h => h.Count >= 3).Select(h => Oriented(h, false)).ToList();
            foreach (var outline in outlines.Where(o => o.Count >= 3).Select(o => Oriented(o, true)))
            {
                var ownHoles = inners.Where(h => IsInside(h[0], outline)).ToList();
                List<Corner> ring = null;
                foreach (var loop in new[] { outline }.Concat(ownHoles))
                {
                    int n = loop.Count, first = mesh.Positions.Count;
                    foreach (double z in new[] { z1, z0, z1, z0 })
                    {
                        foreach (Point p in loop)
                        {
                            mesh.Positions.Add(new Point3D(p.X, p.Y, z));
                        }
                    }
                    for (int i = 0; i < n; i++)
                    {
                        int j = (i + 1) % n;
                        foreach (int k in new[] { 3 * n + i, 3 * n + j, 2 * n + j, 3 * n + i, 2 * n + j, 2 * n + i })
                        {
                            mesh.TriangleIndices.Add(first + k);
                        }
                    }
                    var corners = loop.Select((p, i) => new Corner { Point = p, Top = first + i, Bottom = first + n + i }).ToList();
                    ring = ring == null ? corners : Bridge(ring, corners);
                }
                if (!closeEnds) continue;
                EarClip(ring, (a, b, c) =>
                {
                    foreach (int k in new[] { a.Top, b.Top, c.Top, a.Bottom, c.Bottom, b.Bottom })
                    {
                        mesh.TriangleIndices.Add(k);
                    }
                });
            }
            return mesh;
        }

        /// <summary>
        /// Draws the edges of a straight member of the given cross-section between start and end:
        /// every outline at both ends and the lengthwise edges at its corners. An outline with
        /// many corners (a round one, when fewCorners) gets only lengthwiseCount lengthwise edges,
        /// spread evenly. The section's Y runs along localY and its X along localY x the member.
        /// The edges go to the picture view's lines, and into the picture view when
        /// refreshPicutreView.
        /// </summary>
        protected void AddWireFrame(List<List<Point>> outlines, Point3D start, Point3D end, Core.Geometry.Vector3D localY, bool fewCorners,
            int lengthwiseCount, bool refreshPicutreView = false)
        {
            Vector3D along = end - start;
            along.Normalize();
            Vector3D y = localY.ToMediaVector3D();
            y.Normalize();
            Vector3D x = Vector3D.CrossProduct(y, along);
            Point3D Place(Point p, Point3D at)
            {
                Vector3D r = at - new Point3D();
                Point3D origin = at - x * Vector3D.DotProduct(r, x) - y * Vector3D.DotProduct(r, y);
                return origin + x * p.X + y * p.Y;
            }
            double thickness = Math.Max(1, Preferences?.PixelSize ?? 1) * PixelSize;
            MeshGeometry3D lines = null;
            foreach (var loop in outlines.Where(o => o.Count > 1))
            {
                int step = fewCorners && lengthwiseCount > 0 ? Math.Max(1, loop.Count / lengthwiseCount) : 1;
                for (int i = 0; i < loop.Count; i++)
                {
                    Point a = loop[i], b = loop[(i + 1) % loop.Count];
                    MergeMeshGeometries(Line(Place(a, start), Place(b, start), thickness), ref lines);
                    MergeMeshGeometries(Line(Place(a, end), Place(b, end), thickness), ref lines);
                    if (i % step == 0)
                    {
                        MergeMeshGeometries(Line(Place(a, start), Place(a, end), thickness), ref lines);
                    }
                }
            }
            pictureViewLines = new GeometryModel3D(lines ?? new MeshGeometry3D(), new DiffuseMaterial(Preferences?.LineBrush ?? Brushes.Black));
            if (refreshPicutreView)
            {
                pictureViewVisuals.Children.Add(pictureViewLines);
            }
        }

        /// <summary>
        /// The direction a load along or about a degree of freedom points: the axis, turned back
        /// for a negative value.
        /// </summary>
        protected static Vector3D GetVector(GlobalDOF dof, double value)
        {
            Vector3D v;
            switch (dof)
            {
                case GlobalDOF.DX:
                case GlobalDOF.RX: v = new Vector3D(1, 0, 0); break;
                case GlobalDOF.DY:
                case GlobalDOF.RY: v = new Vector3D(0, 1, 0); break;
                default: v = new Vector3D(0, 0, 1); break;
            }
            return value < 0 ? -v : v;
        }

        /// <summary>
        /// The label of a load arrow drawn from location along dir, pixelLength pixels long: the
        /// name and the value in its unit, at the arrow's tip.
        /// </summary>
        protected static GraphicText GetArrowText(Vector3D dir, Point3D location, double pixelLength, double value, string name, ETUnit unit)
        {
            dir.Normalize();
            return new GraphicText
            {
                Paragraph = new[] { name + Unit.ShowWithUnit(value, unit) },
                Location3D = location + dir * pixelLength * PixelSize
            };
        }

        /// <summary>
        /// The label of a moment arc about a degree of freedom's axis at location, of the given
        /// radius in pixels: the name and the value in its unit, halfway along the arc.
        /// </summary>
        protected static GraphicText GetArcText(GlobalDOF dof, Point3D location, double pixelRadius, double value, string name, ETUnit unit)
        {
            Vector3D axis = GetVector(dof, 1);
            Vector3D u = Vector3D.CrossProduct(axis, Math.Abs(axis.Z) < 0.9 ? new Vector3D(0, 0, 1) : new Vector3D(1, 0, 0));
            u.Normalize();
            Vector3D v = Vector3D.CrossProduct(axis, u);
            Vector3D half = (u + v) / Math.Sqrt(2);
            return new GraphicText
            {
                Paragraph = new[] { name + Unit.ShowWithUnit(value, unit) },
                Location3D = location + half * pixelRadius * PixelSize
            };
        }

        private static List<Point> Oriented(List<Point> loop, bool counterClockwise)
        {
            double area = 0;
            for (int i = 0; i < loop.Count; i++)
            {
                Point a = loop[i], b = loop[(i + 1) % loop.Count];
                area += a.X * b.Y - b.X * a.Y;
            }
            var result = new List<Point>(loop);
            if ((area > 0) != counterClockwise) result.Reverse();
            return result;
        }

        private static bool IsInside(Point p, List<Point> loop)
        {
            bool inside = false;
            for (int i = 0, j = loop.Count - 1; i < loop.Count; j = i++)
            {
                if ((loop[i].Y > p.Y) != (loop[j].Y > p.Y) &&
                    p.X < (loop[j].X - loop[i].X) * (p.Y - loop[i].Y) / (loop[j].Y - loop[i].Y) + loop[i].X)
                {
                    inside = !inside;
                }
            }
            return inside;
        }

        /// <summary>
        /// A corner of a flat loop and its positions in the top and bottom faces.
        /// </summary>
        private class Corner
        {
            public Point Point;
            public int Top;
            public int Bottom;
        }

        /// <summary>
        /// Joins a hole to the outline by a cut from the hole's right-most corner to the nearest
        /// outline corner the cut can reach without crossing an edge, so one ring goes round both.
        /// </summary>
        private static List<Corner> Bridge(List<Corner> ring, List<Corner> hole)
        {
            int h = Enumerable.Range(0, hole.Count).OrderByDescending(i => hole[i].Point.X).First();
            Point hp = hole[h].Point;
            int best = -1;
            double bestDistance = double.MaxValue;
            for (int r = 0; r < ring.Count; r++)
            {
                double d = (ring[r].Point - hp).LengthSquared;
                if (d >= bestDistance || Crosses(hp, ring[r].Point, ring) || Crosses(hp, ring[r].Point, hole)) continue;
                best = r;
                bestDistance = d;
            }
            if (best < 0) return ring;
            var joined = ring.Take(best + 1).ToList();
            for (int i = 0; i <= hole.Count; i++)
            {
                joined.Add(hole[(h + i) % hole.Count]);
            }
            joined.Add(ring[best]);
            joined.AddRange(ring.Skip(best + 1));
            return joined;
        }

        private static bool Crosses(Point a, Point b, List<Corner> loop)
        {
            for (int i = 0; i < loop.Count; i++)
            {
                Point c = loop[i].Point, d = loop[(i + 1) % loop.Count].Point;
                if (c == a || c == b || d == a || d == b) continue;
                if (Cross(a, b, c) * Cross(a, b, d) < 0 && Cross(c, d, a) * Cross(c, d, b) < 0) return true;
            }
            return false;
        }

        private static double Cross(Point a, Point b, Point c) => (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X);

        /// <summary>
        /// Cuts a counter-clockwise ring into triangles by clipping one ear (a convex corner with
        /// no other corner inside it) at a time.
        /// </summary>
        private static void EarClip(List<Corner> ring, Action<Corner, Corner, Corner> add)
        {
            var left = new List<Corner>(ring);
            while (left.Count > 3)
            {
                int ear = -1;
                for (int i = 0; i < left.Count && ear < 0; i++)
                {
                    Corner a = left[(i + left.Count - 1) % left.Count], b = left[i], c = left[(i + 1) % left.Count];
                    if (Cross(a.Point, b.Point, c.Point) <= 0) continue;
                    if (!left.Select(k => k.Point).Any(p => p != a.Point && p != b.Point && p != c.Point &&
                        Cross(a.Point, b.Point, p) > 0 && Cross(b.Point, c.Point, p) > 0 && Cross(c.Point, a.Point, p) > 0))
                    {
                        ear = i;
                        add(a, b, c);
                    }
                }
                // A ring left with no ear (only flat corners) has nothing more to fill.
                if (ear < 0) return;
                left.RemoveAt(ear);
            }
            if (left.Count == 3 && Cross(left[0].Point, left[1].Point, left[2].Point) > 0)
            {
                add(left[0], left[1], left[2]);
            }
        }

        private static void AddTriangle(MeshGeometry3D mesh, Point3D a, Point3D b, Point3D c)
        {
            int first = mesh.Positions.Count;
            mesh.Positions.Add(a);
            mesh.Positions.Add(b);
            mesh.Positions.Add(c);
            mesh.TriangleIndices.Add(first);
            mesh.TriangleIndices.Add(first + 1);
            mesh.TriangleIndices.Add(first + 2);
        }

        #endregion
    }
}
