/*
 * Draws a reinforcement bar as a 3D visual in one of two ways. In line view it places one shared,
 * frozen unit line mesh with a line transform. In picture view it extrudes the bar's outline and
 * hole polygons into a prism and adds a wireframe. The static size, colour, preferences and mesh
 * are rebuilt whenever the graphic preferences change, and are built lazily if the mesh is still
 * null. SetTransformation with Everything runs the Shape step and then the Position step: Shape
 * rebuilds the cross-section only in picture view and outside RefreshGeometry, while Position
 * moves both transforms to the computed end points.
 */
using System;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.UI.Graphics;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.UI.Utilities;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model
{
    public class ReinforcementVisual : CSBaseVisual3D
    {
        /// <summary>
        /// Stays 0 until UpdateStaticObjects sets it to three times the reinforcement thickness.
        /// </summary>
        public static int reinforcementSize;
        public const double reinforcementLength = 10.5;
        public static System.Windows.Media.Color reinforcementColor;
        public const double pictureViewTopExtension = 1.25;
        protected double maxMemberDimension;
        protected Vector3D extrudeVector;
        protected Reinforcement mReinforcement;
        private bool refreshing;
        /// <summary>
        /// Rebuilds every static size, colour and mesh, so existing visuals pick up new preferences
        /// on their next refresh.
        /// </summary>
        private static void OnPreferencesChange(object sender, EventArgs args)
        {
            UpdateStaticObjects();
        }
        /// <summary>
        /// Static initializers run in text order before UpdateStaticObjects, so this first instance
        /// is built from a size of 0 and a default colour, and it is replaced once
        /// UpdateStaticObjects runs.
        /// </summary>
        public static PreferenceData reinforcementPreferences = new PreferenceData(reinforcementSize, Brushes.DimGray, new SolidColorBrush(reinforcementColor), 0.8);

        protected static MeshGeometry3D ReinforcementLine = null;
        /// <summary>
        /// Subscribes once, on the type's first use, so one preferences change updates the state
        /// shared by all instances.
        /// </summary>
        static ReinforcementVisual()
        {
            UI.Graphics.BaseGraphics.PreferencesChangedEvent += OnPreferencesChange;
        }
        public static void UpdateStaticObjects()
        {
            // For example, a thickness of 2 gives a line size of 6.
            reinforcementSize = ConcreteSection.Management.GraphicSizes.ReinforcementThickness * 3;
            reinforcementColor = ColorUtility.ToMediaColor(ProgramColors.ReinforecementColorPreference.ColorValue);
            reinforcementPreferences = new PreferenceData(reinforcementSize, Brushes.DimGray, new SolidColorBrush(reinforcementColor), 0.8);
            // A unit segment along Z from the origin; each visual's line transform stretches and
            // positions it, so all instances can share this one mesh.
            ReinforcementLine = Line(new Point3D(0, 0, 0), new Point3D(0, 0, 1), reinforcementSize);
            // Frozen meshes are read-only, which lets many models reference the same geometry.
            ReinforcementLine.Positions.Freeze();
            ReinforcementLine.TriangleIndices.Freeze();
            ReinforcementLine.Freeze();
        }

        public ReinforcementVisual(Reinforcement p, VisualObjectType type, GraphicObjectLayer myLayer)
            : base(p, type, myLayer)
        {
            mReinforcement = p;
            // The longest side of the first outline polygon; the Text property uses it for label
            // spacing in picture view.
            maxMemberDimension = p.Section.DrawingGeometry.OutlinePolygon(0).LongestSide;
            Construct();
        }
        protected override void InitializeClass() {
            // Covers the case where the preferences event has not fired before the first visual is
            // created.
            if (ReinforcementLine == null) {
                UpdateStaticObjects();
            }
        }
		
	private void Construct()
	{
		lineViewTransform = new VisualTransform(VisualTransform.ETTransformType.PIXEL_XY_TRANSFORM
		                                        | VisualTransform.ETTransformType.LINE_TRANSFORM 
		                                        | VisualTransform.ETTransformType.SMALL_SELECTION_XY_EXPANDER
		                                        | VisualTransform.ETTransformType.OFFSET_TRANSFORM);
		// Picture view only needs the offset because the extruded mesh is already built at full
		// size.
		pictureViewTransform = new VisualTransform(VisualTransform.ETTransformType.OFFSET_TRANSFORM);
	}

        protected override PreferenceData Preferences
        {
            get
            {
                if (ReinforcementLine == null)
                {
                    UpdateStaticObjects();
                }
                if (mReinforcement != null)
                {
                    System.Windows.Media.Color color = reinforcementColor;
                    // The brush is replaced only when the colour has changed, and LineBrush is set
                    // to the same new brush so both stay in step.
                    if (reinforcementPreferences.NormalBrush.Color != color)
                    {
                        reinforcementPreferences.NormalBrush = new SolidColorBrush(color);
                        reinforcementPreferences.LineBrush = reinforcementPreferences.NormalBrush;
                    }
                }
                return reinforcementPreferences;
            }
        }
		
	private void SetupCrossSection()
	{
            // Z 0.05 lifts the bar slightly above the section plane at Z 0.
            modelOffset.X = mReinforcement.X;
            modelOffset.Y = mReinforcement.Y;
            modelOffset.Z = 0.05;
            if (pictureViewObject == null)
            {
                pictureViewObject = new GeometryModel3D();
            }

            // Only X and Y of each corner are kept; the extrusion supplies the depth.
            List<List<System.Windows.Point>> outline = new List<List<System.Windows.Point>>();
            foreach (IPolygon3D poly in mReinforcement.Outlines)
            {
                List<System.Windows.Point> outervertex = new List<System.Windows.Point>();
                foreach (IPoint3D p in poly.CornerPoints)
                {
                    outervertex.Add(new System.Windows.Point(p.X, p.Y));
                }
                outline.Add(outervertex);
            }

            List<List<System.Windows.Point>> innerline = new List<List<System.Windows.Point>>();
            foreach (IPolygon3D poly1 in mReinforcement.Holes)
            {
                List<System.Windows.Point> innervertex = new List<System.Windows.Point>();
                foreach (IPoint3D p in poly1.CornerPoints)
                {
                    innervertex.Add(new System.Windows.Point(p.X, p.Y));
                }
                innerline.Add(innervertex);
            }

            // Builds a prism of length 10.5 that also reaches 1.25 above the top.
            MeshGeometry3D mgeom = CreateExtrudedMeshGeometry(
                outline, innerline, true, ReinforcementLength, true, pictureViewTopExtension);

            pictureViewObject.Geometry = mgeom;
            pictureViewObject.Material = Material;
            pictureViewObject.Transform = pictureViewTransform.Transform;
            pictureViewVisuals.Children.Clear();
            pictureViewVisuals.Children.Add(pictureViewObject);

            Point3D p1, p2;
            EndPoints(out p1, out p2, true);
            // Holes are appended only after the mesh is built, so the mesh gets outlines and holes
            // separately while the wireframe traces both.
            outline.AddRange(innerline);
            AddWireFrame(outline, p1, p2, localY,
                (outline.Max(p => p.Count) > 20), 8,
                refreshPicutreView: true);
            ClearPixelTransformations();
        }

        protected override void RefreshGeometry()
        {
            // While this is set, the Shape branch of SetTransformation skips SetupCrossSection, so
            // no cross-section rebuild happens inside this refresh.
            refreshing = true;
            if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.LINE_VIEW_QUALITY ||
                DrawingQuality == GraphicObjectLayer.DrawingQualityType.TRANSPARENT_LINE_VIEW_QUALITY)
            {
                // A new model is built on each refresh, but it reuses the shared frozen line mesh.
                GeometryModel3D model = new GeometryModel3D();
                SetMaterial(false);
                lineViewVisuals.Children.Clear();
                model.Material = Material;
                model.Geometry = ReinforcementLine;
                model.Transform = lineViewTransform.Transform;
                lineViewVisuals.Children.Add(model);
            }
            base.RefreshGeometry();
            UpdateSnapPoints();
            refreshing = false;
        }

        private Core.Geometry.Vector3D localY
        {
            get { return new Core.Geometry.Vector3D(0, 1, 0); }
        }
        private void EndPoints(out Point3D p1, out Point3D p2, bool forcePictureView)
        {
            // Worked example: with modelOffset.Z at 0.05, p1.Z = 0.05 − 10.5 + 1.25 = −9.2 and
            // p2.Z = 0.05 + 1.25 = 1.3.
            p1 = new Point3D(modelOffset.X, modelOffset.Y, modelOffset.Z - ReinforcementLength + pictureViewTopExtension);
            p2 = new Point3D(modelOffset.X, modelOffset.Y, modelOffset.Z + pictureViewTopExtension);
            if (!forcePictureView &&
                    (DrawingQuality == UI.Graphics.GraphicObjectLayer.DrawingQualityType.LINE_VIEW_QUALITY ||
                      DrawingQuality == UI.Graphics.GraphicObjectLayer.DrawingQualityType.TRANSPARENT_LINE_VIEW_QUALITY))
            {
                // In line view, unless picture view is forced, the segment shrinks to the 0 to
                // 0.05 span at the section plane.
                p1.Z = 0;
                p2.Z = 0.05;
            }
        }

        protected override void SetTransformation(BaseVisual3D.ETGraphicChangeType type = BaseVisual3D.ETGraphicChangeType.Everything)
        {
            // The Transform is frozen again on every call, including the nested Shape and Position
            // calls.
            Transform.Freeze();
            base.SetTransformation(type);
            if (type == BaseVisual3D.ETGraphicChangeType.Everything)
            {
                // Shape runs before Position, and each nested call also passes its own type to the
                // base class.
                SetTransformation(BaseVisual3D.ETGraphicChangeType.Shape);
                SetTransformation(BaseVisual3D.ETGraphicChangeType.Position);
            }
            else if (type == BaseVisual3D.ETGraphicChangeType.Position)
            {
                Point3D p1, p2;
                EndPoints(out p1, out p2, false);
                // Both transforms receive the same end points; the picture transform only applies
                // its offset part.
                lineViewTransform.UpdateLineLocation(p1, p2, localY);
                pictureViewTransform.UpdateLineLocation(p1, p2, localY);
            }
            else if (type == BaseVisual3D.ETGraphicChangeType.Shape)
            {
                if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.PICTURE_VIEW_QUALITY && !refreshing)
                {
                    SetupCrossSection();
                }
            }
        }
		
	public override void Update()
	{
		// Rebuilds the picture-view geometry whatever the current drawing quality.
		SetupCrossSection();
		base.Update();
	}
	
	public override List<GraphicText> Text
    {
        get
        {
            List<GraphicText> texts = new List<GraphicText>();
 
            string buf1, buf2;
            GetMemberPropertyBuffers(out buf1, out buf2);
 
            // Returns an empty list when both buffers are empty, so no label is drawn.
            if (buf1.Length > 0 || buf2.Length > 0)
            {
                GraphicText sText = new GraphicText();
 
                sText.Vector = new Core.Geometry.Vector3D(0, 0, -1);
 
                // The label sits halfway down the bar length, measured from the reinforcement's
                // own point. For example, Z 0 puts the label at Z −5.25, and the 1.25 top
                // extension is not counted.
                Point3D p1 = mReinforcement.ToMediaPoint3D();
                Point3D p2 = new Point3D(p1.X, p1.Y, p1.Z);
                p2.Z -= ReinforcementLength;
                Point3D p = new Point3D((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2, (p1.Z + p2.Z) / 2);
 
                // Picture view spaces lines by model size; other views use a pixel-based spacing
                // so labels keep their screen size.
                if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.PICTURE_VIEW_QUALITY)
                    sText.LineSpacing = maxMemberDimension * 1.5;
                else
                    sText.LineSpacing = (Preferences.PixelSize * BaseGraphics.PixelSize) * 2;
 
                sText.Location3D = p;
 
                // A single text item holds one or two paragraph lines, in name-then-shape order
                // when both are present.
                if (buf1.Length > 0 && buf2.Length > 0)
                {
                    sText.Paragraph = new string[2];
                    sText.Paragraph[0] = buf1;
                    sText.Paragraph[1] = buf2;
                    texts.Add(sText);
                }
 
                else if (buf1.Length > 0)
                {
                    sText.Paragraph = new string[1];
                    sText.Paragraph[0] = buf1;
                    texts.Add(sText);
                }
 
                else if (buf2.Length > 0)
                {
                    sText.Paragraph = new string[1];
                    sText.Paragraph[0] = buf2;
                    texts.Add(sText);
                }
            }
            return texts;
        }
    }
 
    public static double ReinforcementLength
    {
        get
        {
            return reinforcementLength;
        }
    }
 
    public override void UpdateSnapPoints()
    {
        // Transparent views get no snap points at all.
        if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.TRANSPARENT_PICTURE_VIEW_QUALITY ||
            DrawingQuality == GraphicObjectLayer.DrawingQualityType.TRANSPARENT_LINE_VIEW_QUALITY)
            return;
 
        List<Point3D> extraPoints = new List<Point3D>();
        if (HaveSnapPoints)
        {
            CreateSnapPoints();
        }
        // Extra corner snap points are added only for Area data objects, and only when the
        // filter's AreaSnapPoints value is positive.
        if (dataObject is Area && ModelFilter.Filter.AreaSnapPoints > 0)
        {
            List<IPoint3D> ip = ((Area)dataObject).OutsideBoundary.CornerPoints.ToList(); // To break the link to the real points
            foreach (IPoint3D p in ip)
            {
                // New Point3D values are built so the snap points do not reference the area's own
                // points.
                Point3D up = new Point3D(p.X, p.Y, p.Z);
                extraPoints.Add(up);
            }
            CreateSnapPoints(extraPoints, ModelFilter.Filter.AreaSnapPoints);
        }
    }
 
    private void GetMemberPropertyBuffers(out string buf1, out string buf2)
    {
        buf1 = "";
        buf2 = "";
        // The same lines counter and buffers are passed to every addToBuffers call, so the name is
        // added before the section name.
        int lines = 1;

        ModelFilter mf = ModelFilter.Filter;
        if (mf.ShowReinforcementName)
        {
            string s = mReinforcement.Name;
            addToBuffers(ref buf1, ref buf2, 256, ref lines, s);
        }
        if (mf.ShowReinforcementShape)
        {
            string s = mReinforcement.Section.SectionName;
            addToBuffers(ref buf1, ref buf2, 256, ref lines, s);
        }
    }
    public override void UpdateSelection()
    {
        // Moves the line into place before the base selection update runs.
        SetTransformation(BaseVisual3D.ETGraphicChangeType.Position);
        base.UpdateSelection();
    }
    public override string FlyOverText
    {
        get
        {
            // Shows the data object's name on the first line and the section name on the second.
            return "Reinforcement: " + dataObject.Name + "\n" +
                " Shape = " + mReinforcement.Section.SectionName;
        }
    }
}
}
