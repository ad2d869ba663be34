/*
 * Builds a 3D display of the project's meshed plates. DrawMeshedAndSlab and CreateMeshedPlates run
 * on the GUI thread, copy the mesh elements out of the project, and hand them to DoDrawingWork on
 * the thread pool. DoDrawingWork turns each element into a polygon and merges them all into one
 * frozen MeshGeometry3D, stored in mResults once the await completes. UpdateContent then builds a
 * line-view model from that geometry and a picture-view copy flattened to one height, and shows
 * the one that matches the drawing quality. mCancelSource and mNeedsToRestart make sure only one
 * run is in flight at a time. A request that arrives during a run cancels it, and the run's
 * continuation then starts a fresh one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Point3D = System.Windows.Media.Media3D.Point3D;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Structure;
using static IXRARIX.ConcreteSection.Filters.ModelFilter;
using IXRARIX.ConcreteSection.Management;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.UI;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Utilities;

namespace IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model
{
    /// <summary>
    /// This class will handle all the display logic for the Meshed plate data object class.
    /// </summary>
    public class MeshedPlateVisuals : CSBaseVisual3D
    {
        #region Static and Const Fields

        // for drawing meshed plates lines
        public static int supportSize;
        public static int supportArrowPixelLineThickness;

        // mesh colors
        public static Color meshColor;
        public static Color meshSupportColor;

        /// <summary>
        /// Opacity handed to the mesh PreferenceData in the static constructor and in
        /// UpdateStaticObjects.
        /// </summary>
        public static double meshOpacity = 1;

        #endregion  // end static and const fields

        #region Members

        /// <summary>
        /// Non-null exactly while a drawing run is in flight. CreateMeshedPlates checks it to avoid
        /// two concurrent runs and clears it once the awaited task finishes.
        /// </summary>
        private CancellationTokenSource mCancelSource = null;
        /// <summary>
        /// Set when a draw request arrives during a run. When the cancelled run resumes, it calls
        /// CreateMeshedPlates again instead of deleting the visuals.
        /// </summary>
        private bool mNeedsToRestart = false;

        // this is the home ID of the thread that does all graphics operations
        readonly private int mHomeID;

        // results of the drawing task in the thread pool
        private DrawingResults mResults = new DrawingResults();

        #endregion // end members

        #region Static Methods

        /// <summary>
        /// Shared by every instance. When the static constructor builds it, meshColor still holds
        /// the default Color value, until UpdateStaticObjects fills in real colours.
        /// </summary>
        private static BaseVisual3D.PreferenceData meshPreferences;
        private static BaseVisual3D.PreferenceData supportPreferences;
        /// <summary>
        /// Checked by InitializeClass and Preferences to decide whether to refresh the statics;
        /// both reset it to false after the check.
        /// </summary>
        bool needsUpdate;
        /// <summary>
        /// Subscribes to the preferences event.
        /// </summary>
        static MeshedPlateVisuals()
        {
            meshPreferences = new IXRARIX.UI.Graphics.BaseVisual3D.PreferenceData(2.0,
                                                                                new System.Windows.Media.SolidColorBrush(meshColor),
                                                                                new System.Windows.Media.SolidColorBrush(meshColor),
                                                                                meshOpacity);

            supportPreferences = new IXRARIX.UI.Graphics.BaseVisual3D.PreferenceData(2.0,
                                                                                new System.Windows.Media.SolidColorBrush(meshSupportColor),
                                                                                new System.Windows.Media.SolidColorBrush(meshSupportColor),
                                                                                1.0);
            // Static subscription, made once per type, so every preferences change rebuilds the
            // shared mesh preferences.
            IXRARIX.UI.Graphics.BaseGraphics.PreferencesChangedEvent += new EventHandler(OnPreferencesChange);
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

		/// <summary>
		/// Reads the sizes and mesh colour from GraphicSizes and ProgramColors. It replaces
		/// meshPreferences with a new object rather than changing the brushes of the old one.
		/// </summary>
		public static void UpdateStaticObjects()
		{
			// mesh data
			supportSize = GraphicSizes.MeshSupportSize;
			supportArrowPixelLineThickness = GraphicSizes.MeshSupportThickness;

            // mesh preferences
            meshColor = ColorUtility.ToMediaColor(ProgramColors.MeshedPlateColorPreference.ColorValue);

			meshPreferences = new IXRARIX.UI.Graphics.BaseVisual3D.PreferenceData(2.0,
																new System.Windows.Media.SolidColorBrush(meshColor),
																new System.Windows.Media.SolidColorBrush(meshColor),
																meshOpacity);
		}

        #endregion  // end static methods

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="d">Mesh data to display</param>
        /// <param name="myLayer">Layer the visual belongs to</param>
        public MeshedPlateVisuals(MeshData d, GraphicObjectLayer myLayer) : base(d, VisualObjectType.MODEL_OBJECT, myLayer)
        {
            // AssertMainThread compares against this id, so the visual must be constructed on the
            // thread that will later draw it.
            mHomeID = System.Threading.Thread.CurrentThread.ManagedThreadId; // this has to happen on the GUI thread
        }

        #endregion  // end constructors

        protected override void InitializeClass()
        {
            if (needsUpdate)
            {
                UpdateStaticObjects();
            }
            needsUpdate = false;
        }

        protected override BaseVisual3D.PreferenceData Preferences
        {
            get
            {
                if (needsUpdate)
                {
                    UpdateStaticObjects();
                }
                needsUpdate = false;
                // Every instance returns the same static preference object.
                return meshPreferences;
            }
        }

        public override bool CanHaveFlyBy
        {
            get
            {
                // Meshed plates show no fly-over.
                return false;
            }
        }

        #region Draw functions

        private bool ProjectHasMesh
        {
            get
            {
                // Both checks are needed, because Mesh is only read when a project is open.
                return Controller.IsProjectOpen && Controller.Project.Mesh != null;
            }
        }

        public override bool FilterVisible
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Rebuilds the models from the last stored results without running the background work
        /// again.
        /// </summary>
        public override void UpdateFilterVisibility()
        {
            UpdateContent();
        }

        /// <summary>
        /// Carries the merged geometry back from the thread pool. meshedPlates stays null until a
        /// run succeeds.
        /// </summary>
        public class DrawingResults
        {
            public MeshGeometry3D meshedPlates;
        }

        /// <summary>
        /// This function handles the drawing of model objects.
        /// </summary>
        public void DrawMeshedAndSlab()
        {
            AssertMainThread();
            // CreateMeshedPlates runs up to its first await synchronously on this thread.
            CreateMeshedPlates();
        }

        /// <summary>
        /// async void, so callers cannot await it. Completion is signalled only through mResults
        /// and the content it sets.
        /// </summary>
        private async void CreateMeshedPlates()
        {
            AssertMainThread();
            // A run is already in flight: cancel it and flag a restart. That run's continuation
            // will start the new one, so this call returns right away.
            if (mCancelSource != null)
            {
                mNeedsToRestart = true;
                Stop();
                return;
            }
            if (ProjectHasMesh)
            {
                mCancelSource = new CancellationTokenSource();
                CancellationToken cancelToken = mCancelSource.Token;

                var mesh = Controller.Project.Mesh;
                AddIfNotInLayer();
                var currentPixelSize = PixelSize;
                var lineWeight = 1.0;

                // IMPORTANT: get all the necessary info out of the data objects here on the main thread because it will probably change as soon as we open the next page

                var elements = mesh.Mesh.Elements;
                // Visible area outlines are copied into new Polygon3D objects here so the
                // background task does not read live project data.
                var visibleAreas = Controller.Project.Areas.Where(a => Filters.ModelFilter.Filter.Visible(a)).Select(a => new Polygon3D(a.OutsideBoundary.CornerPoints)).ToList();

                // throw it at the thread pool
                Task<DrawingResults> gridTask = Task.Run(() => DoDrawingWork(ref cancelToken, elements, visibleAreas, currentPixelSize, lineWeight), cancelToken);
                // Cleared before awaiting, so an UpdateContent triggered during the run draws
                // nothing instead of stale geometry.
                mResults = new DrawingResults();
                try
                {
                    // The await resumes on the captured WPF synchronization context, which is why
                    // the AssertMainThread below holds. If the task is cancelled, it throws
                    // OperationCanceledException and mResults keeps the empty results.
                    mResults = await gridTask;
                }
                catch (OperationCanceledException)
                {
                    // handled in lower scope
                }
                catch (Exception)
                {
                    // Any other failure is only logged. mResults stays empty, so UpdateContent
                    // shows no plates.
                    Log.Error("Meshing drawing task threw an exception and failed");
                }

                AssertMainThread();
                // Cancelled without a pending restart means DeleteMesh stopped the run, so the
                // visuals are cleared instead of drawn.
                if (mCancelSource != null && mCancelSource.IsCancellationRequested && !mNeedsToRestart)
                {
                    DeleteMeshVisuals();
                    mCancelSource = null;
                    return;
                }
                // Cleared before the restart so that the recursive call does not see a run in
                // progress and simply cancel again.
                mCancelSource = null;
                if (mNeedsToRestart)
                {
                    mNeedsToRestart = false;
                    CreateMeshedPlates();
                }
                else
                {
                    UpdateContent();
                }
            }
            else
            {
                // With no open project or no mesh, any previous plates are removed.
                DeleteMeshVisuals();
            }
        }
        /// <summary>
        /// Rebuilds both view groups from mResults. Either group can end up empty if no geometry
        /// exists.
        /// </summary>
        private void UpdateContent()
        {
			lineViewVisuals.Children.Clear();
			pictureViewVisuals.Children.Clear();

            // At least three positions are needed to form a triangle; otherwise both groups stay
            // empty.
            if (mResults.meshedPlates != null && mResults.meshedPlates.Positions.Count > 2)
            {
                //----------------------------------------------------------
                // draw the mesh.
                GeometryModel3D plate = new GeometryModel3D();
                plate.Geometry = mResults.meshedPlates;
                plate.Material = new DiffuseMaterial(meshPreferences.NormalBrush);
                lineViewVisuals.Children.Add(plate);

                plate = new GeometryModel3D();
                // Clone gives an unfrozen copy whose Positions can be replaced. The triangle
                // indices carry over unchanged.
                var clonedMesh = mResults.meshedPlates.Clone();
                plate.Material = new DiffuseMaterial(meshPreferences.NormalBrush);

                var origPosn = clonedMesh.Positions;
                var newPosn = new Point3DCollection();

                for (int i = 0; i < origPosn.Count; i++)
                {
                    // Every vertex keeps its X and Y, but Z is forced to 1.31. For example, (2, 5,
                    // 0.4) becomes (2, 5, 1.31).
                    newPosn.Add(new Point3D(origPosn[i].X, origPosn[i].Y, 1.31));
                }

                clonedMesh.Positions = newPosn;
                plate.Geometry = clonedMesh;
                pictureViewVisuals.Children.Add(plate);
            }

            // Drawing qualities that match neither branch leave Content as it was.
            if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.PICTURE_VIEW_QUALITY || DrawingQuality == GraphicObjectLayer.DrawingQualityType.TRANSPARENT_PICTURE_VIEW_QUALITY)
            {
                Content = pictureViewVisuals;
            }
            else if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.LINE_VIEW_QUALITY || DrawingQuality == GraphicObjectLayer.DrawingQualityType.TRANSPARENT_LINE_VIEW_QUALITY)
            {
                Content = lineViewVisuals;
            }
            SetMaterial(false);
        }

        /// <summary>
        /// After Stop, a run in flight reaches the cancelled branch with mNeedsToRestart false, so
        /// it does not redraw.
        /// </summary>
        public void DeleteMesh()
        {
            Stop();
            DeleteMeshVisuals();
        }

        /// <summary>
        /// Only PICTURE_VIEW_QUALITY resets the picture group; every other quality, including
        /// transparent picture view, resets the line group. Content becomes an empty group, and the
        /// results are cleared.
        /// </summary>
        private void DeleteMeshVisuals()
        {
			if (DrawingQuality == GraphicObjectLayer.DrawingQualityType.PICTURE_VIEW_QUALITY)
            {
                pictureViewObject = new GeometryModel3D();
                pictureViewObject.Material = Material;
				pictureViewVisuals.Children.Clear();
                pictureViewVisuals.Children.Add(pictureViewObject);
            }
            else
            {
                lineViewPlane = new GeometryModel3D();
                lineViewPlane.Material = Material;
				lineViewVisuals.Children.Clear();
                lineViewVisuals.Children.Add(lineViewPlane);
            }

            Content = new Model3DGroup();
            mResults = new DrawingResults();
        }

        /// <summary>
        /// Runs on the thread pool and checks for cancellation before each element. The merged
        /// geometry is frozen so the GUI thread can use it after the await.
        /// </summary>
        private static DrawingResults DoDrawingWork(ref CancellationToken cancelToken, IEnumerable<CSElement> mesh, IEnumerable<IPolygon3D> filter, double currentPixelSize, double lineWeight)
        {
            var result = new MeshGeometry3D();
            foreach (var element in mesh)
            {
                cancelToken.ThrowIfCancellationRequested();

                // do the extra points here
                var linePts = element.CornerPoints.ToList();
                IPoint3D n4 = null;
                // A fourth corner is used only when present; exactly three corners produce a
                // triangle. Corners beyond the fourth are ignored. Fewer than three would throw on
                // indexing, which surfaces at the await as a logged failure.
                if (linePts.Count > 3)
                {
                    n4 = linePts[3];
                }
                MergeMeshGeometries(CreatePlate(linePts[0], linePts[1], linePts[2], n4, lineWeight, currentPixelSize, linePts.Count == 3), ref result);
			}
			result.Freeze();
			return new DrawingResults { meshedPlates = result };
        }

        /// <summary>
        /// Copies the corners into WPF points and passes Polygon a width of pixelCount ×
        /// currentPixelSize; for example, 1.0 × 0.5 gives 0.5.
        /// </summary>
        private static MeshGeometry3D CreatePlate(IPoint3D n1, IPoint3D n2, IPoint3D n3, IPoint3D n4, double pixelCount, double currentPixelSize, bool isTri)
        {
            List<Point3D> points = new List<Point3D>();
            points.Add(new Point3D(n1.X, n1.Y, n1.Z));
            points.Add(new Point3D(n2.X, n2.Y, n2.Z));
            points.Add(new Point3D(n3.X, n3.Y, n3.Z));
            if (!isTri)
            {
                points.Add(new Point3D(n4.X, n4.Y, n4.Z));
            }

            return Polygon(points, pixelCount * currentPixelSize);
        }

        private void Stop()
        {
            AssertMainThread();
            if (mCancelSource != null)
            {
                // Only signals the token. The task stops at its next per-element check, and the
                // continuation in CreateMeshedPlates does the cleanup.
                mCancelSource.Cancel();
            }
        }

        private void AssertMainThread()
        {
            if (System.Threading.Thread.CurrentThread.ManagedThreadId != mHomeID)
            {
                // Guards the state above, which is only safe to touch from the thread that created
                // the visual.
                throw new IXRARIXException("Only the main thread may call this function");
            }
        }

        #endregion  // end draw functions

        #region Overriden Methods

        protected override void RefreshGeometry()
        {
            // The models are rebuilt from the stored results before the base refresh runs on them.
            UpdateContent();

            base.RefreshGeometry();
        }

        protected override void SetTransformation(ETGraphicChangeType type)
        {
            // Content is rebuilt before the base class applies the transformation change.
            UpdateContent();
			
			base.SetTransformation(type);
        }

        #endregion  // end overridden methods
    } // end class
} // end namespace
