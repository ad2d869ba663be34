/*
 * Draws analysis results on a concrete section as WPF 3D visuals, one class for a reinforcing bar
 * result and one for a concrete stress-strain result. Each visual builds its meshes from its
 * result object: the bar as an extruded cross section of its plate boundaries plus a clone of a
 * shared thin line mesh, the concrete as extruded polygons through its mesh points. Results are
 * coloured by writing texture coordinates onto the mesh for the current drawing quality, with u a
 * normalized value clamped to 0.01..0.99 and v fixed at 0.5. The values are kept so a geometry
 * refresh can apply them again. Colour, size and preference data are static, shared by every
 * instance of a class, and rebuilt when BaseGraphics raises its preferences-changed event.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Shapes;
using System.Windows.Media.Media3D;
using Point3D = System.Windows.Media.Media3D.Point3D;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Utilities;
using System.Windows;
using System.Windows.Media;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Units;
using static IXRARIX.ConcreteSection.Filters.ResultFilter;
using static IXRARIX.UI.Graphics.BaseVisual3D;
using IXRARIX.Core.Geometry;
using IXRARIX.ConcreteSection.Management;

namespace IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Results
{
    /// <summary>
    /// Shows one reinforcement result as a bar: an extruded cross section in picture view and a
    /// thin vertical line in line view, both placed at the bar's X and Y and coloured from
    /// per-plate result values.
    /// </summary>
    public class ReinforcementResultVisual : CSBaseVisual3D
    {
        #region Public events
        #endregion

        #region Protected Variables
        /// <summary>
        /// The Line that represents the reinforcing bar.
        /// </summary>
        protected  static MeshGeometry3D ReinforcementLine;
        #endregion
        #region Private Variables

        /// <summary>
        /// Line thickness used for the shared line mesh, set to three times the configured
        /// reinforcement thickness in UpdateStaticObjects.
        /// </summary>
        private static double reinforcementSize;
        /// <summary>
        /// Reinforcement colour read from the program colour preference; both preference brushes
        /// are built from it.
        /// </summary>
        public static Color reactionColor;
        /// <summary>
        /// Shared preference data returned by Preferences for every instance; replaced on each
        /// UpdateStaticObjects call.
        /// </summary>
        private static PreferenceData reactionPreferences;
        /// <summary>
        /// Current result; replaced by UpdateResult, and the source of the plates, names and values
        /// shown.
        /// </summary>
        private ReinforcementResult mResult;

        private Reinforcement mReinforcement;

        /// <summary>
        /// Copy of the normalized per-plate values last given with a brush, so RefreshGeometry can
        /// colour the mesh again; reset to null when the result changes.
        /// </summary>
        private double[] mTextures;

        private double mExtremeValue;

        private ETUnit mExtremeUnit;




        protected double maxMemberDimension;

        /// <summary>
        /// Per-instance flag, so an instance's first InitializeClass or Preferences call builds the
        /// static objects even if no preferences-changed event has been raised yet.
        /// </summary>
        private bool firstTime = true;
        /// <summary>
        /// True only while RefreshGeometry runs, so the Shape branch of SetTransformation keeps the
        /// existing cross section instead of rebuilding it.
        /// </summary>
        private bool refreshing = false;
        #endregion

        #region Constructors and Initializers
        /// <summary>
        /// Subscribing once per type keeps the static colour, preferences and line mesh in step
        /// with preference changes for all instances.
        /// </summary>
        static ReinforcementResultVisual()
        {
            #region Hook up to prefences changed

            BaseGraphics.PreferencesChangedEvent += OnPreferencesChange;
            #endregion
        }

        /// <summary>
        /// Stores the result and its bar; line view gets a line plus offset transform and picture
        /// view only an offset transform, both positioned later by SetTransformation.
        /// </summary>
        public ReinforcementResultVisual(ReinforcementResult rr, GraphicObjectLayer layer)
            : base(rr, VisualObjectType.RESULT_OBJECT, layer)
        {
            mResult = rr;
            mReinforcement = rr.Reinforcement;
            lineViewTransform = new VisualTransform(VisualTransform.ETTransformType.LINE_TRANSFORM | VisualTransform.ETTransformType.OFFSET_TRANSFORM);
            pictureViewTransform = new VisualTransform(VisualTransform.ETTransformType.OFFSET_TRANSFORM);
        }

        /// <summary>
        /// Rebuilds all static drawing objects: colour, preference data with width 2.5, and a line
        /// mesh from the origin one unit along Z. Existing visuals keep the clone they took in
        /// SetupCrossSection until their cross section is rebuilt.
        /// </summary>
        public static void UpdateStaticObjects()
        {
            reactionColor = ProgramColors.ReinforecementColorPreference.ColorValue.ToMediaColor();
            reactionPreferences = new PreferenceData(2.5,
                                                                                  new SolidColorBrush(reactionColor),
                                                                                  new SolidColorBrush(reactionColor));

            reinforcementSize = GraphicSizes.ReinforcementThickness * 3; //fixed value is better then baseline that can change size
            ReinforcementLine = Line(new Point3D(0, 0, 0),
                                   new Point3D(0, 0, 1),
                                   reinforcementSize,
                                   10,
                                   true);
            // Positions and indices of the shared mesh are frozen; each visual works on its own
            // clone.
            ReinforcementLine.Positions.Freeze();
            ReinforcementLine.TriangleIndices.Freeze();
        }

        private static void OnPreferencesChange(object sender, EventArgs args)
        {
            UpdateStaticObjects();
        }
        #region Properties
        /// <summary>
        /// Returns the shared preference data, building the static objects first on this instance's
        /// first access.
        /// </summary>
        protected override PreferenceData Preferences
        {
            get
            {
                if (firstTime)
                {
                    UpdateStaticObjects();
                }
                firstTime = false;

                return reactionPreferences;
            }
        }

        #endregion
        #endregion

        #region Public and Protected Methods
        /// <summary>
        /// Returns the smallest and largest value for one result type, with its unit. Single-value
        /// types give equal min and max; the varied types scan every stress or strain. For example,
        /// stresses {-5, 10, 3} give {-5, 10} in stress units.
        /// </summary>
        private Tuple<double[], ETUnit> GetResultRange(ReinforcementResultType rt)
        {
            ReinforcementResult res = mResult;
            IReadOnlyList<double> values = null;
            ETUnit unit = ETUnit.UNITLESS_UNIT;
            switch (rt)
            {
                case ReinforcementResultType.Force:
                    values = new List<double>() { res.AxialForce };
                    unit = ETUnit.FORCE_UNIT;
                    break;
                case ReinforcementResultType.MaximumStress:
                    values = new List<double>() { res.MaxStress };
                    unit = ETUnit.STRESS_UNIT;
                    break;
                case ReinforcementResultType.MinimumStress:
                    values = new List<double>() { res.MinStress }; unit = ETUnit.STRESS_UNIT;
                    break;
                case ReinforcementResultType.AverageStress:
                    unit = ETUnit.STRESS_UNIT;
                    values = new List<double>() { res.AverageStress };
                    break;
                case ReinforcementResultType.VariedStress:
                    values = res.Stresses.ToList();
                    unit = ETUnit.STRESS_UNIT;
                    break;
                case ReinforcementResultType.MaximumStrain:
                    values = new List<double>() { res.MaxStrain }; unit = ETUnit.UNITLESS_UNIT;
                    break;
                case ReinforcementResultType.MinimumStrain:
                    values = new List<double>() { res.MinStrain }; unit = ETUnit.UNITLESS_UNIT;
                    break;
                case ReinforcementResultType.AverageStrain:
                    values = new List<double>() { res.AverageStrain }; unit = ETUnit.UNITLESS_UNIT;
                    break;
                case ReinforcementResultType.VariedStrain:
                    values = res.Strains.ToList(); unit = ETUnit.UNITLESS_UNIT;
                    break;
            }
            // Seeds are the opposite extremes so the first value replaces both; an empty list
            // returns them unchanged, MaxValue as min and MinValue as max.
            double[] result = new double[] { double.MaxValue, double.MinValue }; //first for min, and second for max
            foreach (double value in values)
            {
                result[0] = Math.Min(result[0], value);
                result[1] = Math.Max(result[1], value);
            }
            return Tuple.Create(result, unit);
        }

        /// <summary>
        /// Same one-time static setup as the Preferences getter, run from the base class
        /// initialization.
        /// </summary>
        protected override void InitializeClass()
        {
            if (firstTime)
            {
                UpdateStaticObjects();
            }
            firstTime = false;
        }

        /// <summary>
        /// Builds both meshes at the bar: sets the model offset to its X and Y on the z = 0 plane,
        /// extrudes every plate's boundary corners as one polygon each, and gives line view a fresh
        /// clone of the static line.
        /// </summary>
        private void SetupCrossSection()
        {
            modelOffset.X = mReinforcement.X;
            modelOffset.Y = mReinforcement.Y;
            modelOffset.Z = 0.0f; //this is plane, fix it to xy plane

            if(this.pictureViewObject == null)
            {
                this.pictureViewObject = new GeometryModel3D();
            }
            var Curve = new List<List<System.Windows.Point>>();
            foreach (RebarResult bar in mResult.PlateResults)
            {
                var points = new List<System.Windows.Point>();
                foreach (IPoint3D corner in bar.Plate.Boundary.CornerPoints)
                {
                    // Corners are stored relative to the offset, so the offset transform puts the
                    // mesh back at the bar position.
                    points.Add(new System.Windows.Point(corner.X - this.modelOffset.X, corner.Y - this.modelOffset.Y));
                }
                Curve.Add(points);
            }
            var meshGeometry = CreateExtrudedMeshGeometry(Curve, new List<List<System.Windows.Point>>(), true);
            this.pictureViewObject.Geometry = meshGeometry;
            this.pictureViewObject.Material = this.Material;
            this.pictureViewObject.Transform = this.pictureViewTransform.Transform;
            // Clearing before adding keeps exactly one model in each group, which SetTexture
            // relies on by reading Children[0] in line view.
            this.pictureViewVisuals.Children.Clear();
            this.pictureViewVisuals.Children.Add(this.pictureViewObject);
            var line = new GeometryModel3D();
            this.lineViewVisuals.Children.Clear();
            // Cloning gives this visual its own mesh, so the texture coordinates SetTexture writes
            // do not land on the static mesh shared by every instance.
            line.Geometry = ReinforcementLine.Clone();
            line.Transform = this.lineViewTransform.Transform;
            this.lineViewVisuals.Children.Add(line);
            this.ClearPixelTransformations();
        }

        /// <summary>
        /// Refreshes position and appearance without rebuilding the cross section, then colours it
        /// again when values and a gradient brush are both present.
        /// </summary>
        protected override void RefreshGeometry()
        {
            refreshing = true;
            base.RefreshGeometry();
            SetTransformation(ETGraphicChangeType.Everything);

            if (mTextures != null && mGradientBrush != null)
            {
                SetTexture(mTextures, null);
            }
            refreshing = false;
        }

        /// <summary>
        /// Fixed bar length used to place the line and the label, independent of section size.
        /// </summary>
        private double ReinforcementLength
        {
            get
            {
                return 3;
            }
        }

        /// <summary>
        /// Everything runs the Shape and Position steps in that order through recursive calls; any
        /// other type runs just its own step.
        /// </summary>
        protected override void SetTransformation(ETGraphicChangeType type = ETGraphicChangeType.Everything)
        {
            this.Transform.Freeze();
            base.SetTransformation(type);

            //determine each type
            if (type == ETGraphicChangeType.Everything)
            {
                SetTransformation(ETGraphicChangeType.Shape);
                SetTransformation(ETGraphicChangeType.Position);
            }
            else
            {
                switch (type)
                {
                    case ETGraphicChangeType.Position:
                        {
                            #region Line View Update
                            // The line is centred on the offset point: with offset z = 0 and
                            // length 3 it runs from z = -1.5 to z = 1.5.
                            var line1 = new Point3D(modelOffset.X, modelOffset.Y, modelOffset.Z - (ReinforcementLength / 2.0));
                            var line2 = new Point3D(modelOffset.X, modelOffset.Y, modelOffset.Z + (ReinforcementLength / 2.0));

                            var lineVector = new IXRARIX.Core.Geometry.Vector3D(0, 1, 0);
                            lineViewTransform.UpdateLineLocation(line1, line2, lineVector);
                            #endregion Line View Update

                            #region Picture View Update
                            // Picture view is placed from the same line as line view, so both stay
                            // aligned.
                            pictureViewTransform.UpdateLineLocation(line1, line2, lineVector);
                            #endregion Picture View Update

                            break;
                        }
                    case ETGraphicChangeType.Shape:
                        // The extruded cross section and the cloned thin line are built together in
                        // every quality, since line view shows and colours the line.
                        if (refreshing==false)
                        {
                            SetupCrossSection();
                        }
                        break;
                }
            }
        }

        public override void Update()
        {
            base.Update();
        }

        /// <summary>
        /// Only a ReinforcementResult is taken; any other result leaves the visual unchanged.
        /// Stored values are cleared so the refresh does not colour the new plates with the old
        /// ones.
        /// </summary>
        public void UpdateResult(Result r)
        {
            if ((r as ReinforcementResult) != null) //may not have this result
            {
                mResult = (ReinforcementResult)r;
                dataObject = mResult;
                mTextures = null;
                // The cross section is rebuilt for the new plates here, since RefreshGeometry keeps
                // the existing mesh.
                SetTransformation(ETGraphicChangeType.Shape);
                RefreshGeometry();
            }
        }

        /// <summary>
        /// Colours the bar from one normalized value per plate; a count other than the plate count
        /// returns without change. With a brush, values are copied into mTextures and the brush is
        /// swapped in at the end. Without one, the values already stored in mTextures are drawn,
        /// which is how RefreshGeometry reapplies them.
        /// </summary>
        public void SetTexture(double[] values, Brush brush = null)
        {
            if (values.Length != mResult.PlateResults.Count)
            {
                return;
                
            }

            if (brush != null)
            {
                mTextures = new double[values.Length];
                for (int i = 0; i < values.Length; i++)
                {
                    mTextures[i] = values[i];
                }
            }
            if (this.DrawingQuality == GraphicObjectLayer.DrawingQualityType.PICTURE_VIEW_QUALITY) //boxy
            {
                MeshGeometry3D plateMesh = pictureViewObject.Geometry as MeshGeometry3D;
                if (values.Length == mResult.PlateResults.Count && plateMesh != null)
                {
                    // Each plate gets twelve identical coordinates, so the whole plate takes one
                    // colour; values {0.005, 0.5, 1.2} become 0.01, 0.5 and 0.99.
                    plateMesh.TextureCoordinates = new PointCollection();
                    for (int i = 0; i < values.Length; i++)
                    {
                        double value = mTextures[i];
                        //some special case for group reinforcement that have no value at some zoom level
                        if (value < 0.01)
                        {
                            value = 0.01d;
                        }
                        else if (value > 0.99)
                        {
                            value = 0.99d;
                        }

                        var point = new Point(value, 0.5);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                        plateMesh.TextureCoordinates.Add(point);
                    }
                }
            }
            else //thin line
            {

                // Line view shows a single colour: the average of all stored plate values, clamped
                // the same way and written to every position; {0.2, 0.4} gives 0.3.
                GeometryModel3D geomModel = lineViewVisuals.Children[0] as GeometryModel3D;
                if (geomModel == null)
                    return;

                MeshGeometry3D bar = geomModel.Geometry as MeshGeometry3D;
                if (bar == null)
                    return;
                int positionCount = bar.Positions.Count;

                // Scaled value is always the average
                double scaledValue = mTextures.Average();
                //some special case for group reinforcement that have no value at some zoom level
                if (scaledValue < 0.01)
                {
                    scaledValue = 0.01d;
                }
                else if (scaledValue > 0.99)
                {
                    scaledValue = 0.99d;
                }


                // Setup texture coordinated
                bar.TextureCoordinates = new PointCollection();
                for (int i = 0; i < positionCount; i++)
                {
                    var point = new Point(scaledValue, 0.5);
                    bar.TextureCoordinates.Add(point);
                }

            }
            if (brush != null)
            {
                ReplaceNormalBrush(brush);
            }
        }

        /// <summary>
        /// Stores a maximum value and its unit.
        /// </summary>
        public void SetExtreme(double max, ETUnit unit)
        {
            mExtremeUnit = unit;
            mExtremeValue = max;
        }

        /// <summary>
        /// Returns one label placed halfway between the bar location and a point
        /// ReinforcementLength lower in Z, pointing along -Z. A bar at z = 0 puts it at z = -1.5. A
        /// paragraph is added only when labels are on and a result type is chosen.
        /// </summary>
        public override List<GraphicText> Text
        {
            get
            {
                var result = new List<GraphicText>();
                var text = new GraphicText();
                List<String> paragraphs = new List<string>();
                text.Vector = new IXRARIX.Core.Geometry.Vector3D(0, 0, -1); //always hoiz
                Point3D barlocation = mReinforcement.ToMediaPoint3D();
                var btm = new Point3D(barlocation.X, barlocation.Y, barlocation.Z);
                btm.Z -= ReinforcementLength;  //this is actually the top 
                var center = new Point3D((barlocation.X + btm.X) / 2, (barlocation.Y + btm.Y) / 2, (barlocation.Z + btm.Z) / 2);
                
                if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.PICTURE_VIEW_QUALITY)
                {
                    // Spacing follows member size in picture view and the preference pixel size on
                    // screen otherwise.
                    text.LineSpacing = maxMemberDimension * 1.5;
                }
                else
                {
                    text.LineSpacing = this.Preferences.PixelSize * BaseGraphics.PixelSize * 2f;
                }
                text.Location3D = center;

                if (Filters.ResultFilter.Filter.ReinforcementResultLabels )
                {
                    var type = Filters.ResultFilter.Filter.ReinforcementResult;
                    if (type != ReinforcementResultType.None)
                    {
                        (double[] values, ETUnit unit) = GetResultRange(type);
                        // Equal min and max print once; otherwise both print as "min -> max".
                        String line = DoubleUtility.Equals(values[0], values[1]) ? 
                              show(values[0]) : show(values[0]) + " -> " + show(values[1]);
                        String show(double x) => Unit.show(unit, x, ETUnitFormat.NICE_UNIT, -1,ETShowUnit.SHOW_UNIT);
                        paragraphs.Add(line);
                    }
                }

                text.Paragraph = paragraphs.ToArray();
                result.Add(text);
                return result;
            }
        }

        /// <summary>
        /// Lists every result type except None with its display key, found by matching the type in
        /// the converter's value list and reading the key at the same index. Types whose min and
        /// max are both zero are left out; others show one value or "min --&gt; max".
        /// </summary>
        public override string FlyOverText
        {
            get
            {
                String result = "Reinforcement: " + mResult.Name;
                foreach (ReinforcementResultType rt in Enum.GetValues(typeof(ReinforcementResultType)))
                {
                    if (rt == ReinforcementResultType.None)
                    {
                        continue;
                    }
                    int index = mReinforcementResultConverter.Values.ToList().IndexOf(rt);
                    String typeKey = mReinforcementResultConverter.Keys.ToList()[index];
                    (double[] values, ETUnit unit) = GetResultRange(rt);
                    if (!(DoubleUtility.IsZero(values[0]) && DoubleUtility.IsZero(values[1])))
                    {
                        if (DoubleUtility.Equals(values[0], values[1]))
                        {
                            result += "\n " + typeKey + ": " + Unit.show(unit, values[0], ETUnitFormat.NICE_UNIT, -1,ETShowUnit.SHOW_UNIT);
                        }
                        else
                        {
                            string minStr = Unit.show(unit, values[0], ETUnitFormat.NICE_UNIT, -1,ETShowUnit.SHOW_UNIT);
                            string maxStr = Unit.show(unit, values[1], ETUnitFormat.NICE_UNIT, -1,ETShowUnit.SHOW_UNIT);
                            result += "\n " + typeKey + ": " + minStr + " --> " + maxStr;
                        }
                    }
                }
                return result;
            }
        }

        /// <summary>
        /// The highlight argument is not passed on; the base always gets false.
        /// </summary>
        public override void SetMaterial(bool highlight = false)
        {
            base.SetMaterial(false);
        }
        #endregion
    }

    /// <summary>
    /// Shows a concrete stress-strain result as extruded polygons, one per mesh result. Three
    /// values per mesh result colour its vertices, and the fly-over text reports the mesh point
    /// nearest the last hit point.
    /// </summary>
    public class ConcreteResultVisual : CSBaseVisual3D
    {
        /// <summary>
        /// Starts at -1 so any value below 1 means the static objects are not built yet;
        /// InitializeClass and Preferences test it.
        /// </summary>
        public static int concreteSize = -1;
        public static Color concreteColor;
        protected static PreferenceData concretePreferences;
        private ConcreteResult mResult;

        /// <summary>
        /// Clamped copy of the values last given with a brush; three values per mesh result.
        /// RefreshGeometry reapplies them.
        /// </summary>
        private double[] mTextures;

        /// <summary>
        /// Last point set by SetHitPoint; FlyOverText looks up results nearest to it, and it stays
        /// at the origin until first set.
        /// </summary>
        private Point3D mHitPoint;

        private static void OnPreferencesChange(object sender, EventArgs args)
        {
            UpdateStaticObjects();
        }

        static ConcreteResultVisual()
        {
            BaseGraphics.PreferencesChangedEvent += OnPreferencesChange;
        }
        
        /// <summary>
        /// Rebuilds shared size, colour and preference data from the plate thickness and meshed
        /// plate colour settings.
        /// </summary>
        public static void UpdateStaticObjects()
        {
            concreteSize = GraphicSizes.PlateThickness;
            concreteColor = ProgramColors.MeshedPlateColorPreference.ColorValue.ToMediaColor();
            concretePreferences = new PreferenceData(concreteSize,
                                                                              new SolidColorBrush(concreteColor),
                                                                              new SolidColorBrush(concreteColor), 0.8);
        }
        /// <summary>
        /// Picture and line view share one transform object and get fresh groups; geometry is built
        /// at once, so the transform is set first inside RefreshGeometry.
        /// </summary>
        public ConcreteResultVisual(ConcreteResult pr, GraphicObjectLayer layer)
            : base(pr, VisualObjectType.RESULT_OBJECT, layer)
        {
            mResult = pr;
            pictureViewTransform = new VisualTransform(VisualTransform.ETTransformType.SHAPE_LINE_TRANSFORM | VisualTransform.ETTransformType.OFFSET_TRANSFORM);
            lineViewTransform = pictureViewTransform;
            lineViewVisuals = new Model3DGroup();
            pictureViewVisuals = new Model3DGroup();

            RefreshGeometry();
        }

        protected override void InitializeClass()
        {
            if (concreteSize < 1)
            {
                UpdateStaticObjects();
            }
        }

        protected override PreferenceData Preferences
        {
            get
            {
                if (concreteSize < 1)
                {
                    UpdateStaticObjects();
                }
                return concretePreferences;
            }
        }

        /// <summary>
        /// Clearing both groups makes SetupVisuals build new meshes, since it only builds a mesh
        /// that is missing from its group.
        /// </summary>
        public void UpdateResult(Result r)
        {
            if ((r as ConcreteResult) != null) //may not have this result
            {
                mResult = (ConcreteResult)r;
                dataObject = mResult;

                pictureViewVisuals.Children.Clear();
                lineViewVisuals.Children.Clear();
                mTextures = null;
                RefreshGeometry();
            }
        }

        public ConcreteResult Result
        {
            get { return mResult; }
        }

        /// <summary>
        /// Builds each view's mesh only when it is missing or no longer in its group, so repeated
        /// refreshes keep existing meshes and their texture coordinates. Points of every mesh
        /// result become one polygon, taken relative to the model offset.
        /// </summary>
        protected void SetupVisuals()
        {
            if (lineViewPlane == null || !lineViewVisuals.Children.Contains(lineViewPlane))
            {

                var Curve = new List<List<System.Windows.Point>>();
                foreach (ConcreteMeshResult meshResult in mResult.StressStrain)
                {
                    var points = new List<System.Windows.Point>();
                    ConcreteMeshResult seg = meshResult;
                    foreach (StressStrain pt in seg.Points)
                    {
                        points.Add(new System.Windows.Point(pt.X - modelOffset.X, pt.Y - modelOffset.Y));
                    }
                    Curve.Add(points);
                }
                // Line view uses a different extrusion argument than picture view and carries the
                // shared transform on its group.
                MeshGeometry3D meshGeometry3d = CreateExtrudedMeshGeometry(Curve, new List<List<System.Windows.Point>>(),true,0.1);
                lineViewPlane = new GeometryModel3D();
                lineViewPlane.Geometry = meshGeometry3d;
                lineViewPlane.Material = Material;
                lineViewVisuals.Children.Clear();
                lineViewVisuals.Children.Add(lineViewPlane);
                lineViewVisuals.Transform = lineViewTransform.Transform;
                // Relies on RefreshGeometry having set the transform before this runs.
                Debugging.AssertCondition(this.CurrentTransform.HasBeenSet, "Bad Transform");
            }
            if (pictureViewObject == null || !pictureViewVisuals.Children.Contains(pictureViewObject))
            {
                var Curve = new List<List<System.Windows.Point>>();
                foreach (ConcreteMeshResult meshResult in mResult.StressStrain)
                {
                    var points = new List<System.Windows.Point>();
                    ConcreteMeshResult seg = meshResult;
                    foreach (StressStrain pt in seg.Points)
                    {
                        points.Add(new System.Windows.Point(pt.X - modelOffset.X, pt.Y - modelOffset.Y));
                    }
                    Curve.Add(points);
                }
                MeshGeometry3D meshGeometry3d = CreateExtrudedMeshGeometry(Curve, new List<List<System.Windows.Point>>(), true, -2.0);
                pictureViewObject = new GeometryModel3D();
                pictureViewObject.Geometry = meshGeometry3d;
                pictureViewObject.Material = Material;
                pictureViewVisuals.Children.Clear();
                pictureViewVisuals.Children.Add(pictureViewObject);
            }
        }

        /// <summary>
        /// Order matters: the transform is set before SetupVisuals, which asserts it and copies it
        /// onto the line-view group; stored values are applied again last.
        /// </summary>
        protected override void RefreshGeometry()
        {
            if (!CurrentTransform.HasBeenSet)
            {
                SetTransformation(ETGraphicChangeType.Everything);
            }

            SetupVisuals();
            base.RefreshGeometry();
            if (mTextures != null && mGradientBrush != null)
            {
                SetTexture(mTextures, null);
            }
        }

        /// <summary>
        /// Values given with a brush are clamped to 0.01..0.99 as they are copied; 1.3 becomes
        /// 0.99. Without a brush the stored mTextures are drawn. The list must hold three values
        /// per mesh result.
        /// </summary>
        public void SetTexture(double[] values, Brush brush = null)
        {
            if (brush != null)
            {
                mTextures = new double[values.Length];
                for (int i = 0; i < values.Length; i++)
                {
                    mTextures[i] = values[i];
                    if (mTextures[i] < 0.01)
                    {
                        mTextures[i] = 0.01;
                    }
                    else if (mTextures[i] > 0.99)
                    {
                        mTextures[i] = 0.99;
                    }
                }
            }

            if (this.DrawingQuality == GraphicObjectLayer.DrawingQualityType.PICTURE_VIEW_QUALITY) //boxy
            {
                if (pictureViewVisuals.Children.Count < 1)
                {
                    return;
                }
                if (pictureViewObject.Geometry == null) return;
                MeshGeometry3D plateMesh = (MeshGeometry3D)pictureViewObject.Geometry;
                if (plateMesh == null) return;
                PointCollection texcords = new System.Windows.Media.PointCollection();
                int plateCount = mResult.StressStrain.Count;
                // For mesh result i, values 3i, 3i+1 and 3i+2 are written as a repeating triple
                // four times, twelve coordinates per mesh result; the assertion checks this
                // against the mesh's position count.
                for (int i = 0; i < plateCount; i++)
                {
                    Point tex1 = new System.Windows.Point(mTextures[i * 3], 0.5);
                    Point tex2 = new System.Windows.Point(mTextures[i * 3 + 1], 0.5);
                    Point tex3 = new System.Windows.Point(mTextures[i * 3 + 2], 0.5);

                    //other items are mostly line points
                    for (int lp = 0; lp < 4; lp++)
                    {
                        texcords.Add(tex1);
                        texcords.Add(tex2);
                        texcords.Add(tex3);
                    }
                }
                Debugging.AssertCondition(texcords.Count == plateMesh.Positions.Count, "texture count not matching");
                plateMesh.TextureCoordinates = texcords;
            }
            else //thin line
            {
                // Line view fills its own mesh with the same per-vertex pattern as picture view.
                if (lineViewPlane.Geometry == null) return;
                MeshGeometry3D concreteMesh = (MeshGeometry3D)lineViewPlane.Geometry;
                if (concreteMesh == null) return;
                PointCollection texcords = new System.Windows.Media.PointCollection();
                int concreteCount = mResult.StressStrain.Count;
                for (int i = 0; i < concreteCount; i++)
                {
                    Point tex1 = new System.Windows.Point(mTextures[i * 3], 0.5);
                    Point tex2 = new System.Windows.Point(mTextures[i * 3 + 1], 0.5);
                    Point tex3 = new System.Windows.Point(mTextures[i * 3 + 2], 0.5);

                    //other items are mostly line points
                    for (int lp = 0; lp < 4; lp++)
                    {
                        texcords.Add(tex1);
                        texcords.Add(tex2);
                        texcords.Add(tex3);
                    }
                }
                Debugging.AssertCondition(texcords.Count == concreteMesh.Positions.Count, "texture count not matching");
                concreteMesh.TextureCoordinates = texcords;
            }
            if (brush != null)
            {
                ReplaceNormalBrush(brush);
            }
        }

        /// <summary>
        /// Sets the point used by FlyOverText to pick the nearest mesh point.
        /// </summary>
        public void SetHitPoint(Point3D point)
        {
            mHitPoint = point;
        }

        /// <summary>
        /// Picks the mesh point that Closest returns for the hit point across all mesh results,
        /// then prints each result type except None for that point. Values below 0.00001, negatives
        /// included, use scientific notation; others use format 0.
        /// </summary>
        public override string FlyOverText
        {
            get
            {
                String result = "Concrete Result:";
                StressStrain pt = mResult.StressStrain.SelectMany(x => x.Points).ToList().Closest(mHitPoint.ToIXRARIXPoint3D());
                foreach (ConcreteResultType rt in Enum.GetValues(typeof(ConcreteResultType)))
                {
                    if (rt == ConcreteResultType.None)
                    {
                        continue;
                    }
                    int index = mConcreteResultConverter.Values.ToList().IndexOf(rt);
                    String typeKey = mConcreteResultConverter.Keys.ToList()[index];


                    (double value, ETUnit unit) = GetResult(rt,pt);
                    ETUnitFormat format = value < 0.00001 ? ETUnitFormat.SCIENTIFIC_NOTATION : 0;
                    string averageStr = Unit.show(unit, value,format,-1,ETShowUnit.SHOW_UNIT);
                    result += "\n " + typeKey + ": " + averageStr;
                }

                return result;
            }
        }

        /// <summary>
        /// Maps a result type to the point's strain (unitless) or stress (stress units); None and
        /// any other type throw.
        /// </summary>
        private static Tuple<double,ETUnit> GetResult(ConcreteResultType rt,StressStrain pt)
        {
            switch (rt)
            {
                case ConcreteResultType.Strain:
                    return Tuple.Create(pt.Strain,ETUnit.UNITLESS_UNIT);
                case ConcreteResultType.Stress:
                    return Tuple.Create(pt.Stress,ETUnit.STRESS_UNIT);
                case ConcreteResultType.None:
                default:
                    throw new IXRARIXException("Add new ResultFilter.ConcreteResultType?");
            }
        }

        /// <summary>
        /// The highlight argument is not passed on; the base always gets false.
        /// </summary>
        public override void SetMaterial(bool highlight = false)
        {
            base.SetMaterial(false);
        }
    }
}
