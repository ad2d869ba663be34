/*
 * Hosts eight indexed tabs, numbered 0 to 7: model, results, capacity diagram, moment X, moment Y,
 * bending, surface and report. The model and result tabs share one GraphicsViewport. Whichever of
 * those two views is active adopts it, and the other releases it. A tab switch runs through
 * UpdateSelectedIndex, which hands the viewport over and broadcasts a ViewTypeChange through the
 * delegate given to SetChangeDelegate. Incoming changes arrive through OnChange, which refreshes
 * which tabs are enabled and then passes the change to every child view. The image capture methods
 * save the camera and the tab, switch, render, and then put both back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Media.Media3D;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.ConcreteSection.Data.Results;
using Commands = IXRARIX.ConcreteSection;
using IXRARIX.ConcreteSection.Graphics;
using IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals;
using IXRARIX.ConcreteSection.Graphics.Views;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Utilities;
using IXRARIX.Data;
using IXRARIX.Data.Preferences;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// Interaction logic for TabbedWindowFrame.xaml
    /// </summary>
    public partial class TabbedWindowFrame : UserControl
    {
        /// <summary>
        /// Each read returns the shared filter instance, so settings changed here are seen by every
        /// other user of the filter.
        /// </summary>
        private static Filters.ModelFilter ModelFilter => Filters.ModelFilter.Filter;
        private static Filters.ResultFilter ResultFilter => Filters.ResultFilter.Filter;

        /// <summary>
        /// The single 3D viewport shared by the model and result views. It is created before
        /// InitializeComponent, so it already exists when the XAML-built views are wired to it.
        /// </summary>
        private GraphicsViewport mGraphicController;
        /// <summary>
        /// Defaults to a no-op so that UpdateSelectedIndex can broadcast safely before
        /// SetChangeDelegate has supplied the real delegate.
        /// </summary>
        private Action<Change> mBroadCaster;
        /// <summary>
        /// One list instance is reused by GetContextMenu, which clears and refills it on every
        /// read.
        /// </summary>
        private List<FrameworkElement> mContextMenuItems;
        /// <summary>
        /// Label for the last image copied by CopyImageToClipboard. It is static, so it is shared
        /// across instances and keeps its value until the next copy that matches a mode.
        /// </summary>
        public static string ClippedImageName = "";

        /// <summary>
        /// Re-entrancy guard. Changing SelectedIndex raises SelectionChanged, which broadcasts a
        /// change, and that change can come back into OnChange. While this flag is set, OnChange
        /// ignores such echoes.
        /// </summary>
        private bool MyOwnChangeMessage;
        /// <summary>
        /// Mouse position relative to the active graphic view, recorded each time the context menu
        /// opens. It is static and shared.
        /// </summary>
        public static Point ContextMenuLocation = new Point();

        public TabbedWindowFrame()
        {
            DataContext = this;
            mGraphicController = new GraphicsViewport();
            InitializeComponent();
            mBroadCaster = x => { };

            // Each MomentView is told which diagram it draws. The surface view is a separate type
            // and gets no Type.
            mMomentXView.Type = DiagramType.MomentX;
            mMomentYView.Type = DiagramType.MomentY;
            mBendingView.Type = DiagramType.Bending;
            mMomentResultsDiagramView.Type = DiagramType.ResultDiagram;

            // Both views point at the same viewport. AdoptView and ReleaseView decide which one
            // currently owns it, and the model view adopts it first.
            mModelView.SetView(mGraphicController);
            mResultView.SetView(mGraphicController);

            mContextMenuItems = new List<FrameworkElement>();

            mModelView.AdoptView();
            // Subscribed last, so selection events raised while the XAML is built do not run
            // UpdateSelectedIndex before setup is complete.
            mTabControl.SelectionChanged += MTabControl_SelectionChanged;
        }

        private void MTabControl_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            UpdateSelectedIndex();
        }

        public void SetChangeDelegate(Action<Change> broadCastChange)
        {
            Debugging.AssertObject(broadCastChange, "change delegate sent to TabbedWindowFrame");
            mBroadCaster = broadCastChange;
        }

        internal void OnChange(Change change)
        {
            // Changes caused by this control's own tab switch are dropped here so they do not loop
            // back.
            if (MyOwnChangeMessage) return;

            // Tab enablement is refreshed on every change, because diagrams and results can appear
            // or disappear with any project change.
            SetupTabVisibility();

            if (ChangeType.ReportCreated == change.Type)
            {
                // Index 7 is the report tab. The flag is raised around the switch so the
                // SelectionChanged broadcast that follows does not re-enter OnChange.
                MyOwnChangeMessage = true;
                mTabControl.SelectedIndex = 7;
                MyOwnChangeMessage = false;
            }

            // The viewport and every child view receive each change.
            mGraphicController.OnChange(change);
            mModelView.OnChange(change);
            mResultView.OnChange(change);
            mReportView.OnChange(change);
            // Each diagram view is also told whether it is the active view, read from the static
            // GraphicsViewport.ActiveViewType that UpdateSelectedIndex keeps current.
            mMomentXView.OnChange(change, CSGraphicMode.MomentXDiagram == GraphicsViewport.ActiveViewType);
            mMomentYView.OnChange(change, CSGraphicMode.MomentYDiagram == GraphicsViewport.ActiveViewType);
            mBendingView.OnChange(change, CSGraphicMode.BendingDiagram == GraphicsViewport.ActiveViewType);
            mSurfaceView.OnChange(change, CSGraphicMode.SurfaceDiagram == GraphicsViewport.ActiveViewType);
            mMomentResultsDiagramView.OnChange(change, CSGraphicMode.ResultsDiagram == GraphicsViewport.ActiveViewType);
        }

        private void SetupTabVisibility()
        {
            // A diagram tab is enabled only while the project holds at least one interaction
            // diagram of its type. Both result tabs are enabled only while any results exist.
            mMomentXGraphTab.IsEnabled = CS.Controller.Project.InteractionDiagrams.Any(id => (id.Type == DiagramType.MomentX));
            mMomentYGraphTab.IsEnabled = CS.Controller.Project.InteractionDiagrams.Any(id => (id.Type == DiagramType.MomentY));
            mBendingGraphTab.IsEnabled = CS.Controller.Project.InteractionDiagrams.Any(id => (id.Type == DiagramType.Bending));
            mSurfaceGraphTab.IsEnabled = CS.Controller.Project.InteractionDiagrams.Any(id => (id.Type == DiagramType.Surface));
            mResultsInteractionTab.IsEnabled = CS.Controller.Project.Results.Any();
            mResultsTab.IsEnabled = CS.Controller.Project.Results.Any();

            // Forces a synchronous layout pass so the tab strip shows the new enabled states at
            // once.
            mTabControl.UpdateLayout();
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            // The zoom commands see the key press before normal key handling does.
            Commands.UICommands.ZoomToFit.HandleIf(this, e);
            Commands.UICommands.ZoomArea.HandleIf(this, e);
            base.OnPreviewKeyDown(e);
        }

        /// <summary>
        /// Maps the tab index to its hosting control. It returns null for any index outside 0 to 7,
        /// such as -1 when no tab is selected.
        /// </summary>
        public UserControl ActiveView
        {
            get
            {
                if (0 == SelectedIndex) return mModelView;
                if (1 == SelectedIndex) return mResultView;
                if (2 == SelectedIndex) return mMomentResultsDiagramView;
                if (3 == SelectedIndex) return mMomentXView;
                if (4 == SelectedIndex) return mMomentYView;
                if (5 == SelectedIndex) return mBendingView;
                if (6 == SelectedIndex) return mSurfaceView;
                if (7 == SelectedIndex) return mReportView;

                return null;
            }
        }

        public void AddVerticalColumnLine()
        {
            // true adds a vertical column line and false a horizontal one.
            mModelView.AddColumnLine(true);
        }

        public void AddHorizontalColumnLine()
        {
            mModelView.AddColumnLine(false);
        }


        public void ReportPasteClipboard()
        {
            mReportView.PasteClipboard();
        }


        /// <summary>
        /// Returns null when the viewport is not initialized or no project is open. Otherwise it
        /// captures the model tab zoomed to its visible extents, with the view cube hidden. The
        /// camera width, target and offset and the selected tab are saved first and restored
        /// afterwards.
        /// </summary>
        public BitmapSource GetFullModelImage(double? dpiOverride = null)
        {
            if (!mGraphicController.IsInitialized) return null;
            if (!CS.Controller.IsProjectOpen) return null;

            BitmapSource image = null;
            int saveView = mTabControl.SelectedIndex;
            if (null != mModelView)
            {
                double width = mGraphicController.mCamera.CameraWidth;
                Point3D point = mGraphicController.mCamera.TargetPosition;
                Vector3D offset = mGraphicController.mCamera.Offset;
                mTabControl.SelectedIndex = 0;
                mGraphicController.ViewCube.Visibility = System.Windows.Visibility.Hidden;
                mGraphicController.ZoomToVisibleExtents();
                // Toggling PictureView twice leaves its value unchanged but passes it through both
                // states before the capture.
                ModelFilter.PictureView = !ModelFilter.PictureView;
                ModelFilter.PictureView = !ModelFilter.PictureView;
                // Pauses before and after the render, so the tab switch, zoom and redraw finish
                // before the bitmap is taken and the restored state settles afterwards.
                Pause();
                mGraphicController.UpdateRender();
                image = getDXViewBitmap(dpiOverride);
                Pause();
                mGraphicController.mCamera.CameraWidth = width;
                mGraphicController.mCamera.TargetPosition = point;
                mGraphicController.mCamera.Offset = offset;
                mTabControl.SelectedIndex = saveView;
                // The view cube is shown again only if the model filter has it turned on, not
                // simply because it was hidden above.
                if (ModelFilter.ViewCube)
                    mGraphicController.ViewCube.Visibility = System.Windows.Visibility.Visible;
            }

            return image;
        }

        private void Pause()
        {
            // Invoking an empty action at ContextIdle blocks until the dispatcher has run all
            // queued work of higher priority, such as layout and rendering. Any exception is
            // swallowed.
            try { Dispatcher.Invoke(() => { }, System.Windows.Threading.DispatcherPriority.ContextIdle); } catch { }
        }

        public void CopyImageToClipboard()
        {
            // The model and result tabs are captured from the 3D viewport. Each diagram view
            // copies itself. The report tab copies nothing here.
            if (null != ActiveGraphicView)
            {
                Clipboard.SetImage(getDXViewBitmap());
            }
            else if (ActiveViewType == CSGraphicMode.BendingDiagram)
            {
                mBendingView.CopyToClipboard();
            }
            else if (ActiveViewType == CSGraphicMode.MomentXDiagram)
            {
                mMomentXView.CopyToClipboard();
            }
            else if (ActiveViewType == CSGraphicMode.MomentYDiagram)
            {
                mMomentYView.CopyToClipboard();
            }
            else if (ActiveViewType == CSGraphicMode.SurfaceDiagram)
            {
                mSurfaceView.CopyToClipboard();
            }
            else if (ActiveViewType == CSGraphicMode.ResultsDiagram)
            {
                mMomentResultsDiagramView.CopyToClipboard();
            }

            // Labels the copy by the active mode. For the report view no case matches, so the
            // previous ClippedImageName is kept.
            switch (ActiveViewType)
            {
                case CSGraphicMode.Model:
                    ClippedImageName = @"Model View: " + ModelFilter.VisibleServiceCase.Name;
                    break;
                case CSGraphicMode.BendingDiagram:
                    ClippedImageName = @"Bending Diagram";
                    break;
                case CSGraphicMode.Results:
                    // Uses the visible result case's full name when one is set, and a generic
                    // label otherwise.
                    if (ResultFilter.VisibleResultCase!=null)
                    ClippedImageName = @"Result View: " + ResultFilter.VisibleResultCase.FullName;
                    else ClippedImageName = @"Result View";
                    break;
                case CSGraphicMode.MomentXDiagram:
                    ClippedImageName = @"Moment X Diagram";
                    break;
                case CSGraphicMode.MomentYDiagram:
                    ClippedImageName = @"Moment Y Diagram";
                    break;
                case CSGraphicMode.SurfaceDiagram:
                    ClippedImageName = @"Interaction Surface";
                    break;
                case CSGraphicMode.ResultsDiagram:
                    ClippedImageName = @"Capacity Diagram";
                    break;
            }
        }

        /// <summary>
        /// Renders the 3D viewport into a bitmap at the print DPI. If that fails, it retries at 96
        /// DPI, and if that also fails it snapshots the model or result control. In that last case
        /// no RenderTargetBitmap is built, so the method returns null. The wait cursor is shown
        /// during the work, and the previous cursor is put back on both returns.
        /// </summary>
        private RenderTargetBitmap getDXViewBitmap(double? dpiOverride = null)
        {
            Cursor c = Mouse.OverrideCursor;
            Mouse.OverrideCursor = Cursors.Wait;
            RenderTargetBitmap rtb = null;
            BitmapSource dxImage = null;
            try
            {
                // An explicit override wins over the user's print-resolution preference.
                double screenDPI = dpiOverride ?? UserPreferences.GraphicPrintResolution.DoubleValue;
                // WPF works in 96-DPI units. At 300 DPI the ratio is 3.125, so an 800x600 viewport
                // becomes a 2500x1875 bitmap.
                double ratio = screenDPI / 96;

                dxImage = mGraphicController.mDXViewportView.RenderToBitmap((int)mGraphicController.ActualWidth, (int)mGraphicController.ActualHeight,
                    -1, screenDPI, screenDPI);

                rtb = new RenderTargetBitmap((int)(mGraphicController.ActualWidth * ratio), (int)(mGraphicController.ActualHeight * ratio), 
                    screenDPI, screenDPI, PixelFormats.Pbgra32);
            }
            catch
            {
                try
                {
                    dxImage = mGraphicController.mDXViewportView.RenderToBitmap((int)mGraphicController.ActualWidth, (int)mGraphicController.ActualHeight,
                        -1, 96, 96);

                    rtb = new RenderTargetBitmap((int)mGraphicController.ActualWidth, (int)mGraphicController.ActualHeight, 96,
                        96, PixelFormats.Pbgra32);
                }
                catch
                {
                    dxImage = (mTabControl.SelectedIndex == 0) ? getControlBitmap(mModelView) : getControlBitmap(mResultView);
                }
            }

            // Only the last fallback leaves rtb null.
            if (null == rtb)
            {
                Mouse.OverrideCursor = c;
                return null;
            }

            // The viewport's own WPF content is drawn first, with the DX surface hidden. The
            // surface is made visible again right after.
            mGraphicController.mDXViewportView.Visibility = System.Windows.Visibility.Hidden;
            rtb.Render(mGraphicController);
            mGraphicController.mDXViewportView.Visibility = System.Windows.Visibility.Visible;

            // The DX rendering is then drawn on top through a temporary Image. It is not in the
            // visual tree, so it must be measured and arranged before RenderTargetBitmap.Render
            // will draw it at its natural size.
            Image imageControl = new Image();
            imageControl.Source = dxImage;
            imageControl.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            imageControl.Arrange(new Rect(0, 0, imageControl.DesiredSize.Width, imageControl.DesiredSize.Height));
            rtb.Render(imageControl);

            Mouse.OverrideCursor = c;
            return rtb;
        }

        /// <summary>
        /// The bitmap is sized from the viewport's dimensions rather than the control's, at the
        /// print DPI. Adding 0.5 before truncating rounds the size: at 150 DPI the ratio is 1.5625,
        /// and 801 wide gives 1252.06, so 1252 pixels.
        /// </summary>
        private RenderTargetBitmap getControlBitmap(Control control)
        {
            Cursor c = Mouse.OverrideCursor;
            Mouse.OverrideCursor = Cursors.Wait;
            double screenDPI = UserPreferences.GraphicPrintResolution.DoubleValue;
            double ratio = screenDPI / 96;

            RenderTargetBitmap rtb = new RenderTargetBitmap((int)(mGraphicController.ActualWidth * ratio + 0.5),
                (int)(mGraphicController.ActualHeight * ratio + 0.5), 96 * ratio, 96 * ratio, PixelFormats.Pbgra32);

            rtb.Render(control);
            Mouse.OverrideCursor = c;
            return rtb;
        }

        /// <summary>
        /// Does nothing if there is no active text report. It copies only the selected table when
        /// one is selected, and the whole report otherwise. Clipboard failures are swallowed.
        /// </summary>
        public void CopyTextToClipboard(char delimiter)
        {
            IProgramTextReport textReport = CS.Controller.ActiveTextReport;
            if (null != textReport)
            {
                string text;
                if (textReport.SelectedTable != null)
                {
                    text = textReport.SelectedTable.AsDelimitedText(textReport, delimiter);
                }
                else
                {
                    text = textReport.AsDelimitedText(delimiter);
                }

                try { Clipboard.SetText(text); } catch { }
            }
        }

        public void ResetUI()
        {
            // If the viewport is not loaded yet, it is flagged to load all visuals later instead
            // of being redrawn now.
            if (mGraphicController.IsLoaded)
                mGraphicController.InvalidateVisual();
            else
                mGraphicController.NeedLoadAllVisuals = true;

            // The visible service case is saved before the reset and restored last. This way the
            // tab switch and visual reload run with the filter reset, but the user's case
            // survives.
            ServiceCase cs = ModelFilter.VisibleServiceCase;
            ModelFilter.ResetVisibleCase();
            mTabControl.SelectedIndex = 0;
            if (mGraphicController.IsLoaded)
                mGraphicController.LoadAllVisuals(false);
            ModelFilter.VisibleServiceCase = cs;
        }

        /// <summary>
        /// Counts the whole results sequence. It is equivalent to Any for the true/false answer.
        /// </summary>
        public bool HaveResults { get { return CS.Controller.Project.Results.Count() > 0; } }

        public int SelectedIndex { get { return mTabControl.SelectedIndex; } }

        /// <summary>
        /// Runs on every tab change. It reads the old mode from the static ActiveViewType, hands
        /// the new mode to the viewport, and releases the viewport from its old owner. It then
        /// adopts it for tab 0 or 1 and broadcasts ViewTypeChange(new, old). Example: going from
        /// Results to Bending, mResultView releases, nothing adopts, and the broadcast carries
        /// (BendingDiagram, Results).
        /// </summary>
        public void UpdateSelectedIndex()
        {
            // Returns without broadcasting if the viewport does not exist.
            if (null == mGraphicController) return;

            CSGraphicMode oldMode = GraphicsViewport.ActiveViewType;
            mGraphicController.UpdateGraphicViewType(ActiveViewType);

            if (CSGraphicMode.Model == oldMode)
                mModelView.ReleaseView();
            else if (CSGraphicMode.Results == oldMode)
                mResultView.ReleaseView();

            // Stays Model for an out-of-range index such as -1.
            CSGraphicMode newMode = CSGraphicMode.Model;
            if (0 == SelectedIndex)
            {
                newMode = CSGraphicMode.Model;
                mModelView.AdoptView();
                mGraphicController.UpdateLayers(CSGraphicMode.Model);
            }
            else if (1 == SelectedIndex)
            {
                if (CS.Controller.Project.Results.Any())
                {
                    // Makes sure the results tab shows a result case that still exists. If none is
                    // set, or the set one was removed, it falls back to the first result.
                    if (ResultFilter.VisibleResultCase == null || !CS.Controller.Project.Results.Contains(ResultFilter.VisibleResultCase))
                    {
                        ResultFilter.VisibleResultCase = CS.Controller.Project.Results.First();
                    }
                }
                newMode = CSGraphicMode.Results;
                mResultView.AdoptView();
                mGraphicController.UpdateLayers(CSGraphicMode.Results);
            }
            else if (2 == SelectedIndex)
            {
                newMode = CSGraphicMode.ResultsDiagram;
            }
            else if (3 == SelectedIndex)
            {
                newMode = CSGraphicMode.MomentXDiagram;
            }
            else if (4 == SelectedIndex)
            {
                newMode = CSGraphicMode.MomentYDiagram;
            }
            else if (5 == SelectedIndex)
            {
                newMode = CSGraphicMode.BendingDiagram;
            }
            else if (6 == SelectedIndex)
            {
                newMode = CSGraphicMode.SurfaceDiagram;
            }
            else if (7 == SelectedIndex)
            {
                newMode = CSGraphicMode.ReportView;
            }

            mBroadCaster(new ViewTypeChange(newMode, oldMode));
        }

        internal void ZoomWindowToAll()
        {
            mGraphicController.ZoomToVisibleExtents();
        }

        internal void ZoomToVisual(CSBaseVisual3D visual)
        {
            mGraphicController.ZoomToVisual(visual);
        }

        internal void ZoomWindow(double percentage)
        {
            mGraphicController.ZoomBy(percentage);
        }

        /// <summary>
        /// Acts only on the model or result tab, and only with a non-null item.
        /// </summary>
        internal void ZoomToObject(BaseData dataItem)
        {
            if (ActiveGraphicView != null && dataItem != null)
            {
                ActiveGraphicView.ZoomToObject(dataItem);
            }
        }

        internal void StartZoomBox()
        {
            if (ActiveGraphicView != null)
            {
                ActiveGraphicView.StartZoomBox();
            }
        }

        internal void Pan(double horizontalPercentage, double verticalPercentage)
        {
            mGraphicController.Pan(horizontalPercentage, verticalPercentage);
        }

        internal void Rotate(double leftRightPercentage, double topBottomPercentage)
        {
            mGraphicController.Rotate(leftRightPercentage, topBottomPercentage);
        }

        internal void Escape()
        {
            if (ActiveGraphicView != null)
            {
                ActiveGraphicView.Escape();
            }
        }

        /// <summary>
        /// Only tabs 0 and 1 host the 3D viewport. The other tabs yield null, which the zoom,
        /// escape and context-menu code check for.
        /// </summary>
        public BaseView ActiveGraphicView
        {
            get
            {
                if (0 == SelectedIndex)
                    return mModelView;
                if (1 == SelectedIndex)
                    return mResultView;

                return null;
            }
        }

        public CSGraphicMode ActiveViewType
        {
            get
            {
                if (0 == SelectedIndex)
                    return CSGraphicMode.Model;
                else if (1 == SelectedIndex)
                    return CSGraphicMode.Results;
                else if (2 == SelectedIndex)
                    return CSGraphicMode.ResultsDiagram;
                else if (3 == SelectedIndex)
                    return CSGraphicMode.MomentXDiagram;
                else if (4 == SelectedIndex)
                    return CSGraphicMode.MomentYDiagram;
                else if (5 == SelectedIndex)
                    return CSGraphicMode.BendingDiagram;
                else if (6 == SelectedIndex)
                    return CSGraphicMode.SurfaceDiagram;
                else if (7 == SelectedIndex)
                    return CSGraphicMode.ReportView;

                // Asserts for an unknown index and then falls back to Model.
                Debugging.AssertCondition(false, "Bad tab");
                return CSGraphicMode.Model;
            }
        }

        public MomentView MomentResultsDiagramView { get { return mMomentResultsDiagramView; } }
        public MomentView MomentXGraphView { get { return mMomentXView; } }
        public MomentView MomentYGraphView { get { return mMomentYView; } }
        public MomentView BendingGraphView { get { return mBendingView; } }
        public SurfaceView SurfaceGraphView { get { return mSurfaceView; } }
        public GraphicsViewport GraphicController { get { return mGraphicController; } }


        public void PrintPreviewCurrentView()
        {
            PrintActiveView(false);
        }

        public void PrintCurrentView()
        {
            PrintActiveView(true);
        }

        /// <summary>
        /// Graphic and diagram tabs are rendered to a bitmap for preview or printing. The report
        /// tab prints directly, and asking it for a preview does nothing.
        /// </summary>
        private void PrintActiveView(bool justPrint)
        {
            switch (SelectedIndex)
            {
                case 0: SwitchToPrintPreview(mModelView, justPrint); break;
                case 1: SwitchToPrintPreview(mResultView, justPrint); break;
                case 2: SwitchToPrintPreview(mMomentResultsDiagramView, justPrint); break;
                case 3: SwitchToPrintPreview(mMomentXView, justPrint); break;
                case 4: SwitchToPrintPreview(mMomentYView, justPrint); break;
                case 5: SwitchToPrintPreview(mBendingView, justPrint); break;
                case 6: SwitchToPrintPreview(mSurfaceView, justPrint); break;
                case 7:
                    if (justPrint)
                        mReportView.Print();
                    break;
                default:
                    Debugging.AssertCondition(false, "Add a new view type?"); break;
            }
        }

        /// <summary>
        /// Views derived from BaseView are captured through the 3D path. Any other control is
        /// snapshotted at viewport size. The result is passed to the main window, which must be a
        /// MainWindow.
        /// </summary>
        public void SwitchToPrintPreview(System.Windows.Controls.UserControl control, bool justPrint)
        {
            RenderTargetBitmap rtb = null;
            if (control is BaseView)
            {
                rtb = getDXViewBitmap();
            }
            else
            {
                rtb = getControlBitmap(control);
            }

            ((MainWindow)Application.Current.MainWindow).SwitchToPrintPreview(rtb, justPrint);
        }

        /// <summary>
        /// Zooms to all and then by the preference zoom factor, and moves the title block for
        /// printing before the capture. The title block is restored afterwards. The camera itself
        /// is restored by GetFullModelImage.
        /// </summary>
        public BitmapSource FullModelImage()
        {
            ZoomWindowToAll();
            ZoomWindow(Data.Preferences.GraphicZoomFactor.DoubleValue);
            GraphicController.MoveTitleBlockForPrinting(null);
            var img = GetFullModelImage();
            GraphicController.RestoreTitleBlock();
            return img;
        }

        /// <summary>
        /// Looks up the result case by Tag and returns null if none matches, if the viewport is not
        /// initialized, or if no project is open. The filter's visible case and title setting, the
        /// camera and the tab are saved. The chosen case is then forced visible with the project
        /// title, the results tab is captured, and everything is put back.
        /// </summary>
        public BitmapSource GetResultImage(int resultTag)
        {
            if (!mGraphicController.IsInitialized) return null;
            if (!CS.Controller.IsProjectOpen) return null;

            ResultCase rc = CS.Controller.Project.Results.FirstOrDefault(r => r.Tag == resultTag);
            if (null == rc) return null;
            if (null == mResultView) return null;

            ResultCase resultSave = ResultFilter.VisibleResultCase;
            bool showTitleBlock = ResultFilter.ShowProjectTitle;
            ResultFilter.VisibleResultCase = rc;
            ResultFilter.ShowProjectTitle = true;
            int saveView = mTabControl.SelectedIndex;
            double width = mGraphicController.mCamera.CameraWidth;
            Point3D point = mGraphicController.mCamera.TargetPosition;
            Vector3D offset = mGraphicController.mCamera.Offset;
            // Switching to tab 1 runs UpdateSelectedIndex. It keeps rc, because rc is taken from
            // the project's current results.
            mTabControl.SelectedIndex = 1;
            mGraphicController.ViewCube.Visibility = System.Windows.Visibility.Hidden;
            mGraphicController.ZoomToVisibleExtents();
            Pause();
            RenderTargetBitmap image = getDXViewBitmap();
            Pause();            
            mGraphicController.mCamera.CameraWidth = width;
            mGraphicController.mCamera.TargetPosition = point;
            mGraphicController.mCamera.Offset = offset;
            mTabControl.SelectedIndex = saveView;
            if (ResultFilter.ViewCube)
                mGraphicController.ViewCube.Visibility = System.Windows.Visibility.Visible;
            ResultFilter.VisibleResultCase = resultSave;
            ResultFilter.ShowProjectTitle = showTitleBlock;

            return image;
        }


        /// <summary>
        /// Tables given in useThese are added to a new system report, which is then created in the
        /// project. A null or empty list creates no report. Either way the report tab is selected
        /// and regenerated, and the index is set to 7 again afterwards so tab 7 ends selected.
        /// </summary>
        public void SwitchToReport(IReadOnlyList<IXRARIX.Data.Report.IReportTable> useThese)
        {
            if (useThese!=null && useThese.Any())
            {
                TextReport rprt = new TextReport(CS.Controller.Project, IXRARIX.Data.Report.ReportStatus.SystemReport);
                foreach (IXRARIX.Data.Report.IReportTable tbl in useThese)
                {
                    rprt.AddTable(tbl);
                }
                CS.Controller.CreateReport(rprt);
            }
            mTabControl.SelectedIndex = 7;
            mReportView.GenerateReport();
            mTabControl.SelectedIndex = 7;
        }

        public void SwitchToResultsView()
        {
            mTabControl.SelectedIndex = 1;
        }

        private void OnContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            // Recorded even when no graphic view is active.
            ContextMenuLocation = Mouse.GetPosition(ActiveGraphicView);
            if (ActiveGraphicView != null && ActiveGraphicView.GetContextMenu != null)
            {
                //Cancel out any in-progress operations e.g. dragging
                Escape();

                // The menu is rebuilt from the active view's items each time it opens.
                ContextMenu cm = this.ContextMenu;
                cm.Items.Clear();
                foreach (var content in ActiveGraphicView.GetContextMenu)
                {                   
                    cm.Items.Add(content);
                }

                this.ContextMenu.IsOpen = true;
                this.ContextMenu.StaysOpen = true;
            }
            else if (ActiveGraphicView == null)
            {
                // On tabs without a graphic view, the menu is emptied.
                this.ContextMenu.Items.Clear();
            }
        }

        /// <summary>
        /// Each read clears the shared list and rebuilds it with a Help item and a separator at
        /// positions 0 and 1. The same list instance is returned each time, so earlier references
        /// see the new contents.
        /// </summary>
        public List<FrameworkElement> GetContextMenu
        {
            get
            {
                mContextMenuItems.Clear();
                int count = 0;
                var n = new MenuItem() { Command = (ICommand)Commands.UICommands.Help};
                mContextMenuItems.Insert(count++, n);
                mContextMenuItems.Insert(count++, new Separator());
                
                return mContextMenuItems;
            }
        }

        public ModelView ModelView { get { return mModelView; } }

        #region protected void AddToMenuIfAvailable(RoutedUICommand command)

        /// <summary>
        /// Appends a command item to the shared list. The next GetContextMenu read clears it away.
        /// </summary>
        protected void AddToMenuIfAvailable(RoutedUICommand command)
        {
            MenuItem mi = new MenuItem();
            mi.Command = command;
            mContextMenuItems.Add(mi);
        }

        #endregion
    }
}
