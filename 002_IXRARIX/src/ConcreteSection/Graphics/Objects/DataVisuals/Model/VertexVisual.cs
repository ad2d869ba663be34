/*
 * Draws each vertex as a shared small sphere, moved by a transform to the vertex's X and Y at Z 0.
 * The visual also provides an optional name label and fly-over text with the coordinates. The
 * sphere geometry and preferences are static and built lazily: InitializeClass and Preferences
 * call UpdateStaticObjects while mSphere is null, and a preferences-changed event rebuilds them.
 * Instances pick up a rebuilt sphere in RefreshGeometry.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows.Media.Media3D;

using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;
using IXRARIX.Core.Interfaces;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using static IXRARIX.ConcreteSection.Filters.ModelFilter;
using IXRARIX.ConcreteSection.Management;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.UI;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Utilities;
using Ab3d.Meshes;

namespace IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model
{
    public class VertexVisual : CSBaseVisual3D
    {
        #region Static Fields

        /// <summary>
        /// Read from GraphicSizes.VertexRadius and passed as the first argument of the vertex
        /// PreferenceData.
        /// </summary>
        public static int vertexLength;

        public static Color vertexColor;

        private Vertex mVertex;
        public static IXRARIX.UI.Graphics.BaseVisual3D.PreferenceData vertexPreferences;
        /// <summary>
        /// Null means the statics have not been built yet; InitializeClass and Preferences use this
        /// as their trigger.
        /// </summary>
        static private Geometry3D mSphere = null;

        #endregion  // end static fields

        #region Static Methods

        static VertexVisual()
        {
            // Built from default field values. mSphere stays null, so first use still calls
            // UpdateStaticObjects.
            vertexPreferences = new IXRARIX.UI.Graphics.BaseVisual3D.PreferenceData((double)vertexLength, new SolidColorBrush(vertexColor), new SolidColorBrush(vertexColor));
            mSphere = null;
            BaseGraphics.PreferencesChangedEvent += new System.EventHandler(OnPreferencesChange);
        }

        /// <summary>
        /// This updates the preferences when the Preferences changed events are triggered.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        static void OnPreferencesChange(object sender, EventArgs args)
        {
            UpdateStaticObjects();
        }

        public static void UpdateStaticObjects()
        {
            vertexLength = GraphicSizes.VertexRadius;
            vertexColor = ColorUtility.ToMediaColor(ProgramColors.VertexColorPreference.ColorValue);
            vertexPreferences = new IXRARIX.UI.Graphics.BaseVisual3D.PreferenceData((double)vertexLength, new SolidColorBrush(vertexColor), new SolidColorBrush(vertexColor));
            // Centred at the origin so the per-visual transform alone places the sphere; its
            // radius comes from the new preferences' PixelSize.
            SphereMesh3D mesh = new SphereMesh3D(new Point3D(0, 0, 0), vertexPreferences.PixelSize, 3);
            mSphere = mesh.Geometry;
            // Frozen because one geometry instance is shared by every vertex visual.
            mSphere.Freeze();
        }

        #endregion // end static methods

        #region Constructors

        public VertexVisual(Vertex v, GraphicObjectLayer myLayer) : base(v, VisualObjectType.MODEL_OBJECT, myLayer)
        {
            mVertex = v; 
            // The picture view shares the same transform object, so both views move together.
            lineViewTransform = new VisualTransform(VisualTransform.ETTransformType.PIXEL_ALL_TRANFORM |
                                                    VisualTransform.ETTransformType.LINE_TRANSFORM |
                                                    VisualTransform.ETTransformType.SELECTION_ALL_EXPANDER |
                                                    VisualTransform.ETTransformType.OFFSET_TRANSFORM);
            pictureViewTransform = lineViewTransform;
			
			pictureViewLines = new GeometryModel3D();
            pictureViewLines.Geometry = mSphere;
            pictureViewLines.Material = Material;
            pictureViewVisuals.Children.Add(pictureViewLines);
			
			// Both views use the same group, so the vertex looks the same in every drawing
			// quality.
			lineViewVisuals = pictureViewVisuals;
			
			pictureViewVisuals.Transform = lineViewTransform.Transform;
        }

        protected override void InitializeClass()
        {
            if (mSphere == null)
            {
                UpdateStaticObjects();
            }
        }

        #endregion // end constructors

        #region Accessors

        public Vertex Vertex
        {
            get
            {
                return mVertex;
            }
        }

        #endregion  // end accessors

        protected override BaseVisual3D.PreferenceData Preferences
        {
            get
            {
                if (mSphere == null)
                {
                    UpdateStaticObjects();
                } 
                return vertexPreferences;
            }
        }

        #region Interface Implementations

		protected override void RefreshGeometry()
		{
			// Reassigned so the sphere rebuilt after a preferences change replaces the old one.
			pictureViewLines.Geometry = mSphere;
			base.RefreshGeometry();
		}

		protected override void SetTransformation(ETGraphicChangeType type = ETGraphicChangeType.Everything)
		{
			base.SetTransformation(type);

            // The position is only updated for Position or Everything changes, and Z is always 0.
            if (type == ETGraphicChangeType.Position || type == ETGraphicChangeType.Everything)
            {
                CurrentTransform.UpdatePosition(mVertex.X, mVertex.Y, 0);
            }
		}

        public override List<GraphicText> Text
        {
            get
            {
                List<GraphicText> ret = new List<GraphicText>();
                // Labels need both the vertex display and the vertex-name display turned on;
                // otherwise the list is empty.
                if (Filters.ModelFilter.Filter.ShowAreaVertices && Filters.ModelFilter.Filter.ShowAreaVertexNames)
                {
                    GraphicText text = new GraphicText();
                    text.Paragraph = new string[] { mVertex.Name };
                    text.Location3D = IXRARIX.UI.Utilities.GeometryUtility.ToMediaPoint3D(mVertex);
                    ret.Add(text);
                }
                return ret;
            }
        }

		public override string FlyOverText
		{
			get
			{
                // X is shown with its unit and Y without, both in the small length unit.
                return "Vertex: " + dataObject.Name + "\n" +
                       " X: " + Unit.show(ETUnit.LENGTH_SMALL_UNIT, Vertex.X, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT) + "\n" +
                       " Y: " + Unit.show(ETUnit.LENGTH_SMALL_UNIT, Vertex.Y, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT);
			}
		}

		#endregion // end interface implementations
    }
}
