/*
 * Hosts the 3D viewport that draws the structural model and its analysis results, and routes every
 * project change into redraws. OnChange is the central entry point: it sorts each change by type
 * and updates, rebuilds or removes visuals in the model and result layers, then refreshes text,
 * notes, grids and the DirectX render. Camera events recompute the model-units-per-pixel size,
 * which keeps fixed-size objects, the lights, the view cube and text overlays in step with the
 * view. Zoom, pan and rotate methods drive the camera, and Write/Read save and restore its state
 * in project files. A static active graphic mode is shared by every instance and decides which
 * filter, layers, title text and notes apply. Loading is deferred: changes that arrive before the
 * view is loaded only set flags, and CameraLoaded or UpdateLayers acts on them later.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using System.Windows.Input;
using Ab3d.Controls;
using IXRARIX.Core.Geometry;
using IXRARIX.Data;
using IXRARIX.Data.UI;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using static IXRARIX.ConcreteSection.Data.StickeyNote;
using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Graphics.Layers.Results;
using IXRARIX.ConcreteSection.Graphics.Layers.Model;
using IXRARIX.ConcreteSection.Management;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Controls;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Graphics.Grids;
using IXRARIX.UI.Graphics.Objects;
using IXRARIX.UI.Utilities;
using Colors = System.Windows.Media.Colors;
using Point = System.Windows.Point;
using Point3D = System.Windows.Media.Media3D.Point3D;
using Vector3D = System.Windows.Media.Media3D.Vector3D;
using Preferences = IXRARIX.ConcreteSection.Data.Preferences;
using MessageBox = System.Windows.MessageBox;

namespace IXRARIX.ConcreteSection.Graphics
{
	/// <summary>
	/// Interaction logic for GraphicsViewport.xaml
	/// </summary>
	/// <remarks>
	/// CS Design Model Units Engineering to 3D coordinate system mappings.
	/// CS  -  Model Units     -   3D
	/// X      Y (Horizontal)  -   X
	/// Y      Z (Height)      -   Z
	/// Z      X               -   Y
	/// 3D, Viewport Handness: Right-Handed (REQ: buffer |Z|axis is Clipped or Culled)
	///                         - The near clip plane range is smaller than the far clip plane range
	///                         - A face needs to have a counter-clockwise winding so that it looks to the same side as its normal vector
	/// </remarks>
	public partial class GraphicsViewport : BaseGraphics
	{
		/// <summary>
		/// Orthographic camera width at the last rebuild of fixed-size objects; CameraChanged
		/// compares new widths against it, and a value of 0 makes the next camera change always
		/// rebuild.
		/// </summary>
		private double mLastCameraWidth;
		/// <summary>
		/// Multiplier applied to the fitted extents in the zoom methods; with 1.5 the extents fill
		/// two thirds of the camera width, leaving a margin.
		/// </summary>
		private double mMarginFactor;
		private RubberBanding mRubberBanding;
		/// <summary>
		/// True until CameraLoaded runs for the first time; OnChange uses it to tell changes that
		/// arrive before the first load from those that arrive while this view is hidden later.
		/// </summary>
		private bool mFirstLoad;
		private ModelLayers mModelLayers;
		private ResultLayers mResultLayers;
		private Vector3D mWidthDirection;
		/// <summary>
		/// Static, so every instance shares it, and each newly constructed viewport replaces it
		/// with its own balloon elements.
		/// </summary>
		private static BalloonDecorator mBalloonDecorator;
		private static TextBlock mBalloonTextBox;
		/// <summary>
		/// Set when data changes arrive while this view is not loaded; UpdateLayers reads it on the
		/// next switch to Model or Results, does a full LoadAllVisuals, and clears it.
		/// </summary>
		private bool mNeedFullGraphicsUpdateOnNextTabChange;
        /// <summary>
        /// Static graphic mode shared by all instances; the constructor resets it to Model, and
        /// most filter, layer and note decisions read it.
        /// </summary>
        private static CSGraphicMode mActiveGraphicView;
		private LinearGradientBrushChangedEventHandler mContourBarEventHandler;
		private CoordinateAxisSystem mCoordinateAxes;
		/// <summary>
		/// Set by OnChange while the view is unloaded; the first run of CameraLoaded reads it to do
		/// the postponed full visual load.
		/// </summary>
		public bool NeedLoadAllVisuals;
		/// <summary>
		/// Set when ZoomToVisibleExtents is called while the camera is not orthographic, so
		/// CameraLoaded can repeat the zoom once the camera exists.
		/// </summary>
		private bool mHasCachedZoomAll;
		/// <summary>
		/// Tolerance multiplier used by Read: stored camera values larger than the model size
		/// scaled by this are treated as invalid and replaced.
		/// </summary>
		private double badFactor;

		/// <summary>
		/// Maps graphic modes to the view a sticky note belongs to; PopupStickey looks up the
		/// active view type here, and only Model and Results have entries.
		/// </summary>
		public static Dictionary<CSGraphicMode, NoteView> stickyDictionary = new Dictionary<CSGraphicMode, NoteView>()
		{
			{ CSGraphicMode.Model, NoteView.ModelViewNote },
			{ CSGraphicMode.Results, NoteView.ResultViewNote },
		};

		public GraphicsViewport()
		{
			// Setup order matters: named elements exist only after InitializeComponent, and the
			// Viewport3DVisual must be found before the text and note canvases can project 3D
			// points to the screen.
			badFactor = 1000;
			mFirstLoad = true;
			mLastCameraWidth = 0;
			mPixelSize = 0;
			mMarginFactor = 1.5;
			InitializeComponent();
			ViewportBorder.IsManipulationEnabled = true;
			IsManipulationEnabled = true;
			// The rubber band receives the grid background as defined in XAML, because the
			// background is replaced by the preference colour at the end of the constructor.
			mRubberBanding = new RubberBanding(RubberbandingScreenCanvas, mWindowGrid.Background);
			MainViewport.Children.Add(mRubberBanding);
			mModelLayers = new ModelLayers();
			// The result layers get four contour bars so they can drive their legends; the design
			// vertical bar is not passed and is only shown or hidden here and in UpdateLayers.
			mResultLayers = new ResultLayers(mHorizontalContourBar, mVerticalContourBar, mSideContourBar, mReinforcementContourBar);
			// Only the model layers start in the layer container; UpdateLayers and
			// EnableResultLayers add the result layers when the Results mode is shown.
			mLayers.Children.Add(mModelLayers);
			// The parent of the first viewport child is the Viewport3DVisual, whose camera and
			// size the text and note canvases use to map 3D positions to screen pixels.
			Viewport3DVisual viewportvis = VisualTreeHelper.GetParent(MainViewport.Children[0]) as Viewport3DVisual;
			mTextDrawingCanvas.SetViewport(viewportvis);	// just needs to be done once, when the textDrawingCanvas is created
			mNotesDrawingCanvas.Viewport = viewportvis;

            // Looks for a merged resource dictionary whose source contains "DefaultSkin"; if there
            // is none, or it lacks the key, the cube fill falls back to white.
            var colorDictionary = Application.Current.Resources.MergedDictionaries.FirstOrDefault(d => d.Source.OriginalString.Contains("DefaultSkin"));

            SolidColorBrush b = colorDictionary?.Contains("ixrarixPrimaryGray") == true
                                ? (SolidColorBrush)colorDictionary["ixrarixPrimaryGray"] : new SolidColorBrush(Colors.White);

            // The second cube brush falls back to tan when the resource is not a SolidColorBrush.
            SolidColorBrush l = Application.Current.FindResource("ixrarixPrimaryDark") as SolidColorBrush ?? new SolidColorBrush(Colors.Tan);
            // The cube is built with Y as its up axis and north along +Z, with the three axis
            // colours taken from the user's colour preferences so they match the coordinate axes
            // drawn in the scene.
            mViewCube.CreateModel(CubeViewport,
                                  Cartesian.Y, // IsoScene.up == Y
                                  NorthAxis.PlusZ,
                                  b,
                                  l,
                                  ProgramColors.AxisXColorPreference.ColorValue.ToMediaColor(),
                                  ProgramColors.AxisYColorPreference.ColorValue.ToMediaColor(),
                                  ProgramColors.AxisZColorPreference.ColorValue.ToMediaColor(),
                                  false,
                                  "Top",
                                  "Bottom",
                                  true,
                                  true);
            mActiveGraphicView = CSGraphicMode.Model;
			// One handler instance is shared by every contour bar, so any gradient change on any
			// bar just triggers a re-render.
			mContourBarEventHandler = RangeSliderChanged;
			mHorizontalContourBar.HorizontalAlignment = HorizontalAlignment.Center;
			mHorizontalContourBar.VerticalAlignment = VerticalAlignment.Bottom;
			mHorizontalContourBar.Width = 400.0;
			mHorizontalContourBar.Visibility = Visibility.Hidden;
            mHorizontalContourBar.LinearGradientBrushChanged += mContourBarEventHandler;
			mVerticalContourBar.HorizontalAlignment = HorizontalAlignment.Left;
			mVerticalContourBar.VerticalAlignment = VerticalAlignment.Center;
			mVerticalContourBar.Height = 400.0;
			mVerticalContourBar.Visibility = Visibility.Hidden;
            mVerticalContourBar.VerticalLinearGradientBrushChanged += mContourBarEventHandler;
			mDesignVerticalContourBar.HorizontalAlignment = HorizontalAlignment.Left;
			mDesignVerticalContourBar.VerticalAlignment = VerticalAlignment.Center;
			mDesignVerticalContourBar.Height = 400.0;
			mDesignVerticalContourBar.Visibility = Visibility.Hidden;
            mDesignVerticalContourBar.VerticalLinearGradientBrushChanged += mContourBarEventHandler;
			mSideContourBar.HorizontalAlignment = HorizontalAlignment.Right;
			mSideContourBar.VerticalAlignment = VerticalAlignment.Center;
			mSideContourBar.Height = 400.0;
			mHorizontalContourBar.Visibility = Visibility.Hidden;
			mVerticalContourBar.Visibility = Visibility.Hidden;
			mSideContourBar.Visibility = Visibility.Hidden;
			mReinforcementContourBar.HorizontalAlignment = HorizontalAlignment.Center;
			mReinforcementContourBar.VerticalAlignment = VerticalAlignment.Top;
			mReinforcementContourBar.Width = 400;
            mReinforcementContourBar.Visibility = Visibility.Hidden;
            mReinforcementContourBar.LinearGradientBrushChanged += mContourBarEventHandler;
            // The two mouse camera controllers are given this control as parent with different
            // flags; OnViewLoaded later sets which mouse and key combinations each one reacts to.
            MouseCameraController.SetParent(this, true);
			MouseCameraController1.SetParent(this, false);
			UpdateTitleBlock();
			// The static balloon references are refreshed from this instance's named elements.
			mBalloonDecorator = mBalloonTip;
			mBalloonTextBox = mBalloonText;
			mNeedFullGraphicsUpdateOnNextTabChange = false;
			// The window background comes from the user preference colour.
			Color bCol = ProgramColors.WindowBackgroundPreference.ColorValue.ToMediaColor();
			mWindowGrid.Background = new SolidColorBrush(bCol);
        }

		/// <summary>
		/// Exposes the named DirectX view to the base class and callers.
		/// </summary>
		public override Ab3d.DirectX.Controls.DXViewportView DXViewportView
		{
			get
			{
				return mDXViewportView;
			}
		}

		public void Close()
		{
			// Disposes the DirectX view, then deletes the coordinate axes only if OnViewLoaded has
			// created them.
			mDXViewportView.Dispose();
			if (mCoordinateAxes != null)
			{
				mCoordinateAxes.Delete();
			}
		}

		/// <summary>
		/// mRubberBanding is private because it should never be used outside the object
		/// this is a public read-only wrapper for the object e.g. sketchtools adds the object to use it
		/// </summary>
		public RubberBanding RubberBanding
		{
			get
			{
				// Read-only access so other tools can use the rubber band while this class keeps
				// ownership of it.
				return mRubberBanding;
			}
		}

        public static CSGraphicMode ActiveViewType
        {
            get
            {
                return mActiveGraphicView;
            }
            set
            {
                // Writes the static mode, so the change affects every viewport and all the static
                // Is* properties.
                mActiveGraphicView = value;
            }
        }

        public void UpdateGraphicViewType(CSGraphicMode newType)
        {
            // Same effect as setting ActiveViewType: it writes the static field shared by all
            // instances.
            mActiveGraphicView = newType;
        }

        public static bool IsActiveGraphicWindow
        {
            get
            {
                // Only Model and Results count as graphic windows; the diagram modes and the
                // report view return false.
                switch (mActiveGraphicView)
                {
                    case CSGraphicMode.Model:
                    case CSGraphicMode.Results:
                        return true;
                    default:
                        return false;
                }
            }
        }

        public override Size MeasureGraphicText(string theText)
        {
            // Converts the canvas text size from pixels to model units by multiplying by the
            // current pixel size; for example, text 50 pixels wide with a pixel size of 0.2
            // measures 10 units, and every size is 0 until the pixel size has been computed.
            var s = mTextDrawingCanvas.MeasureText(theText);
            return new Size(s.Width * mPixelSize, s.Height * mPixelSize);
        }

        public override TextCanvas TextDrawingCanvas
        {
            get
            {
                return mTextDrawingCanvas;
            }
        }

        /// <summary>
        /// Returns whether this graphics view is the one active
        /// </summary>
        public static bool IsActiveReport
        {
            get
            {
                return CSGraphicMode.ReportView == mActiveGraphicView;
            }
        }

        /// <summary>
        /// Returns whether this graphics view is actually the model view
        /// </summary>
        public static bool IsActiveModelView
        {
            get
            {
                return mActiveGraphicView == CSGraphicMode.Model;
            }
        }

        /// <summary>
        /// Returns whether this graphics view is actually the result view
        /// </summary>
        public static bool IsActiveResultlView
        {
            get
            {
                return CSGraphicMode.Results == mActiveGraphicView;
            }
        }

		public static BalloonDecorator BalloonTip
		{
			get
			{
				return mBalloonDecorator;
			}
		}

		public static TextBlock BalloonText
		{
			get
			{
				return mBalloonTextBox;
			}
		}

		/// <summary>
		/// mFilter is the filter for the currently visible graphics window
		/// </summary>
		public static BaseFilter ActiveGraphicFilter
		{
			get
			{
				// Only Model and Results have a filter; every diagram mode and any other mode
				// gives null, so callers such as UpdateTitleBlock and CameraChanged check for null
				// first.
				switch (mActiveGraphicView)
				{
					case CSGraphicMode.Model:
						return ModelFilter.Filter;
					case CSGraphicMode.Results:
						return ResultFilter.Filter;
					case CSGraphicMode.ResultsDiagram:
					case CSGraphicMode.MomentXDiagram:
					case CSGraphicMode.MomentYDiagram:
					case CSGraphicMode.BendingDiagram:
					case CSGraphicMode.SurfaceDiagram:
						return null;
					default:
						return null;
				}
			}
		}

		/// <summary>
		/// OnChange is the main delegate for data and selection changes
		/// </summary>
		/// <param name="change"></param>
		internal void OnChange(Change change)
		{
			// Nothing is drawn while the view is unloaded; the change is only recorded. Data
			// changes after the first load also ask for a full rebuild on the next tab switch,
			// while before the first load CameraLoaded does the full load through
			// NeedLoadAllVisuals.
			if (!IsLoaded)
			{
				NeedLoadAllVisuals = true;
				if (!mFirstLoad)
				{
					if (change.Type == ChangeType.Data)
					{
						mNeedFullGraphicsUpdateOnNextTabChange = true;
					}
				}
				return;
			}

			// In the result modes the message button covers the view when the project has no
			// results, and it is hidden again as soon as any result exists.
			if (mActiveGraphicView == CSGraphicMode.Results || mActiveGraphicView == CSGraphicMode.ResultsDiagram)
			{
				if (Controller.Project.Results != null && Controller.Project.Results.Count() > 0)
				{
					mButton.Visibility = Visibility.Hidden;
				}
				else
				{
					mButton.Visibility = Visibility.Visible;
					mButton.Content = "Results are not available, check Project Status for progress or errors.";
				}
			}
			else
			{
				mButton.Visibility = Visibility.Hidden;
			}

			// Stale meshes and result layers are deleted before anything below redraws, so the
			// later steps never draw outdated data.
			CheckResultVisuals(change);
			UpdateTitleBlock();

			// A successful analysis rebuilds the layer set for the current result mode so the new
			// result cases appear right away.
			if (change.Type == ChangeType.AnalysisDone && !change.HasError)
			{
				if (mActiveGraphicView == CSGraphicMode.Results)
				{
					UpdateLayers(CSGraphicMode.Results);
				}
				else if (mActiveGraphicView == CSGraphicMode.ResultsDiagram)
				{
					UpdateLayers(CSGraphicMode.ResultsDiagram);
				}
			}
			// In Results view a filter change adds or removes the model layers to match ShowModel;
			// a change of the visible result case or of ShowLoads then picks which service cases
			// the model layers draw.
			if (change is FilterChange && ActiveViewType == CSGraphicMode.Results)
			{
				if (!ResultFilter.Filter.ShowModel)
				{
					if (mLayers.Children.Contains(mModelLayers))
					{
						mLayers.Children.Remove(mModelLayers);
					}
				}
				else
				{
					if (!mLayers.Children.Contains(mModelLayers))
					{
						mLayers.Children.Add(mModelLayers);
					}
				}

				var fc = change as FilterChange;

				if (fc.ChangedProperty == "VisibleResultCase" || fc.ChangedProperty == "ShowLoads")
				{
					mModelLayers.SetServiceCasesForResultsView(ResultFilter.Filter.VisibleResultCase);
				}
			}
			if (change.Type == ChangeType.Data)
			{
				// Removed objects with a visual remove it from the scene; a removed service case
				// has no visual, so its load layer is dropped and the visible service case layer
				// is selected again.
				foreach (BaseData o in change.Removed)
				{
					if (o.HasVisual)
					{
						BaseVisual3D vis = o.Visual as BaseVisual3D;

						if (vis != null)
						{
							vis.RemoveVisual();
						}
					}
					else if (o is ServiceCase)
					{
						mModelLayers.RemoveLoadCase((ServiceCase)o);
						mModelLayers.SetServiceCaseLayer(ModelFilter.Filter.VisibleServiceCase);
					}
				}
				foreach (BaseData o in change.Added)
				{
					// Added loads whose service case has no layer in the model layers are skipped,
					// so no visual is built for them.
					if (o is Load)
					{
						var last = o as Load;
						if (mModelLayers.GetServiceCaseLayer(last) == null) continue;
					}
					BaseVisual3D vis = o.Visual as BaseVisual3D;

					if (vis != null)
					{
						vis.Update();
					}
				}
				// Objects that are both added and modified were updated in the loop above, so they
				// are excluded here to avoid updating them twice.
				foreach (BaseData o in change.Modified.Except(change.Added))
				{
					BaseVisual3D vis = o.Visual as BaseVisual3D;

					if (vis != null)
					{
						vis.Update();
					}
				}
				if (mActiveGraphicView == CSGraphicMode.Model)
				{
					// In Model view any added, modified or removed vertex or area triggers a full
					// reload of all visuals rather than single updates.
					if (change.Added.Any(o => o is Vertex || o is Area)
					    || change.Modified.Any(o => o is Vertex || o is Area)
					    || change.Removed.Any(o => o is Vertex || o is Area))
					{
						LoadAllVisuals(false);
					}
				}
				if (mActiveGraphicView == CSGraphicMode.Model)
				{
					// Column lines are recomputed by the project and redrawn after every data
					// change in Model view.
					UpdateColumnLines();
				}
			}
			else if (change.Type == ChangeType.Selection)
			{
				// Tracks whether anything on screen changed: a visual's selection state or the
				// notes. If neither did, the method returns early and skips the text, grid and
				// render work at the end.
				var bNoteUpdate = false;
				foreach (BaseData o in change.Modified)
				{
					if (o.HasVisual)
					{
						BaseVisual3D vis = o.Visual as BaseVisual3D;

						if (vis != null)
						{
							vis.UpdateSelection();
							bNoteUpdate = true;
						}
					}
				}
				if (Controller.Project.Notes.Count() > 0)
				{
					UpdateNotes();
					bNoteUpdate = true;
				}
				if (!bNoteUpdate)
				{
					// we've verified that we havnt changed any selection

					return;
				}

				// Selection changes are expected to report only modified objects, never added or
				// removed ones.
				Debugging.AssertCondition(change.Added.Count() + change.Removed.Count() == 0, "should only be modify for selection changes");
			}
			else if (change.Type == ChangeType.Data ||
					 change.Type == ChangeType.Criteria)
			{
				// Only Criteria changes reach this branch, since Data changes are taken by the
				// first branch of this if/else chain.
				if (IsLoaded)
				{
					LoadAllVisuals(false);
				}
				else
				{
					mNeedFullGraphicsUpdateOnNextTabChange = true;
				}
			}
			else if (change.Type == ChangeType.Window)
			{
				if (change is FilterChange)
				{
                    var fc = (FilterChange)change;
					// These display properties change the shared visual geometry, which is rebuilt
					// for model objects when the filter concerns structure objects or vertices,
					// and for result objects when it concerns results.
					if (fc.ChangedProperty == "DrawingQuality" ||
                        fc.ChangedProperty == "ColorMode" ||
                        fc.ChangedProperty == "PlateSnapPoints" ||
                        fc.ChangedProperty == "MemberSnapPoints" ||
                        fc.ChangedProperty == "AreaSnapPoints" ||
						fc.ChangedProperty == "ShowAreaShrink")
					{
						if (fc.ObjectType == typeof(StructureObject) ||
						    fc.ObjectType == typeof(Vertex))
						{
							BaseVisual3D.CreateVisualGeometry(BaseVisual3D.VisualObjectType.MODEL_OBJECT);
						}
						if (fc.ObjectType == typeof(Result))
						{
							BaseVisual3D.CreateVisualGeometry(BaseVisual3D.VisualObjectType.RESULT_OBJECT);
						}
					}
					else if (fc.ChangedProperty == "ShowProjectTitle")
					{
						if (ModelFilter.Filter.ShowProjectTitle)
						{
							mTitleBlock.Visibility = Visibility.Visible;
						}
						else
						{
							mTitleBlock.Visibility = Visibility.Hidden;
						}
					}
					else if (fc.ChangedProperty == "ShowAxes")
					{
						if (ModelFilter.Filter.ShowAxes)
						{
							// The axes are added to or removed from the viewport to match the
							// ShowAxes filter, checking membership first so they are never added
							// twice.
							if (!MainViewport.Children.Contains(mCoordinateAxes))
							{
								// draw axes since it has been disabled.
								MainViewport.Children.Add(mCoordinateAxes);
							}
						}
						else if (MainViewport.Children.Contains(mCoordinateAxes))
						{
							// remove axes
							MainViewport.Children.Remove(mCoordinateAxes);
						}
					}
					else if (fc.ChangedProperty == "ViewCube")
					{
                        mViewCube.Visibility = ModelFilter.Filter.ViewCube ? Visibility.Visible : Visibility.Hidden;
					}
				}
			}
			else if (change.Type == ChangeType.Units)
			{
                // A unit change redraws the legends and diagrams in the Results view, but only if
                // the project has results to label.
                if (ActiveViewType == CSGraphicMode.Results && Controller.Project.Results.Count() > 0)
                {
                    mResultLayers.UpdateAllLegendsAndDiagrams();
                }
            }
            else if (change.Type == ChangeType.MeshingDone)
            {
                // A finished meshing redraws the meshed plates; a finished analysis redraws the
                // loads, which this branch chain reaches even when the analysis has errors.
                mModelLayers.DrawMeshedPlates();
            }
            else if (change.Type == ChangeType.AnalysisDone)
            {
                mModelLayers.DrawLoads();
            }

			// Text is rebuilt for data, window and unit changes whenever either layer set is
			// shown, since labels and values depend on all three.
			if (mLayers.Children.Contains(mModelLayers) || mLayers.Children.Contains(mResultLayers))
			{
				if (change.Type == ChangeType.Data ||
					change.Type == ChangeType.Window ||
					change.Type == ChangeType.Units)
				{
					UpdateAllText();
				}
			}
			// A finished analysis in Results view and finished area loads in Model view, when load
			// values are shown, also need fresh text.
			if (change.Type == ChangeType.AnalysisDone && ActiveViewType == CSGraphicMode.Results)
			{
				UpdateAllText();
			}
			else if (change.Type == ChangeType.AreaLoadsDone && ActiveViewType == CSGraphicMode.Model && ModelFilter.Filter.ShowLoadValues)
			{
				UpdateAllText();
			}
			if (change.Type == ChangeType.Window && ActiveViewType == CSGraphicMode.Model)
			{
				// Grids are cleared and redrawn after window changes in Model view and after any
				// data change, so they follow the model extents.
				mTransparentGrids.Children.Clear();
				mGrids.DrawGrid(ref mTransparentGrids);
			}
			else if (change.Type == ChangeType.Data)
			{
				mTransparentGrids.Children.Clear();
				mGrids.DrawGrid(ref mTransparentGrids);
			}

            // Every path that does not return early ends with one render of the DirectX view.
            UpdateRender();
		}

		/// <summary>
		/// Updates the watermark depending on the license
		/// </summary>
		void UpdateWatermark()
		{
			// The watermark text depends only on the licence type; any other licence gives an
			// empty text, and then no placement is computed.
			if (LicenseeInformation.License == LicenseType.FreeTrial)
			{
				mWatermarkCanvas.Text = "Free Trial";
			}
			else if (LicenseeInformation.License == LicenseType.Educational)
			{
				mWatermarkCanvas.Text = "Educational";
			}
			else
			{
				mWatermarkCanvas.Text = "";
			}
			if (mWatermarkCanvas.Text.Length > 0)
			{
				// Centres the watermark by measuring its unconstrained size; for example, an 800
				// by 600 viewport and a 120 by 40 text give an offset of (340, 280).
				mWatermarkCanvas.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
				Size size = mWatermarkCanvas.DesiredSize;
				mWatermarkCanvas.RenderTransform = new TranslateTransform(MainViewport.ActualWidth / 2.0 - size.Width / 2.0, MainViewport.ActualHeight / 2.0 - size.Height / 2.0);
			}
		}

		/// <summary>
		/// Updates the render by updating DirectX
		/// </summary>
		public void UpdateRender()
		{
			// Pushes pending scene changes to DirectX, repositions the watermark, then refreshes
			// the screen-space lines so their thickness matches the new view.
			mDXViewportView.Update();

			UpdateWatermark();

			Ab3d.Utilities.LinesUpdater.Instance.Refresh(true);
		}

		/// <summary>
		/// Regenerate the grids
		/// </summary>
		public void RedrawGrids()
		{
			mGrids.DrawGrid(ref mTransparentGrids);
		}

		/// <summary>
		/// Deletes the mModelLayers mesh, if necessary
		/// Deletes the mResultLayers, mesh, if necessary
		/// </summary>
		/// <param name="change"></param>
		void CheckResultVisuals(Change change)
		{
			// The mesh is checked before the analysis results, following the order of the change's
			// own delete flags.
			CheckMesh(change);
			CheckAnalysisResults(change);
		}

		/// <summary>
		/// Deletes the mModelLayers mesh, if necessary
		/// </summary>
		/// <param name="change"></param>
		void CheckMesh(Change change)
		{
			if (change.DeleteMesh)
			{
				if (mModelLayers != null)
				{
					mModelLayers.DeleteMesh();
				}
			}
		}

		/// <summary>
		/// Deletes the mResultLayers, mesh, if necessary
		/// </summary>
		/// <param name="change"></param>
		void CheckAnalysisResults(Change change)
		{
			if (mResultLayers != null)
			{
				// Result layers are cleared on an explicit delete request and on every finished
				// analysis, so OnChange can rebuild them from the new results.
				if (change.DeleteAnalysisResults || change.Type == ChangeType.AnalysisDone)
				{
					mResultLayers.ClearLayers();
				}
			}
		}

		/// <summary>
		/// LoadAllVisuals is called upon when new visuals need to be generated
		/// </summary>
		/// <param name="createNewVisuals">Create new visuals - use with caution</param>
		public void LoadAllVisuals(bool createNewVisuals = false)
		{
            // Full rebuild: apply preferences, clear the shared visual registry and result
            // visuals, then reset and redraw each selectable object before the text, legends,
            // plates and pixel size that depend on them.
            OnPreferencesChanged(null);
            BaseVisual3D.ClearAllVisuals();
			if (createNewVisuals)
			{
				mResultLayers.ClearVisuals();
			}
			BaseVisual3D.ClearAllVisuals();
			mResultLayers.ClearVisuals();
			foreach (BaseData o in Controller.Project.AllSelectableObjects)
			{
				o.ResetVisual();
				// Loads get a visual only when they belong to the visible service case; all other
				// objects are always redrawn.
				if (!(o is Load) || ((o as Load).Parent == ModelFilter.Filter.VisibleServiceCase))
				{
					if (o.Visual != null)
					{
						BaseVisual3D vis = o.Visual as BaseVisual3D;

						if (vis != null)
						{
							vis.Update();
						}
					}
				}
			}
			// Column lines, text and the Results legends and grid are refreshed after the visuals
			// exist, since they read from them.
			UpdateColumnLines();
			UpdateAllText();
			if (ActiveViewType == CSGraphicMode.Results)
			{
				mResultLayers.UpdateAllLegendsAndDiagrams();
				mGrids.DrawGrid(ref mTransparentGrids);
			}

            mModelLayers.DrawMeshedPlates();
            // The pixel size is measured last because CalculatePixelSize uses the first layer in
            // the container, which is filled only by now.
            mPixelSize = CalculatePixelSize();
        }

		public void UpdateColumnLines()
		{
			// The project recomputes its column lines first, and only then do the model layers
			// draw them.
			Controller.Project.UpdateColumnLines();
			mModelLayers.DrawColumnLines();
		}

		void UpdateAllText(bool includeColumnLines = true)
		{
			// The text canvas is cleared and refilled from scratch; only layers currently in the
			// container give text, and result text is inserted ahead of model text.
			mTextDrawingCanvas.ClearAllText();
			var list = new List<GraphicText>();
			if (mLayers.Children.Contains(mModelLayers))
			{
				list.InsertRange(0, GetText(mModelLayers, ModelFilter.Filter));
			}
			if (mLayers.Children.Contains(mResultLayers))
			{
				list.InsertRange(0, GetText(mResultLayers, ResultFilter.Filter));
			}
			if (list.Count > 0)
			{
				mTextDrawingCanvas.UpdateText(list);
			}
			// update notes too
			UpdateNotes();
			// CameraChanged passes false so plain camera moves do not redraw column lines; other
			// callers redraw them here.
			if (includeColumnLines)
			{
				mModelLayers.DrawColumnLines();
			}
			// Title block and render are refreshed last so they include the new text and notes.
			UpdateTitleBlock();
			UpdateRender();
        }

        public static GraphicMode? GetGraphicMode(CSGraphicMode mode)
        {
            // Maps to the shared graphic mode used by the notes canvas; every other mode gives
            // null, and UpdateNotes then does nothing.
            switch (mode)
            {
                case CSGraphicMode.Model:
                    return GraphicMode.Model;
                case CSGraphicMode.Results:
                    return GraphicMode.Results;
                default:
                    return null;
            }
        }

        /// <summary>
        /// GetText gets the text of the given filter for a given graphic layer
        /// </summary>
        static IEnumerable<GraphicText> GetText(GraphicObjectLayer layer, BaseFilter filter)
		{
			// Keeps visuals that pass the filter and, in highlight mode, only those whose data
			// object is selected; null text lists and null text items are dropped before
			// flattening.
			return layer.VisibleVisualObjects().Where(vis => vis.FilterVisible && (!filter.HighLightViewMode || vis.DataObject.IsSelected))
					  .Select(vis => vis.Text)
					  .Where(list => list != null)
					  .SelectMany(list => list)
					  .Where(text => text != null);
		}

		/// <summary>
		/// updatetitleblock updates the title display for the window based on different filters.
		/// showprojecttitle - on/off
		/// color
		/// font
		/// </summary>
		void UpdateTitleBlock()
		{
			// When the active filter hides the project title the method returns early, leaving the
			// previous text in place.
			if (mTitleBlock != null)
			{
				if (ActiveGraphicFilter != null)
				{
					if (ActiveGraphicFilter.ShowProjectTitle)
					{
						mTitleBlock.Visibility = Visibility.Visible;
					}
					else
					{
						mTitleBlock.Visibility = Visibility.Hidden;
						return;
					}
				}
				// While the title block is set up for printing its text is kept as
				// MoveTitleBlockForPrinting set it.
				if (!titleBlockModifiedForPrinting)
				{
					string text = "";
					// Lines are added in a fixed order: project title, file name, billing
					// information, notes, the visible service or result case, build, and the
					// current date, each ending with a newline; the text stays empty when no
					// project is open.
					if (Controller.IsProjectOpen)
					{
						if (Controller.Project.Criteria.ProjectTitle.Length > 0)
						{
							text = text + Controller.Project.Criteria.ProjectTitle + "\n";
						}
						text = text + Controller.FullFileName + "\n";
						if (Controller.Project.Criteria.BillingInformation.Length > 0)
						{
							text = text + Controller.Project.Criteria.BillingInformation + "\n";
						}
						if (Controller.Project.Criteria.ProjectNotes.Length > 0)
						{
							// Multi-line notes show only their first line, cut to 40 characters
							// and followed by "..."; for example, "Beam check\r\nSecond line"
							// becomes "Beam check...", while single-line notes are shown in full.
							string[] notes = (Controller.Project.Criteria.ProjectNotes.Replace("\r", "")).Split('\n');
							if (notes.Length == 1)
							{
								text += Controller.Project.Criteria.ProjectNotes + "\n";
							}
							else
							{
								if (notes[0].Length < 40)
								{
									text += notes[0] + "...\n";
								}
								else
								{
									text += notes[0].Substring(0, 40) + "...\n";
								}
							}
						}
						if (ActiveViewType == CSGraphicMode.Model && ModelFilter.Filter.VisibleServiceCase != null)
						{
							text = text + "Service Case: " + ModelFilter.Filter.VisibleServiceCase.NameWithStatus + "\n";
						}
						else if (ActiveViewType == CSGraphicMode.Results && ResultFilter.Filter.VisibleResultCase != null)
						{
							text = text + "Result Case: " + ResultFilter.Filter.VisibleResultCase.FullName + "\n";
						}
						text = text + "IXRARIX " + Product.Information.ProductBuild + "\n";
						text = text + DateTime.Now.ToLongDateString() + "\n";
					}
					mTitleBlock.Text = text;
					// Visibility is worked out again here; with a null filter, as in the diagram
					// modes, the title block is hidden.
					mTitleBlock.Visibility = ActiveGraphicFilter != null && ActiveGraphicFilter.ShowProjectTitle ? Visibility.Visible : Visibility.Hidden;
					if (mTitleBlock.Visibility == Visibility.Visible)
					{
						// The title font preference is a System.Drawing font, so its family name,
						// size, italic and bold flags are copied one by one to the WPF text block;
						// stretch is always Normal.
						System.Drawing.Font drawingFont = Preferences.GraphicTitleFont.FontValue.ToDrawingFont();
						FontFamily mediaFont = new FontFamily(drawingFont.FontFamily.Name);
						FontStyle italic = FontStyles.Normal;
						FontWeight bold = FontWeights.Normal;
						FontStretch stretch = FontStretches.Normal;
						if (drawingFont.Italic)
						{
							italic = FontStyles.Italic;
						}
						if (drawingFont.Bold)
						{
							bold = FontWeights.Bold;
						}
						mTitleBlock.FontFamily = mediaFont;
						mTitleBlock.FontSize = drawingFont.Size;
						mTitleBlock.FontStretch = stretch;
						mTitleBlock.FontStyle = italic;
						mTitleBlock.FontWeight = bold;
					}
				}
			}
		}

		/// <summary>
		/// OnViewLoaded setups up the viewport
		/// </summary>
		void OnViewLoaded(object sender, RoutedEventArgs e)
		{
			// Loaded can fire more than once, so the existing axes mark that this setup has
			// already run.
			if (mCoordinateAxes != null)
			{
				return;
			}
			// The first controller pans with the right button and rotates with right button plus
			// Alt; the second never pans and rotates with right button plus Shift; wheel zoom is
			// off on both.
			MouseCameraController.IsRotateCursorShownOnMouseOver = false;	// a PERFORMANCE ISSUE - it creates a string and tests for visibility
			MouseCameraController.IsMouseWheelZoomEnabled = false;
			MouseCameraController.MoveCameraConditions = MouseCameraController.MouseAndKeyboardConditions.RightMouseButtonPressed;
			MouseCameraController.RotateCameraConditions = (MouseCameraController.MouseAndKeyboardConditions.RightMouseButtonPressed | MouseCameraController.MouseAndKeyboardConditions.AltKey);
			MouseCameraController1.IsRotateCursorShownOnMouseOver = false;
			MouseCameraController1.IsMouseWheelZoomEnabled = false;
			MouseCameraController1.MoveCameraConditions = MouseCameraController.MouseAndKeyboardConditions.Disabled;
			MouseCameraController1.RotateCameraConditions = (MouseCameraController.MouseAndKeyboardConditions.RightMouseButtonPressed | MouseCameraController.MouseAndKeyboardConditions.ShiftKey);
			// The axes are drawn into the transparent grids' container with the preference axis
			// colours, and their thickness is doubled.
			mCoordinateAxes = new CoordinateAxisSystem(mTransparentGrids, null, null, null, double.NaN, ProgramColors.AxisXColorPreference.ColorValue.ToMediaColor(), ProgramColors.AxisYColorPreference.ColorValue.ToMediaColor(), ProgramColors.AxisZColorPreference.ColorValue.ToMediaColor(), GraphicSizes.GlobalAxisLength, GraphicSizes.GlobalAxisThickness * 2);
			MainViewport.Children.Add(mCoordinateAxes);
		}

		private void CameraLoaded(object sender, RoutedEventArgs e)
		{
			// One-time setup runs here instead of in the constructor, because the camera only
			// exists now.
			if (mFirstLoad)
			{
				if (!DesignerProperties.GetIsInDesignMode(this))
				{
					// The camera change subscription is skipped in the designer, where no project
					// data exists.
					MainViewport.Camera.Changed += CameraChanged;
				}
				// The clip planes are placed symmetrically around the camera, 10000 units on each
				// side.
				mCamera.NearPlaneDistance = -10000;
                mCamera.FarPlaneDistance = 10000;
				// Fixed-size objects are sized before the cube is aligned and the visuals are
				// loaded, so the pixel size is available to them.
				UpdateStaticSizedObjects();
                
                mViewCube.SetCubeCamera(mCamera.CurrentCamera.LookDirection, mCamera.CurrentCamera.UpDirection);
				mFirstLoad = false;
				mCamera.ShowCameraLight = Ab3d.Common.Cameras.ShowCameraLightType.Never;
				mViewCube.Visibility = ModelFilter.Filter.ViewCube ? Visibility.Visible : Visibility.Hidden;
				// LoadAllVisuals needs to be done here because it is too early to do it before
				if (NeedLoadAllVisuals)
				{
					LoadAllVisuals();
				}
				if (ModelFilter.Filter.ShowAxes)
				{
					if (!MainViewport.Children.Contains(mCoordinateAxes))
					{
						// draw axes since it has been disabled.
						MainViewport.Children.Add(mCoordinateAxes);
					}
				}
				else if (MainViewport.Children.Contains(mCoordinateAxes))
				{
					// remove axes
					MainViewport.Children.Remove(mCoordinateAxes);
                }
                // The label font preference is applied to the text canvas on the first load only.
                InitializeTextCanvas(mTextDrawingCanvas, Preferences.GraphicLabelFont);

            }
			// A zoom-to-extents that was requested before an orthographic camera existed is
			// repeated on each load until it succeeds.
			if (mHasCachedZoomAll)
			{
				ZoomToVisibleExtents();
			}
			UpdateAllText();
		}

		public static void OnProjectClosed()
		{
			// Clears the shared visual registry when the project closes, for every viewport at
			// once.
			BaseVisual3D.ClearAllVisuals();
        }

		/// <summary>
		/// CameraChanged is called when the camera is modified
		/// </summary>
		void CameraChanged(object sender, EventArgs e)
		{
			if (MainViewport == null)
			{
				return;
			}
			var pc = MainViewport.Camera as OrthographicCamera;
			if (pc != null)
			{
				// Fixed-size objects are rebuilt only when the width changes by more than 5% of
				// the new width; for example, from 100 to 104 is 3.8% and is skipped, while 100 to
				// 110 is 9.1%, rebuilds, and stores 110.
				if (mLastCameraWidth != pc.Width)
				{
					double val = pc.Width;
					if (100 * Math.Abs(val - mLastCameraWidth) / val > 5)
					{
						UpdateStaticSizedObjects();
						mLastCameraWidth = val;
						mCoordinateAxes.UpdateStaticObjects(mPixelSize);
					}
				}
			}
			// The view cube follows every camera change.
			mViewCube.SetCubeCamera(mCamera.CurrentCamera.LookDirection, mCamera.CurrentCamera.UpDirection);
			Vector3D lookDir = mCamera.CurrentCamera.LookDirection;
			Vector3D up = mCamera.CurrentCamera.UpDirection;
			mWidthDirection = Vector3D.CrossProduct(up, lookDir);
			// The cross product is zero when the look and up directions are parallel; then the
			// method returns before the lights, notes and text are updated.
			Vector3D v1 = Vector3D.CrossProduct(mCamera.CurrentCamera.LookDirection, mCamera.CurrentCamera.UpDirection);
			if (v1.Length == 0)
			{
				return;
			}

			//
			//  Transformations that follow are to keep the lights directional, relative to whatever
			//  orientation the camera is in.
			//
			//  The light sources are intended to be left-side and right-side of the Model, at 45 degrees each.
			//  Lights are directional so they do not make any big effect, as state above, when the orientation changes.
			//  NOTE The lights are Directional, but we keep them at 45deg each and parallel to the X-Z plane, not looking down, like we originally had it.
			//
			var qV = new Quaternion(v1, 45.0);
			qV.Normalize();
			var qVconj = qV;
			qVconj.Conjugate();
			qVconj.Normalize();
			var viewpt = new Quaternion(mCamera.CurrentCamera.LookDirection.X, mCamera.CurrentCamera.LookDirection.Y, mCamera.CurrentCamera.LookDirection.Z, 0);
			Quaternion RotatedViewpt = qV * viewpt * qVconj;
			mLight1.Direction = new Vector3D(RotatedViewpt.X, viewpt.Y, RotatedViewpt.Z);
			qV = new Quaternion(v1, -45.0);
			qV.Normalize();
			qVconj = qV;
			qVconj.Conjugate();
			qVconj.Normalize();
			RotatedViewpt = qV * viewpt * qVconj;
			mLight2.Direction = new Vector3D(RotatedViewpt.X, viewpt.Y, RotatedViewpt.Z);
			// Notes follow the camera only when the project has notes.
			if (Controller.Project.Notes.Count() > 0)
			{
				UpdateNotes();
			}
			// Axis labels are moved only when the active filter exists and shows the axes.
			if (ActiveGraphicFilter != null && ActiveGraphicFilter.ShowAxes)
			{
				mCoordinateAxes.UpdateText(mCamera);
			}
			// Text is re-projected without redrawing column lines, which keeps camera moves
			// cheaper.
			UpdateAllText(false);
			if (mDXViewportView != null)
			{
				if (mDXViewportView.DXScene != null)
				{
					if (mDXViewportView.DXScene.Camera != null)
					{
						// The DirectX scene camera is updated so the rendered frame matches the
						// WPF camera that just changed.
						mDXViewportView.DXScene.Camera.Update(false);
					}
				}
			}
			Ab3d.Utilities.LinesUpdater.Instance.Refresh(true);
		}

		private double CalculatePixelSize()
		{
			// this function calculates the "pixel" width by calculating the size of a line
			// in units of the width calculated from the camera parameters (based on the width)
			// This can be used, for example, in 2D text when scaling the size of the text is required
			// relative to the screen, for example the node numbers
			// the pixelwidth is the comparison of the actual size to the apparent size on the screen.
			// size                 pixelwidth
			// -----------      =   -----------
			// dist(cam, Viz)      pixelsize(pixels)
			Visual3D vis;
			// Measures the zoom factor on the first layer, or on the coordinate axes when there
			// are no layers; if there is no visual or camera, the previous pixel size is returned
			// unchanged.
			if (mLayers.Children == null || mLayers.Children.Count == 0)
			{
				vis = mCoordinateAxes;
			}
			else
			{
				vis = mLayers.Children[0];
			}
			if (vis != null)
			{
				if (MainViewport.Camera != null)
				{
					if (MainViewport.Camera is PerspectiveCamera)
					{
						return GraphicsMathUtils.GetCurrentZoomFactor(vis, ((PerspectiveCamera)MainViewport.Camera).UpDirection);
					}
					else if (MainViewport.Camera is OrthographicCamera)
					{
						return GraphicsMathUtils.GetCurrentZoomFactor(vis, ((OrthographicCamera)MainViewport.Camera).UpDirection);
					}
				}
			}
			return mPixelSize;
		}

		/// <summary>
		/// UpdateLayers updates the layers displayed.
		/// </summary>
		/// <param name="viewType"></param>
		public void UpdateLayers(CSGraphicMode viewType)
		{
			// Rebuilds the layer container for the given mode; for any other mode the layers stay
			// as they are and only a render is queued.
			switch (viewType)
			{
				case CSGraphicMode.Model:
					// Model view shows only the model layers and the visible service case, and
					// hides every contour bar.
					mLayers.Children.Clear();
					mLayers.Children.Add(mModelLayers);
					if (ModelFilter.Filter.VisibleServiceCase != null)
					{
						mModelLayers.SetServiceCaseLayer(ModelFilter.Filter.VisibleServiceCase);
					}
					BaseVisual3D.UpdateVisualMaterial(BaseVisual3D.VisualObjectType.MODEL_OBJECT);
					mHorizontalContourBar.Visibility = Visibility.Hidden;
					mVerticalContourBar.Visibility = Visibility.Hidden;
					mSideContourBar.Visibility = Visibility.Hidden;
					mDesignVerticalContourBar.Visibility = Visibility.Hidden;
					mReinforcementContourBar.Visibility = Visibility.Hidden;
					// A rebuild postponed while the view was hidden is done now, and the flag is
					// cleared in either case.
					if (mNeedFullGraphicsUpdateOnNextTabChange)
					{
						LoadAllVisuals();
					}
					mNeedFullGraphicsUpdateOnNextTabChange = false;
					break;
				case CSGraphicMode.Results:
					mLayers.Children.Clear();
					// Result layers are added first, then the model layers only when the filter
					// shows the model.
					mLayers.Children.Add(mResultLayers);
					BaseVisual3D.UpdateVisualMaterial(BaseVisual3D.VisualObjectType.MODEL_OBJECT);
					if (ResultFilter.Filter.ShowModel)
					{
						if (!mLayers.Children.Contains(mModelLayers))
						{
							mLayers.Children.Add(mModelLayers);
						}
					}
					if (Controller.Project.Results.Count() > 0)
					{
						// Keeps the visible result case if it is still among the project results;
						// otherwise the first result becomes visible, so a deleted case is
						// replaced.
						if (ResultFilter.Filter.VisibleResultCase != null && Controller.Project.Results.Contains(ResultFilter.Filter.VisibleResultCase))
						{
							mResultLayers.SetResultCaseLayer(ResultFilter.Filter.VisibleResultCase);
						}
						else
						{
							ResultFilter.Filter.VisibleResultCase = Controller.Project.Results.FirstOrDefault();
							mResultLayers.SetResultCaseLayer(ResultFilter.Filter.VisibleResultCase);
						}
						mResultLayers.UpdateAllLegendsAndDiagrams();
					}
					else
					{
						mHorizontalContourBar.Visibility = Visibility.Hidden;
						mVerticalContourBar.Visibility = Visibility.Hidden;
						mSideContourBar.Visibility = Visibility.Hidden;
						mReinforcementContourBar.Visibility = Visibility.Hidden;
					}
					// The model layers are told which service cases belong to the visible result
					// case, which may be null when there are no results.
					mModelLayers.SetServiceCasesForResultsView(ResultFilter.Filter.VisibleResultCase);
					mDesignVerticalContourBar.Visibility = Visibility.Hidden;
					if (mNeedFullGraphicsUpdateOnNextTabChange)
					{
						LoadAllVisuals();
					}
					mNeedFullGraphicsUpdateOnNextTabChange = false;
					break;
			}
			// The render is queued at ApplicationIdle so it runs after layout and other pending
			// work.
			Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ApplicationIdle, (Action)UpdateRender);
		}
		public void ShowGridLines(bool bShow)
		{
			if (bShow)
			{
				// Showing only redraws when the grid was hidden or the transparent grids are
				// empty; hiding clears the grid's own children and content.
				if ((mGrids.Visibility == Visibility.Hidden) || mTransparentGrids.Children.Count() == 0)
				{
					mGrids.Visibility = System.Windows.Visibility.Visible;
					mTransparentGrids.Children.Clear();
					mGrids.DrawGrid(ref mTransparentGrids);
				}
			}
			if (!bShow)
			{
				mGrids.Visibility = System.Windows.Visibility.Hidden;
				mGrids.Children.Clear();
				mGrids.Content = null;
			}
		}

        private void UpdateStaticSizedObjects()
		{
			// The pixel size must be computed first, because the transform, plates, axes and
			// column lines below are sized from it.
			mPixelSize = CalculatePixelSize();
			BaseVisual3D.UpdatePixelSizeTransform(mPixelSize);
			mModelLayers.DrawMeshedPlates();
			mCoordinateAxes.UpdateStaticObjects(mPixelSize);
			mModelLayers.DrawColumnLines();
			UpdateRender();
		}

		public void ZoomToVisibleExtents()
		{
			// The flag is set before the camera check, so a call that finds no orthographic camera
			// is repeated by CameraLoaded.
			mHasCachedZoomAll = true;
			var pc = MainViewport.Camera as OrthographicCamera;
			if (pc == null)
			{
				return;
			}
			mHasCachedZoomAll = false;
			Vector3D viewVector = -pc.LookDirection;
			Vector3D upVector = pc.UpDirection;
			Vector3D widthVector = Vector3D.CrossProduct(upVector, viewVector);
			// The columns of this matrix are the camera's width, up and view axes, so transforming
			// a point gives its coordinates along those axes; extents taken in this space line up
			// with the screen.
			var changeOfBasis = new MatrixTransform3D(new Matrix3D
			{
				M11 = widthVector.X,
				M21 = widthVector.Y,
				M31 = widthVector.Z,
				M12 = upVector.X,
				M22 = upVector.Y,
				M32 = upVector.Z,
				M13 = viewVector.X,
				M23 = viewVector.Y,
				M33 = viewVector.Z
			});
			// Model extents come first and are required; in Results view the result extents must
			// also exist, and the two boxes are merged axis by axis.
			if (!mModelLayers.GetVisibleExtents(changeOfBasis, ModelFilter.Filter.Visible, out Point3D start, out Point3D end))
			{
				return;
			}
			if (mActiveGraphicView == CSGraphicMode.Results)
			{
				if (!mResultLayers.GetVisibleExtents(changeOfBasis, ResultFilter.Filter.Visible, out Point3D resStart, out Point3D resEnd))
				{
					return;
				}
				start.X = Math.Min(start.X, resStart.X);
				start.Y = Math.Min(start.Y, resStart.Y);
				start.Z = Math.Min(start.Z, resStart.Z);
				end.X = Math.Max(end.X, resEnd.X);
				end.Y = Math.Max(end.Y, resEnd.Y);
				end.Z = Math.Max(end.Z, resEnd.Z);
			}
			// Zero or negative sizes are raised to 1, so a single point or a flat model still
			// gives a valid camera width and depth.
			double distance = end.Z - start.Z;
			if (distance <= 0)
			{
				distance = 1;
			}
			double width = end.X - start.X;
			if (width <= 0)
			{
				width = 1;
			}
			double height = end.Y - start.Y;
			if (height <= 0)
			{
				height = 1;
			}

			// The box centre is mapped back to world space and moved half the depth along the view
			// vector, toward the camera, before it becomes the target.
			var middlePosition = new Point3D((end.X + start.X) / 2, (end.Y + start.Y) / 2, (end.Z + start.Z) / 2);
			var targetPosition = changeOfBasis.Inverse.Transform(middlePosition);
			targetPosition.X += 0.5 * distance * viewVector.X;
			targetPosition.Y += 0.5 * distance * viewVector.Y;
			targetPosition.Z += 0.5 * distance * viewVector.Z;
			mCamera.TargetPosition = targetPosition;
			// Height is divided by the viewport aspect ratio to turn it into an equivalent width;
			// for example, extents 20 wide and 30 high in an 800 by 400 view give a height of 60,
			// a fit of 60, and a camera width of 90 with the 1.5 margin.
			var aspectRatio = MainViewport.RenderSize.Height / MainViewport.RenderSize.Width;
			height /= aspectRatio;
			var ortho = Math.Max(width, height);
			mCamera.CameraWidth = ortho * mMarginFactor;	// thats just showing a margin around the extents.
			mCamera.Offset = new Vector3D(0, 0, 0);
			UpdateRender();
		}

		public void ZoomToVisual(BaseVisual3D input)
		{
			var pc = MainViewport.Camera as OrthographicCamera;
			if (pc == null)
			{
				return;
			}
			Vector3D viewVector = -pc.LookDirection;
			Vector3D upVector = pc.UpDirection;
			Vector3D widthVector = Vector3D.CrossProduct(upVector, viewVector);
			var changeOfBasis = new MatrixTransform3D(new Matrix3D
			{
				M11 = widthVector.X,
				M21 = widthVector.Y,
				M31 = widthVector.Z,
				M12 = upVector.X,
				M22 = upVector.Y,
				M32 = upVector.Z,
				M13 = viewVector.X,
				M23 = viewVector.Y,
				M33 = viewVector.Z
			});
			// Transforming the visual's bounds gives an axis-aligned box in camera space, from
			// which the two opposite corners are taken.
			Rect3D allitems = changeOfBasis.TransformBounds(input.Bounds);
			Point3D start = allitems.Location;
			Point3D end = allitems.Location;
			end.X += allitems.SizeX;
			end.Y += allitems.SizeY;
			end.Z += allitems.SizeZ;
			// Each size is raised to at least 30 units, so small objects are not zoomed in too
			// far; a 5-unit member still gives a width of 30 and a camera width of at least 45.
			double distance = end.Z - start.Z;
			if (distance < 30)
			{
				distance = 30;
			}
			double width = end.X - start.X;
			if (width < 30)
			{
				width = 30;
			}
			double height = end.Y - start.Y;
			if (height < 30)
			{
				height = 30;
			}

			var middlePosition = new Point3D((end.X + start.X) / 2, (end.Y + start.Y) / 2, (end.Z + start.Z) / 2);
			Point3D targetPosition = changeOfBasis.Inverse.Transform(middlePosition);
			targetPosition.X += 0.5 * distance * viewVector.X;
			targetPosition.Y += 0.5 * distance * viewVector.Y;
			targetPosition.Z += 0.5 * distance * viewVector.Z;
			mCamera.TargetPosition = targetPosition;
			var aspectRatio = MainViewport.RenderSize.Height / MainViewport.RenderSize.Width;
			height /= aspectRatio;
			var ortho = Math.Max(width, height);
			mCamera.CameraWidth = ortho * mMarginFactor;
			mCamera.Offset = new Vector3D(0, 0, 0);
			UpdateRender();
		}

		/// <summary>
		/// ZoomToBox zooms the view to the box given.
		/// </summary>
		/// <param name="p1_2D">First corner</param>
		/// <param name="p2_2D">Second Corner</param>
		/// <param name="width">Apparent width that box should be</param>
		/// <param name="height">Apparent height that box should be</param>
		public void ZoomToBox(Point p1_2D, Point p2_2D, double width, double height)
		{
			// Arguments are screen points: the two corners of the box, plus the viewport's pixel
			// width and height; boxes or viewports smaller than 0.01 in either direction are
			// ignored.
			var middle = new Point((p1_2D.X + p2_2D.X) / 2, (p1_2D.Y + p2_2D.Y) / 2);
			var dim = new Point(Math.Abs(p1_2D.X - p2_2D.X), Math.Abs(p1_2D.Y - p2_2D.Y));
			if (dim.X < 0.01 || width < 0.01)
			{
				return;
			}
			if (dim.Y < 0.01 || height < 0.01)
			{
				return;
			}
			if (MainViewport.Children[0] != null)
			{
				var pc = MainViewport.Camera as OrthographicCamera;
				if (pc == null)
				{
					return;
				}
				// First, translate so that it is centered.
				double tx = middle.X - width / 2.0;
				// Moves the box centre to the viewport centre, scaling pixels to model units by
				// camera width over viewport width; for example, 800 by 600 pixels with a camera
				// width of 80 and a box from (100,100) to (300,250) moves right by -20 and down by
				// -12.5.
				double ty = middle.Y - height / 2.0;
				double vw = mCamera.CameraWidth / width;
				mCamera.MoveRight(tx * vw);
				mCamera.MoveDown(ty * vw);
				// Second, zoom in
				double zx = width / dim.X;
				double zy = height / dim.Y;
				// The zoom ratios for that box are 4 and 4, so the camera width becomes 20; when
				// the ratios differ, the smaller one is used so the whole box stays visible.
				double zoomToUse = zy;
				// The smaller zoom of the two axes is used, so the whole box fits on screen.
				if (zx < zy)
				{
					zoomToUse = zx;
				}
				mCamera.CameraWidth = mCamera.CameraWidth / zoomToUse;
			}
			UpdateRender();
		}

		/// <summary>
		/// CurrentWindowSize gets the size of the viewable area
		/// </summary>
		/// <returns></returns>
		public Size CurrentWindowSize()
		{
			// Returns a zero size before the control is loaded; otherwise it converts the
			// control's pixel size to model units, computing the pixel size on demand.
			var ret = new Size(0, 0);
			if (!IsLoaded)
			{
				return ret;
			}
			if (mPixelSize <= 0)
			{
				mPixelSize = CalculatePixelSize();
			}
			// contracts
			Debugging.AssertCondition(mPixelSize > 0, "Zero pixel size");
			if (mPixelSize > 0)
			{
				ret = new Size(ActualWidth * mPixelSize, ActualHeight * mPixelSize);
			}
			return ret;
		}

		/// <summary>
		/// ZoomBy zooms by a factor
		/// </summary>
		/// <param name="factor">factor as a scalar</param>
		public void ZoomBy(double factor)
		{
			// Multiplies the camera width, so factors above 1 zoom out and factors below 1 zoom
			// in; zero or negative factors are ignored, and no render is triggered here.
			if (factor > 0)
			{
				mCamera.CameraWidth = mCamera.CameraWidth * factor;
			}
		}
		public void ZoomByAt(double factor, Point pt)
		{
			if (factor > 0)
			{
				// Keeps the world point under the cursor fixed: the screen point is unprojected
				// before and after the width change, and the target is shifted back by the
				// difference. If a matrix is missing or cannot be inverted, the remaining steps
				// are skipped.
				Matrix3D m = new Matrix3D();
				if (mCamera.GetWorldToViewportMatrix(ref m, true))
				{
					if (m.HasInverse)
					{
						// Find the current position.
						var pt2 = new Point3D(pt.X, pt.Y, 0);
						m.Invert();
						Point3D beforeMovement = m.Transform(pt2);
						// Zoom in
						mCamera.CameraWidth = mCamera.CameraWidth * factor;
						// Find the new position
						// Using the new context(remember we just changed the camera) find current position.
						if (mCamera.GetWorldToViewportMatrix(ref m, true))
						{
							if (m.HasInverse)
							{
								// Calculate the displacement
								m.Invert();
								Point3D afterMovement = m.Transform(pt2);
								Vector3D dif = afterMovement - beforeMovement;
								// Remove the displacement
								mCamera.TargetPosition = mCamera.TargetPosition - dif;
							}
						}
					}
				}
			}
		}

		public void Pan(double horizontalPercentage, double verticalPercentage)
		{
			// Pans by fractions of the camera width on both axes; for example, 0.1 with a width of
			// 50 moves 5 units, positive horizontal values move left and positive vertical values
			// move up.
			if (horizontalPercentage > 0)
			{
				mCamera.MoveLeft(mCamera.CameraWidth * horizontalPercentage);
			}
			else if (horizontalPercentage < 0)
			{
				mCamera.MoveRight(-mCamera.CameraWidth * horizontalPercentage);
			}
			if (verticalPercentage > 0)
			{
				mCamera.MoveUp(mCamera.CameraWidth * verticalPercentage);
			}
			else if (verticalPercentage < 0)
			{
				mCamera.MoveDown(-mCamera.CameraWidth * verticalPercentage);
			}
		}

		/// <summary>
		/// Rotate rotates the camera by an angle
		/// </summary>
		/// <param name="leftRightPercentage"></param>
		/// <param name="topBottomPercentage"></param>
		public void Rotate(double leftRightPercentage, double topBottomPercentage)
		{
			// The arguments are fractions of a full turn; for example, 0.25 adds 90 degrees to the
			// attitude or to the heading.
			if (topBottomPercentage != 0)
			{
				mCamera.Attitude = mCamera.Attitude + 360 * topBottomPercentage;
			}
			if (leftRightPercentage != 0)
			{
				mCamera.Heading = mCamera.Heading + 360 * leftRightPercentage;
			}
		}

        // save the graphics
        // save graphics related variables to the file.
        public void Write(BinaryWriter stream)
        {
            // Layout: a version integer, the width, the target X, Y and Z, attitude, bank,
            // heading, the offset X, Y and Z, then the same version integer again; Read expects
            // exactly this order.
            stream.Write(20170928);
            stream.Write(mCamera.CameraWidth);
            stream.Write(mCamera.TargetPosition.X);
            stream.Write(mCamera.TargetPosition.Y);
            stream.Write(mCamera.TargetPosition.Z);
            stream.Write(mCamera.Attitude);
            stream.Write(mCamera.Bank);
            stream.Write(mCamera.Heading);
            stream.Write(mCamera.Offset.X);
            stream.Write(mCamera.Offset.Y);
            stream.Write(mCamera.Offset.Z);
            stream.Write(20170928);
        }

        // read the graphics
        public void Read(BinaryReader stream)
        {
            // The version read here decides which legacy fields follow; the camera values are
            // checked against the model bounding box before they are applied.
            int version = ReadFile.CheckVersion(stream, "UIGraphics", 20170928);
            double cameraWidth = stream.ReadDouble();
            Box3D boundsOut = Controller.Project.Model.BoundingBox(false);
            // An empty model bounding box is replaced by a fixed-size box so the checks below
            // still have limits.
            if (boundsOut.IsZero())
            {
                boundsOut = new Box3D(37, 37, 37);
            }
            IPoint3D ext = boundsOut.Sizes();
            double maxsize = Math.Max(ext.X, Math.Max(ext.Y, ext.Z));
            // A stored width larger than the model's largest size times badFactor is replaced by
            // twice that size; for example, a model 20 units across with a stored width of 50000
            // gets a width of 40.
            if (cameraWidth > maxsize * badFactor)
            {
                mCamera.CameraWidth = maxsize * 2;
            }
            else
            {
                mCamera.CameraWidth = cameraWidth;
            }
            double x = stream.ReadDouble();
            double y = stream.ReadDouble();
            double z = stream.ReadDouble();
            IPoint3D maxPoint = boundsOut.MaximumPoint;
            IPoint3D minPoint = boundsOut.MinimumPoint;

            // X and Y are checked against the bounds' maximum and minimum scaled by badFactor, and
            // Z against plus or minus badFactor; a value out of range moves the target to the
            // centre of the bounds.
            if (x > maxPoint.X * badFactor || y > maxPoint.Y * badFactor || z > badFactor || x < minPoint.X * badFactor || y < minPoint.Y * badFactor || z < -badFactor)
            {
                // bad point send to middle of model
                mCamera.TargetPosition = new Point3D((maxPoint.X + minPoint.X) / 2, (maxPoint.Y + minPoint.Y) / 2, (maxPoint.Z + minPoint.Z) / 2);
            }
            else
            {
                // good point update the camera
                mCamera.TargetPosition = new Point3D(x, y, z);
            }
            mCamera.Attitude = stream.ReadDouble();
            mCamera.Bank = stream.ReadDouble();
            mCamera.Heading = stream.ReadDouble();
            x = stream.ReadDouble();
            y = stream.ReadDouble();
            z = stream.ReadDouble();
            // The offset is reset to zero if any component's size exceeds the largest model size
            // times badFactor.
            if (Math.Abs(x) > maxsize * badFactor || Math.Abs(y) > maxsize * badFactor || Math.Abs(z) > maxsize * badFactor)
            {
                mCamera.Offset = new Vector3D(0, 0, 0);
            }
            else
            {
                mCamera.Offset = new Vector3D(x, y, z);
            }
            // Older files store extra doubles after the offset; they must be read and discarded so
            // the stream stays aligned for the trailing version check.
            if (version < 20170922)
            {
                // former mZoomFactor and mPanFactor
                stream.ReadDouble();
                stream.ReadDouble();
            }
            if (version < 20170928)
            {
                stream.ReadDouble();
            }
            // Only files new enough to write the trailing version marker are checked for it.
            if (version >= 20151112)
            {
                ReadFile.DoubleCheckVersion(stream, version);
            }
            // Resetting the last width makes the next camera change rebuild the fixed-size objects
            // for the restored zoom.
            mLastCameraWidth = 0;
            mGrids.DrawGrid(ref mTransparentGrids);
        }

        protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			// Notes are refreshed on plain mouse moves only, with no mouse button and no Ctrl key
			// held.
			if (e.LeftButton == MouseButtonState.Released && e.RightButton == MouseButtonState.Released && e.MiddleButton == MouseButtonState.Released && !Keyboard.IsKeyDown(Key.RightCtrl) && !Keyboard.IsKeyDown(Key.LeftCtrl))
			{
				UpdateNotes();
			}
        }

        /// <summary>
        /// SelectWhatsInsideBox selects the objects inside a given rectangular selection
        /// </summary>
		/// <param name="startPoint">First point of the box</param>
		/// <param name="endPoint">Second point of the box</param>
        public void SelectWhatsInsideBox(Point startPoint, Point endPoint)
        {
            // True when the drag goes from right to left; the layers receive it together with the
            // world-to-viewport matrix and the normalized screen box.
            var LtoR = startPoint.X > endPoint.X;
			var vpv = VisualTreeHelper.GetParent(MainViewport.Children[0]) as Viewport3DVisual;
            Matrix3D m = GraphicsMathUtils.TryWorldToViewportTransform(vpv, out var result);
            if (result)
            {
                List<BaseData> list;
                var box = new Rect(Math.Min(startPoint.X, endPoint.X), Math.Min(startPoint.Y, endPoint.Y), Math.Abs(startPoint.X - endPoint.X), Math.Abs(startPoint.Y - endPoint.Y));
				// Model view queries the model layers; every other mode queries the result layers.
				if (ActiveViewType == CSGraphicMode.Model)
				{
					mModelLayers.GetInsideObjects(m, LtoR, box, out list);
				}
				else
				{
					mResultLayers.GetInsideObjects(m, LtoR, box, out list);
				}

				// A zero-width or zero-height box leaves the selection unchanged, even though the
				// layers have already been queried.
				if (box.Width <= 0 || box.Height <= 0) return;

                Controller.ChangeSelection(list);
            }
        }
        /// <summary>
        /// Called by the viewport size changed event handler to update the text after the viewport is resized.
        /// </summary>
        private void OnSizeChanged(object sender, SizeChangedEventArgs e)
        {
			// The text overlay is re-projected after a resize because screen positions depend on
			// the viewport size.
			UpdateAllText();
        }

        public ViewCube ViewCube
        {
            get
            {
                return mViewCube;
            }
        }

        public Viewport3D CubeViewport
        {
            get
            {
                return mViewCubeViewport;
            }
        }

        /// <summary>
        /// EnableResultLayers enables the result layers (undoes disableresultlayers())
        /// </summary>
        public void EnableResultLayers()
        {
            // Layers are restored only in Results view when the container is empty, as
            // DisableResultLayers leaves it; the model layers go in before the result layers.
            if (mActiveGraphicView == CSGraphicMode.Results && mLayers.Children.Count() == 0)
            {
                mLayers.Children.Add(mModelLayers);
                mLayers.Children.Add(mResultLayers);
                if (ResultFilter.Filter.VisibleResultCase != null)
                {
                    mResultLayers.SetResultCaseLayer(ResultFilter.Filter.VisibleResultCase);
                }
            }
            mTextDrawingCanvas.Visibility = Visibility.Visible;
			// Both overlay canvases are shown again, although DisableResultLayers hides only the
			// text canvas.
			mNotesDrawingCanvas.Visibility = Visibility.Visible;
		}

        /// <summary>
        /// DisableResultLayers removes the result layers (used when exporting to a dxf)
        /// </summary>
        public void DisableResultLayers()
        {
            if (mActiveGraphicView == CSGraphicMode.Results)
            {
                // Only the Results view loses its layers; the text canvas is hidden in every mode,
                // and the notes canvas is left as it is.
                mLayers.Children.Clear();
            }
            mTextDrawingCanvas.Visibility = Visibility.Hidden;
        }

        /// <summary>
        /// Title block state saved while it is arranged for printing; the flag also stops
        /// UpdateTitleBlock from rewriting the text.
        /// </summary>
        bool titleBlockModifiedForPrinting;
        Thickness titleBlockSavedMargin;
        double titleBlockFontSize;
        string titleBlockSavedText;
        Visibility titleBlockSavedVisibility;

        /// <summary>
        /// MoveTitleBlockForPrinting moves the title block for printing
        /// </summary>
        public void MoveTitleBlockForPrinting(string title, double fontSize = 12)
        {
            // The original values are saved on the first call only, so repeated calls do not
            // overwrite them with printing values.
            if (!titleBlockModifiedForPrinting)
            {
                titleBlockSavedMargin = mTitleBlock.Margin;
                titleBlockFontSize = mTitleBlock.FontSize;
                titleBlockSavedText = mTitleBlock.Text;
                titleBlockSavedVisibility = mTitleBlock.Visibility;
            }
            mTitleBlock.HorizontalAlignment = HorizontalAlignment.Center;
            mTitleBlock.FontSize = fontSize;
            mTitleBlock.Width = double.NaN;
            mTitleBlock.Height = double.NaN;
            // With a title the block shows it on a new line and is centred using its measured
            // width; without one it shows an empty text but stays visible.
            if (title != null)
            {
                mTitleBlock.Text = "\n" + title;
                mTitleBlock.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
                mTitleBlock.Margin = new Thickness(ActualWidth / 2 - mTitleBlock.ActualWidth / 2, 0, ActualWidth / 2 + mTitleBlock.ActualWidth / 2, mTitleBlock.ActualHeight);
            }
            else
            {
                mTitleBlock.Text = "";
            }
            mTitleBlock.Visibility = Visibility.Visible;
            titleBlockModifiedForPrinting = true;
            mTitleBlock.InvalidateVisual();
        }

        /// <summary>
        /// RestoreTitleBlock restores the title block for printing
        /// </summary>
        public void RestoreTitleBlock()
        {
            // Restores the saved margin, font size, text and visibility, sets the alignment back
            // to Left, and lets UpdateTitleBlock rewrite the text again.
            mTitleBlock.Margin = titleBlockSavedMargin;
            mTitleBlock.FontSize = titleBlockFontSize;
            mTitleBlock.Text = titleBlockSavedText;
            mTitleBlock.HorizontalAlignment = HorizontalAlignment.Left;
            mTitleBlock.Visibility = titleBlockSavedVisibility;
            titleBlockModifiedForPrinting = false;
        }

        /// <summary>
        /// State for dragging the title block: the start point, the starting margin, and the draw
        /// mode that is suspended during the drag.
        /// </summary>
        bool titleBlockMouseIsDown;
        Point titleBlockMouseStart;
        Thickness titleBlockStartThickness;
        DrawMode savedDrawMode;

        public bool DraggingTitle
        {
            get
            {
                return titleBlockMouseIsDown;
            }
        }

        void OnTitleBlockMouseDown(object sender, MouseButtonEventArgs e)
        {
            // Capturing the mouse keeps move events coming when the cursor leaves the block; the
            // draw mode is set to draw nothing during the drag and restored on mouse up.
            titleBlockMouseIsDown = true;
            titleBlockMouseStart = e.GetPosition(this);
            titleBlockStartThickness = mTitleBlock.Margin;
            mTitleBlock.CaptureMouse();
            savedDrawMode = ModelFilter.Filter.DrawMode;
            ModelFilter.Filter.DrawMode = DrawMode.DRAW_NOTHING;
        }

        void OnTitleBLockMouseUp(object sender, MouseButtonEventArgs e)
        {
            titleBlockMouseIsDown = false;
            mTitleBlock.ReleaseMouseCapture();
            ModelFilter.Filter.DrawMode = savedDrawMode;

        }

        void OnTitleBlockMouseMove(object sender, MouseEventArgs e)
        {
            if (titleBlockMouseIsDown)
            {
                Point p = e.GetPosition(this);
                double dx = p.X - titleBlockMouseStart.X;
                double dy = p.Y - titleBlockMouseStart.Y;
                // All four margins shift by the drag offset, so the block moves without resizing;
                // for example, dragging 10 right and 5 down adds 10 to left and right and 5 to top
                // and bottom.
                mTitleBlock.Margin = new Thickness(titleBlockStartThickness.Left + dx,
                                                            titleBlockStartThickness.Top + dy,
                                                            titleBlockStartThickness.Right + dx,
                                                            titleBlockStartThickness.Bottom + dy);
            }
        }

		public void PopupNewAbsolute3DStickey(object sender, RoutedEventArgs e)
		{
			// The four menu handlers differ only in the note type they pass on.
			PopupStickey(sender, e, NoteType.Absolute3D);
		}

		public void PopupNewAbsolute2DStickey(object sender, RoutedEventArgs e)
		{
			PopupStickey(sender, e, NoteType.Absolute2D);
		}

		public void PopupNewConnected3DStickey(object sender, RoutedEventArgs e)
		{
			PopupStickey(sender, e, NoteType.Relative3D);
		}

		public void PopupNewConnected2DStickey(object sender, RoutedEventArgs e)
		{
			PopupStickey(sender, e, NoteType.Relative2D);
		}

		/// <summary>
		/// PopupStickey is the main function for creating popup stickies from the sticky menus (create new.. and stickies).
		/// </summary>
		/// <param name="sender">Sender object</param>
		/// <param name="e">E is an event object</param>
		/// <param name="type">Type determines whether the object being attached to is via 3d attached object or just a plain relative 2d screen postiion </param>
		public void PopupStickey(object sender, RoutedEventArgs e, NoteType type)
		{
			// Builds the note editor as a text box in a popup placed relative to the notes canvas
			// at the context menu location; the note itself is created when the popup closes.
			TextBox tb = new TextBox();
			Popup msgPopup = new Popup();
			msgPopup.Placement = PlacementMode.Relative;
			msgPopup.PlacementTarget = mNotesDrawingCanvas;
			// Mouse capture during a left-button press lets the popup be dragged; while the button
			// is held, the popup moves to the context menu location and focus goes back to the
			// text box.
			msgPopup.PreviewMouseLeftButtonDown += (send, args) =>
			{
				msgPopup.CaptureMouse();
				args.Handled = true;
			};
			msgPopup.PreviewMouseLeftButtonUp += (send, args) =>
			{
				msgPopup.ReleaseMouseCapture();
				args.Handled = true;
				tb.Focus();
			};
			msgPopup.MouseMove += (send, args) =>
			{
				if (args.LeftButton == MouseButtonState.Pressed)
				{
					var pt = TabbedWindowFrame.ContextMenuLocation;
					msgPopup.HorizontalOffset = pt.X;
					msgPopup.VerticalOffset = pt.Y;
					args.Handled = true;
					tb.Focus();
				}
			};
			msgPopup.KeyUp += (send, args) =>
			{
				// Escape empties the text before closing, so the Closed handler creates no note.
				if (args.Key == Key.Escape)
				{
					tb.Text = "";
					msgPopup.IsOpen = false;
					args.Handled = true;
				}
			};
			msgPopup.Closed += (send, args) =>
			{
				// Closing with non-empty text creates a note; a connected type falls back to the
				// matching absolute type when no selected object has an annotation point.
				if (tb.Text.Count() > 0)
				{
					var point = new Point(msgPopup.HorizontalOffset, msgPopup.VerticalOffset);
					StructureObject so = null;
					if (type == NoteType.Relative2D || type == NoteType.Relative3D) // if user selected a connected note type but nothing is selected take place of this note to location of annotation point of first selected.
					{
						so = Controller.Project.SelectedModelObjects.FirstOrDefault(ob => ob.AnnotationPoint != null);
						if (so == null)
						{// if selection empty and connected note is selected, changed to absolute.
							if (type == NoteType.Relative2D)
							{
								type = NoteType.Absolute2D;
							}
							else if (type == NoteType.Relative3D)
							{
								type = NoteType.Absolute3D;
							}
						}
					}

					// Names start at "SN" plus the note count plus one and are incremented until
					// unused; for example, with SN1 and SN3 present, SN3 is taken and SN4 is
					// chosen.
					var test = Controller.Project.Notes.Count() + 1;
					var name = "SN" + test;
					while (Controller.Project.Notes.Any(snt => snt.Name == name))
					{
						test++;
						name = "SN" + test;
					}
					// The note gets a default 3D point; its real position is set from the popup's
					// screen offset by SetNoteLocation, and it is added to the project only if
					// that succeeds.
					StickeyNote note = new StickeyNote(name, tb.Text, new IXRARIX.Core.Geometry.Point3D(), so, type, stickyDictionary[ActiveViewType]);
					if (NotesCanvas.SetNoteLocation(note, point))
					{
						Controller.AddNote(note);
					}
				}
			};
			tb.AcceptsReturn = true;
			tb.BorderBrush = Brushes.Black;
			tb.BorderThickness = new Thickness(2);
			tb.Text = "Enter text here...\n";
			// Selecting the placeholder text lets the first keystroke replace it.
			tb.SelectAll();
			msgPopup.Child = tb;
			msgPopup.IsEnabled = true;
			msgPopup.StaysOpen = false;
			msgPopup.IsOpen = true;
			Point loc = TabbedWindowFrame.ContextMenuLocation;
			// The popup is centred on the context menu location by half the text box's current
			// size.
			msgPopup.HorizontalOffset = loc.X - tb.ActualWidth / 2;
			msgPopup.VerticalOffset = loc.Y - tb.ActualHeight / 2;
			tb.Focus();
		}

		/// <summary>
		/// NoteHit tests to see if a note is under the location (and returns if it is).
		/// Used by rubberbanding to determine the behavior.
		/// </summary>
		/// <param name="pt"></param>
		/// <returns></returns>
		public StickeyNote NoteHit(Point pt)
		{
			// Used by the rubber band to tell a note under the cursor apart from empty space.
			return mNotesDrawingCanvas.HitTest(pt);
		}

		/// <summary>
		/// Updates the text for notes
		/// </summary>
		public void UpdateNotes()
		{
            // Notes are drawn only in modes that map to a shared graphic mode, that is Model and
            // Results.
            var mode = GetGraphicMode(ActiveViewType);
            if (mode != null)
            {
                mNotesDrawingCanvas.UpdateText(mode.Value);
            }
		}

        private void RangeSliderChanged(object sender, LinearGradientBrushChangedEventArgs e)
        {
            // Any change to a contour bar's gradient re-renders so the coloured results match the
            // legend.
            UpdateRender();
        }


    }
}
