/*
 * Draws a load as arrows at the section's centroid: a straight arrow for axial force, plus an arc
 * arrow for each nonzero moment about X or Y. It also produces the matching value labels and
 * fly-over text. The six arrow meshes and the preferences are static and shared by all instances.
 * They are built lazily by UpdateStaticObjects and rebuilt on the preferences-changed event.
 * RefreshGeometry picks meshes by the sign of each component and places the group at the location
 * property, which also anchors the text.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Graphics;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.UI.Utilities;
using IXRARIX.Core.Units;
using IXRARIX.Core.Engineering;
using System.Windows.Media.Media3D;
using System.Linq;
using IXRARIX.UI.Framework;
using IXRARIX.ConcreteSection.Data.Structure;

namespace IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model
{
    public class LoadVisual : CSBaseVisual3D
    {
        #region Fields
        public static int loadPointLoadArrowPixelLineThickness;
        public static int loadPointLoadArrowPixelLength;
        public static Color loadColor;
        /// <summary>
        /// The load whose axial force and moments choose the arrows and text.
        /// </summary>
        private Load mLoad;
        #endregion

        #region Static Fields
        /// <summary>
        /// Shared by every instance; both brushes use loadColor.
        /// </summary>
        public static BaseVisual3D.PreferenceData loadPointLoadPreferences;

        public static MeshGeometry3D ZLoadArrow;
        public static MeshGeometry3D XLoadArcArrow;
        public static MeshGeometry3D YLoadArcArrow;
        public static MeshGeometry3D NegZLoadArrow;
        public static MeshGeometry3D NegXLoadArcArrow;
        public static MeshGeometry3D NegYLoadArcArrow;
        #endregion

        #region Static
        private static void OnPreferencesChange(Object sender, EventArgs args)
        {
            UpdateStaticObjects();
        }

        static LoadVisual()
        {
            // Runs before UpdateStaticObjects has set loadColor, so these preferences only hold
            // until the first lazy build replaces them.
            loadPointLoadPreferences = new PreferenceData(2, new SolidColorBrush(loadColor), new SolidColorBrush(loadColor));

            ZLoadArrow = null;
            XLoadArcArrow = null;
            YLoadArcArrow = null;
            NegZLoadArrow = null;
            NegXLoadArcArrow = null;
            NegYLoadArcArrow = null;

            BaseGraphics.PreferencesChangedEvent += new EventHandler(OnPreferencesChange);
        }

        public static void UpdateStaticObjects()
        {
            loadPointLoadArrowPixelLineThickness = GraphicSizes.LoadPointLoadThickness;
            // Arrow length in pixels; it also sets how high the arrow and text are lifted above
            // the section.
            loadPointLoadArrowPixelLength = GraphicSizes.LoadPointLoadLength;
            loadColor = ColorUtility.ToMediaColor(ProgramColors.LoadPointLoadColorPreference.ColorValue);

            loadPointLoadPreferences = new PreferenceData(2, new SolidColorBrush(loadColor), new SolidColorBrush(loadColor));

            // Z direction
            ZLoadArrow = Arrow(new Vector3D(0, 0, 1), loadPointLoadArrowPixelLength, loadPointLoadArrowPixelLineThickness / 2, false, 3);
            // The thickness fields are ints, so halving truncates: a thickness of 5 gives a radius
            // argument of 2.
            NegXLoadArcArrow = ArcArrow(new Vector3D(-1, 0, 0), loadPointLoadArrowPixelLength, loadPointLoadArrowPixelLineThickness / 2, false, Math.PI / 2);
            YLoadArcArrow = ArcArrow(new Vector3D(0, 1, 0), loadPointLoadArrowPixelLength, loadPointLoadArrowPixelLineThickness / 2, false, Math.PI / 2);
            // Same direction as ZLoadArrow; only the boolean argument differs, and RefreshGeometry
            // chooses between the two by the sign of the axial force.
            NegZLoadArrow = Arrow(new Vector3D(0, 0, 1), loadPointLoadArrowPixelLength, loadPointLoadArrowPixelLineThickness / 2, true, 3);
            XLoadArcArrow = ArcArrow(new Vector3D(-1, 0, 0), loadPointLoadArrowPixelLength, loadPointLoadArrowPixelLineThickness / 2, true, Math.PI / 2);
            NegYLoadArcArrow = ArcArrow(new Vector3D(0, 1, 0), loadPointLoadArrowPixelLength, loadPointLoadArrowPixelLineThickness / 2, true, Math.PI / 2);
        }
        #endregion

        public LoadVisual(Load load, GraphicObjectLayer layer) : base(load, VisualObjectType.MODEL_OBJECT, layer)
        {
            mLoad = load;

            // Pixel-scaled, selection-expanding and offset transform; the picture view uses the
            // same instance.
            lineViewTransform = new VisualTransform(VisualTransform.ETTransformType.PIXEL_ALL_TRANFORM |
                VisualTransform.ETTransformType.SELECTION_ALL_EXPANDER |
                VisualTransform.ETTransformType.OFFSET_TRANSFORM);

            pictureViewTransform = lineViewTransform;
            // Geometry is built at construction, so a new visual is drawable at once.
            RefreshGeometry();
        }

        /// <summary>
        /// Initialize the static content for this class.
        /// </summary>
        protected override void InitializeClass()
        {
            if (ZLoadArrow == null)
            {
                UpdateStaticObjects();
            }
        }

        public bool IsVisible
        {
            // Visible only while the filter's visible service case is set and equals the load's
            // parent; a null case hides it.
            get { return ModelFilter.Filter.VisibleServiceCase != null && ModelFilter.Filter.VisibleServiceCase.Equals(mLoad.Parent); }
        }

        protected override BaseVisual3D.PreferenceData Preferences
        {
            get
            {
                if (ZLoadArrow == null)
                {
                    UpdateStaticObjects();
                }

                return loadPointLoadPreferences;
            }
        }

        /// <summary>
        /// Rebuilds the arrow children from the current load values, then positions the group.
        /// </summary>
        protected override void RefreshGeometry()
        {
            lineViewVisuals.Children.Clear();
            GeometryModel3D arrowModel = new GeometryModel3D();
            // The axial arrow is also drawn when there is no moment at all, so a load with every
            // component zero still shows one arrow.
            bool anyMoment = mLoad.Mx.NotZero() || mLoad.My.NotZero();

            if (mLoad.Axial.NotZero() || !anyMoment)
            {
                arrowModel = new GeometryModel3D() { Material = Material};
                // A negative axial value picks ZLoadArrow; zero or positive picks NegZLoadArrow.
                if (mLoad.Axial < 0)
                {
                    arrowModel.Geometry = ZLoadArrow;
                }
                else
                {
                    arrowModel.Geometry = NegZLoadArrow;
                }

                arrowModel.Geometry.Freeze();
                lineViewVisuals.Children.Add(arrowModel); 
            }

            if (mLoad.Mx.NotZero())
            {
                arrowModel = new GeometryModel3D() { Material = Material };
                // Zero is never reached here because of the NotZero test, so positive Mx picks
                // XLoadArcArrow and negative picks NegXLoadArcArrow.
                if (mLoad.Mx >= 0)
                {
                    arrowModel.Geometry = XLoadArcArrow;
                }
                else
                {
                    arrowModel.Geometry = NegXLoadArcArrow;
                }

                arrowModel.Geometry.Freeze();
                lineViewVisuals.Children.Add(arrowModel); 
            }

            if (mLoad.My.NotZero())
            {
                arrowModel = new GeometryModel3D() { Material = Material };
                if (mLoad.My >= 0)
                {
                    arrowModel.Geometry = YLoadArcArrow;
                }
                else
                {
                    arrowModel.Geometry = NegYLoadArcArrow;
                }

                arrowModel.Geometry.Freeze();
                lineViewVisuals.Children.Add(arrowModel);
            }

            lineViewVisuals.Transform = lineViewTransform.Transform;
            // Both views share one group, so the picture view shows the same arrows and transform.
            pictureViewVisuals = this.lineViewVisuals;
            SetTransformation();

            base.RefreshGeometry();
        }

        protected override void SetTransformation(BaseVisual3D.ETGraphicChangeType type = BaseVisual3D.ETGraphicChangeType.Everything)
        {
            base.SetTransformation(type);

            // The position is refreshed only for Position or Everything changes; other change
            // types keep the previous placement.
            if (type == BaseVisual3D.ETGraphicChangeType.Position || type == BaseVisual3D.ETGraphicChangeType.Everything)
            {
                CurrentTransform.UpdatePosition(location.X, location.Y, location.Z);
            }
        }

        public override List<GraphicText> Text
        {
            get 
            { 
                List<GraphicText> text = new List<GraphicText>();

                // Text appears only when the filter shows load values and at least one component
                // is nonzero.
                if (ModelFilter.Filter.ShowLoadValues && GetLoadingText().HasText)
                {
                    text.Add(GetLoadingText());
                }

                return text;
            }
        }

        private Point3D location
        {
            get
            {
                // Starts at the model's geometric centroid and is raised in Z by the arrow length
                // in world units; e.g. 40 px × 0.01 lifts it 0.4.
                Point3D loc = CS.Controller.Project.Model.GeometricCentroid.ToMediaPoint3D();

                //Lift the point load so that the arrow sits a little above the section
                loc.Z += loadPointLoadArrowPixelLength * PixelSize;

                // When uncracked results exist, their centroid replaces X and Y, while the lifted
                // Z is kept.
                if (CS.Controller.Project.UncrackedResults != null)
                {
                    loc.Y = CS.Controller.Project.UncrackedResults.Ycg;
                    loc.X = CS.Controller.Project.UncrackedResults.Xcg; 
                }

                return loc;
            }
        }

        private GraphicText GetLoadingText()
        {
            List<GraphicText> texts = new List<GraphicText>();
            // One line per nonzero component, in the order axial, Mx, My; only the first paragraph
            // line of each label is kept below.
            if (mLoad.Axial.NotZero())
            {
                texts.Add(GetArrowText(GetVector(GlobalDOF.DZ, mLoad.Axial), location, loadPointLoadArrowPixelLength, mLoad.Axial, "Axial: ", ETUnit.FORCE_UNIT));
            }

            if (mLoad.Mx.NotZero())
            {
                texts.Add(GetArcText(GlobalDOF.RX, location, (double)loadPointLoadArrowPixelLength, mLoad.Mx, "Moment X: ", ETUnit.MOMENT_UNIT));
            }

            if (mLoad.My.NotZero())
            {
                texts.Add(GetArcText(GlobalDOF.RY, location, (double)loadPointLoadArrowPixelLength, mLoad.My, "Moment Y: ", ETUnit.MOMENT_UNIT));
            }

            // With no nonzero component this default text object is returned unchanged.
            GraphicText loadText = new GraphicText();

            if (texts.Count > 0)
            {
                loadText.LineSpacing = Preferences.PixelSize * PixelSize;
                loadText.Paragraph = new string[texts.Count];
                for (int i = 0; i < texts.Count; i++)
                {
                    GraphicText text = texts[i];
                    loadText.Paragraph[i] = text.Paragraph[0];
                }

                // Places the text 50 pixels along X and 15 pixels in negative Y from the load
                // point.
                double x = 50 * PixelSize;
                double y = -15 * PixelSize;
                loadText.Location3D = new Point3D(location.X + x, location.Y + y, location.Z);
                // Raised by the arrow length plus two line spacings per line; e.g. 3 lines at
                // spacing s add 6s above the arrow tip height.
                loadText.Location3D.Z += loadPointLoadArrowPixelLength * PixelSize + loadText.LineSpacing * texts.Count * 2;
            }

            return loadText;
        }

        public override string FlyOverText
        {
            get
            {
                GraphicText loadText = GetLoadingText();
                string flyOverText = null;
                // Returns null when there are no lines. Otherwise it writes the service case name,
                // then each load line on its own line with a leading space.
                if (loadText.Paragraph.Count() > 0)
                {
                    flyOverText = "Service Case: " + mLoad.Parent.Name;
                    foreach (string text in loadText.Paragraph)
                    {
                        flyOverText += "\n " + text;
                    }
                }

                return flyOverText;
            }
        }
    }
}
