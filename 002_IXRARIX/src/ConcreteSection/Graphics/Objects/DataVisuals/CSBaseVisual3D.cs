/*
 * Serves as the abstract base for concrete-section 3D visuals and decides their visibility, color,
 * material and displacement scale through either the model filter or the result filter, depending
 * on ObjectType. The static constructor loads the preference colors and sizes into shared static
 * fields and reloads them whenever a preference changes. Visibility combines the filter check, the
 * layer check and the active view mode. Loads must also belong to the visible service case, and
 * results to the visible result case.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using IXRARIX.UI.Filters;
using IXRARIX.UI.Graphics;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Utilities;

using IXRARIX.Data;

using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Graphics.Layers.Results;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Management;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model;

namespace IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals
{
    public abstract class CSBaseVisual3D : BaseVisual3D
    {
        //This Model Offset is used to draw Load and Observation Visuals "AWAY" from the Plane
        // they are drawn upon.  If the Model3Ds are drawn ON the planes, we get AWFUL Z-issues
        protected Vector3D modelOffset;

        //Call when we upate our colors from the main Preference Menu
        private static void UpdatePreferenceSizes()
        {
            // Preference colors are converted to media colors and stored in the shared static
            // fields that every visual reads.
            selectedMaterialColor = ProgramColors.SelectedMaterialColorPreference.ColorValue.ToMediaColor();
            highlightedColor = ProgramColors.HighlightedColorPreference.ColorValue.ToMediaColor();
            adornerColor = ProgramColors.AdornerColorPreference.ColorValue.ToMediaColor();

            AdornerPixelSize = GraphicSizes.AdornerSize;
            loadArrowPixelLength = GraphicSizes.LoadArrowLength;
            loadArrowPixelLineThickness = GraphicSizes.LoadArrowThickness;
            // Runs after all assignments above so the shared static objects are rebuilt from the
            // new colors and sizes.
            UpdateStaticObjects();
        }

        static CSBaseVisual3D()
        {
            // The handler ignores sender and prefType, so any preference change reloads every
            // color and size.
            ProgramPreferences.PreferenceChanged += (object sender, string prefType) =>
            {
                UpdatePreferenceSizes();
            };

            // Initial load, so the static fields hold preference values before any instance draws.
            UpdatePreferenceSizes();
        }

        public CSBaseVisual3D(BaseData o, VisualObjectType type, GraphicObjectLayer layer) :
            base(o, type, layer)
        {

        }

        /// <summary>
        /// Both lengths are ignored, so the arrow count never scales with load length and is always
        /// maximumLoadArrowCount.
        /// </summary>
        public override int loadArrowCount(double loadLength, double loadArrowLength)
        {
	        return maximumLoadArrowCount;
        }

        protected override double DisplacementAmplificationFactor
        {
            get
            {
                // Displacements are drawn at true scale (factor 1) only on layers whose parent is
                // ResultLayers. Model layers and detached layers get 0, which hides the
                // displacement.
                if (myLayer == null || myLayer.Parent == null) { return 0; }

                if (myLayer.Parent is ResultLayers) { return 1; }

                return 0;
            }
        }

        /// <summary>
        /// Returns true only when this is a ColumnLineVisual whose HandleHighlight accepted mat,
        /// which tells the caller to skip normal drawing. If the highlight was not handled and
        /// setMaterial is true, mat becomes myMaterial for normal drawing. Visuals of other types
        /// return false and leave myMaterial unchanged.
        /// </summary>
        bool HandleColumnLineHighlight(DiffuseMaterial mat, bool setMaterial)
        {
            var viz = this as ColumnLineVisual;
            if (viz == null) { return false; }

            if (!viz.HandleHighlight(mat))
            {
                if (setMaterial)
                {
                    myMaterial = mat;
                }
                return false; //If it wasn't handled by the columnlinevisual, process the drawing normally
            }
            else
            {
                return true; //Otherwise, return true so we don't do any other drawing
            }
        }

        public override IBaseFilter Filter
        {
            get
            {
                switch (ObjectType)
                {
                    case VisualObjectType.MODEL_OBJECT:
                        return ModelFilter.Filter;
                    case VisualObjectType.RESULT_OBJECT:
                        return ResultFilter.Filter;
                    default:
                        // An unexpected object type is flagged through the assertion and then
                        // falls back to the model filter.
                        Debugging.AssertCondition(false, "Fitler");
                        return ModelFilter.Filter;
                }

            }
        }

        //Drawing Related
        protected override Brush DrawingBrush //Normal properties to be overriden
        {
            get
            {
                // Uses the model filter's color mode unless this is a result object, which uses
                // the result filter's mode.
                var filterType = ModelFilter.Filter.ColorMode;
                if (ObjectType == VisualObjectType.RESULT_OBJECT) { filterType = ResultFilter.Filter.ColorMode; }

                switch (filterType)
                {
                    case ColorMode.Default_Colors:
                        // In default color mode, line-view quality uses the line brush and every
                        // other quality uses the normal brush.
                        if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.LINE_VIEW_QUALITY)
                        {
                            return Preferences.LineBrush;
                        }
                        else
                        {
                            return Preferences.NormalBrush;
                        }
                    case ColorMode.Material_Colors:
                        // Material color mode falls back to the normal brush when no material
                        // brush is set.
                        if (Preferences.MaterialBrush != null) { return Preferences.MaterialBrush; }
                        return Preferences.NormalBrush;

                    case ColorMode.Name_Colors:
                    default:
                        return Preferences.NormalBrush;
                }
            }
        }

        public override bool CurrentlyVisible
        {
            get
            {
                // Objects that fail the filter or sit on a hidden layer are hidden. Object types
                // other than model and result also end at false.
                if (FilterVisible && IsLayerVisible(myLayer))
                {

                    switch (ObjectType)
                    {
                        case VisualObjectType.MODEL_OBJECT:
                            if (GraphicsViewport.ActiveViewType != CSGraphicMode.Model) { return false; }

                            // Non-load model objects are visible in model view. A Load is shown
                            // only when its Parent is the filter's visible service case.
                            Load model_load = dataObject as Load;
                            return model_load == null || model_load.Parent == ModelFilter.Filter.VisibleServiceCase;
                        case VisualObjectType.RESULT_OBJECT:
                            if (GraphicsViewport.ActiveViewType != CSGraphicMode.Results) { return false; }

                            Result res = dataObject as Result;
                            if (res != null)
                            {
                                // Finding a result's case needs an open project. Without one,
                                // res_case is null and the result is hidden. Non-Result objects in
                                // results view stay visible.
                                ResultCase res_case = Controller.IsProjectOpen ?
                                    Controller.Project.FindCase(res) : null;

                                return res_case != null && res_case == ResultFilter.Filter.VisibleResultCase;
                            }
                            return true;
                    }
                }

                return false;
            }
        }

        public override bool FilterVisible
        {
            get
            {
                switch (ObjectType)
                {
                    case VisualObjectType.MODEL_OBJECT:
                        return ModelFilter.Filter.Visible(dataObject);
                    case VisualObjectType.RESULT_OBJECT:
                        return ResultFilter.Filter.Visible(dataObject);
                    default:
                        // Other object types pass this check, but CurrentlyVisible still returns
                        // false for them.
                        return true;
                }
            }
        }

        /// <summary>
        /// Recurses through Model3DGroup children so every leaf GeometryModel3D is reached.
        /// </summary>
        protected override void AssignMaterial(Model3D m3)
        {
            if (m3 is Model3DGroup)
            {
                foreach (Model3D m3_current in (m3 as Model3DGroup).Children)
                {
                    AssignMaterial(m3_current);
                }
            }
            else if (m3 is GeometryModel3D)
            {
                GeometryModel3D geom = m3 as GeometryModel3D;
                // A material is replaced only when it is missing or frozen, so an existing
                // unfrozen material is kept. A frozen geometry cannot be modified and is skipped.
                // The reference check avoids reassigning the same material.
                if (geom.Material == null || geom.Material.IsFrozen)
                {
                    if (geom.IsFrozen == false && geom.Material != myMaterial)
                    {
                        geom.Material = myMaterial;
                    }
                }
            }
        }

        public override bool DrawLoadsAway { get { return true; } }

        public override GraphicQuality ModelDrawingQuality
        {
            get
            {
                return ModelFilter.Filter.DrawingQuality;
            }
        }

        protected override Point GetTextCanvasPoint(Point3D pt)
        {
            // Projects the 3D point to 2D text-canvas coordinates through the graphic controller
            // in the main window's tabbed frame.
            return (Application.Current.MainWindow as MainWindow).TabbedWindowFrame.GraphicController.GetTextCanvasPoint(pt);
        }

        //Because we have TWO graphic modes, we need to return our subtype so that
        // graphics can be properly transfromed and textblocks read in our GraphicsViewport3D
        // GraphicsViewport3D.ActiveViewType is project based, not fixed so we return it here instead
        public override GraphicMode ActiveViewType
		{
			get
			{
				// Maps the project's active view type to a GraphicMode and falls back to Model
				// when there is no mapping.
				if (GraphicsViewport.GetGraphicMode(GraphicsViewport.ActiveViewType).HasValue)
				{
					return GraphicsViewport.GetGraphicMode(GraphicsViewport.ActiveViewType).Value;
				}
				else
				{
                    return GraphicMode.Model;
				}
			}
		}

        /// <summary>
        /// Only Area data objects report snap points.
        /// </summary>
        protected override bool HaveSnapPoints => dataObject is Area;
    }
}
