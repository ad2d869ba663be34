/*
 * Runs the main window of the concrete section program: it shows either the start-up control or
 * the docked work panes, sends ribbon and keyboard commands to CS.Controller, and passes every
 * change message on to the panes. The panes (project manager, status, tabbed graphics frame,
 * status bar, find tool) are built on first read while a project is open and dropped as soon as
 * none is. BroadcastChangeMessage feeds each pane in a fixed order and then raises PropertyChanged
 * so the window's bindings pick up new or dropped panes. Command handlers come in pairs: a
 * CanExecute check on the open project and the active view type, and an Executed handler that
 * calls the controller or the graphics frame. WriteUI and ReadUI keep grids, filters and graphics
 * state inside the project stream. ReadDocking and WriteDocking keep the tool-window layout in a
 * separate file that ends with a version suffix.
 */
using System;
using System.IO;
using System.Linq;
using System.ComponentModel;
using Microsoft.Win32;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;


using ActiproSoftware.Windows.Controls.Docking; //// Add for Docking
using ActiproSoftware.Windows.Controls.Docking.Serialization; //// Add for Serialize

using IXRARIX.UI.Controls;
using IXRARIX.UI.Dialogs;
using IXRARIX.UI.Dialogs.Materials;
using IXRARIX.UI.Dialogs.Shapes;
using IXRARIX.UI.Graphics;
using IXRARIX.UI.Inspector;
using IXRARIX.UI.Utilities;

using IXRARIX.Data;
using IXRARIX.Data.Grids;
using IXRARIX.Data.Load;
using IXRARIX.Data.Management;
using IXRARIX.Data.Materials;
using IXRARIX.Data.Preferences;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Data.UI;

using IXRARIX.Licensing;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Utility;

using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Dialogs;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Graphics;
using IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals;
using IXRARIX.ConcreteSection.Dialogs.GenerateCopies;
using IXRARIX.ConcreteSection.Dialogs.LC;

namespace IXRARIX.ConcreteSection
{
    using CS = IXRARIX.ConcreteSection.Management.CS;
    using Licensing = IXRARIX.Core.Licensing;

    public partial class MainWindow : System.Windows.Controls.Ribbon.RibbonWindow,
                                      IMessageBroadcaster<Change>, IMessenger, INotifyPropertyChanged
    {
        /// <summary>
        /// Built lazily by the ProjectManager property and reset to null whenever that property is
        /// read with no project open.
        /// </summary>
        private ProjectManager mProjectManager;
        /// <summary>
        /// Lazily created status pane, with the same open-project lifetime as mProjectManager.
        /// </summary>
        private ProjectStatus mProjectStatus;
        /// <summary>
        /// Graphics frame that holds the views. It must exist before the project manager is built,
        /// so the ProjectManager getter reads the property first.
        /// </summary>
        private TabbedWindowFrame mTabbedWindowFrame;
        /// <summary>
        /// Status bar pane. OnMouseLocationChanged reads this field and not the property, so mouse
        /// moves never create it.
        /// </summary>
        private StatusBar mStatusBar;
        /// <summary>
        /// Find tool pane. IsVisibleInFindTool checks this field for null so that a visibility test
        /// never builds the pane.
        /// </summary>
        private FindTool mFindTool;
        /// <summary>
        /// True between BroadcastBusy and BroadcastReady. The ask methods read it to drop and later
        /// restore the busy state around a modal dialog.
        /// </summary>
        private bool mBusy;
        /// <summary>
        /// Shows the controller's current progress while busy. It is started in BroadcastBusy and
        /// stopped in BroadcastReady.
        /// </summary>
        private readonly ThreadedProgress mControllerProgress;

        /// <summary>
        /// Holds the saved window size, position and maximized flag. The Window* properties read
        /// and write through it, and SaveWindowSettings stores it.
        /// </summary>
        private WinLocationManager mWinLocation;

        /// <summary>
        /// Set only when ToggleFindToolState auto-hid a docked find tool for a view that has no
        /// find tool. It lets the tool be docked again on return, and lets WriteDocking restore it
        /// before the layout is saved.
        /// </summary>
        private bool mFindToolIsHiddenForReport = false;
        /// <summary>
        /// State of the find tool's docking window just before it was hidden for such a view, so
        /// only a tool that was docked gets docked again.
        /// </summary>
        private DockingWindowState mFindToolLastState;

        /// <summary>
        /// Shown before InitializeComponent so it covers start-up, and faded out in
        /// MainWindow_Loaded.
        /// </summary>
        private readonly SplashScreen mSplash;

        /// <summary>
        /// Drawing cursors loaded from resources by LoadCursors. They are static so the static
        /// cursor properties can reach them. Until loaded they are null and the properties fall
        /// back to the hand cursor.
        /// </summary>
        static private System.Windows.Input.Cursor mSlabCursor, mRectangleCursor, mReinforcementCursor, mCircleCursor, mPolygonCursor;

        /// <summary>
        /// Order matters here: the splash shows before the XAML is built, and the window is
        /// registered with the controller before the project UI stream is read.
        /// </summary>
        public MainWindow()
        {
            // An empty path means the docking layout file has not been resolved yet. ReadDocking
            // resolves it, and WriteDocking skips saving while it is still empty.
            mDockManagerLayoutFile = "";

            GraphicsCardSettings.InitializeSettings(this);

            // Image path relative to the application's resources. The constructor shows it without
            // auto-close and closes it later itself.
            mSplash = new SplashScreen("Resources/CSSplash.png");

            InspectorControl.ProgramDefaultColorTheme = ETColorTheme.GrayTheme;

            // Sets an early caption for the splash period. The bound WindowTitle property later
            // supplies the full title.
            Title = Controller<Project, Change>.ProductName;
            mSplash.Show(false);

            InitializeComponent();

            // The window handle does not exist until SourceInitialized, so the message hook is
            // attached in that handler and not here.
            SourceInitialized += OnSourceInitialized;

            {
                Loaded += MainWindow_Loaded;
                DataContext = this;
                // Registers this window with the controller, which then calls back into the
                // broadcast, busy and ask methods below.
                CS.Controller.SetUI(this);
                // Receives the current Shift key state along with the product name and major
                // version, so the state at start-up is passed to the location manager.
                mWinLocation = new WinLocationManager(Controller<Project, Change>.ProductName, Controller<Project, Change>.MajorVersion,
                                                      null, IsShiftKeyDown);
                mBusy = false;
                mControllerProgress = new ThreadedProgress();
            }

            // A project stream handed over by the application at start-up carries the saved UI
            // state. It is read once and disposed here, because nothing else reads it after this
            // point.
            var stream = (System.Windows.Application.Current as App)?.UIStream;
            if (stream != null)
            {
                ReadUI(stream);
                stream.Dispose();
            }

            // A project opened during start (the command line, crash recovery) was announced to the
            // start-up window only. The panes are told of it here, before anything is loaded, so the
            // graphics load all its visuals when they first show.
            if (CS.Controller.IsProjectOpen)
            {
                BroadcastChangeMessage(new Change(ChangeType.Project));
            }

            // Must run before any drawing mode asks for the custom cursors. Until then the static
            // properties return the hand cursor.
            LoadCursors();

            // The custom material dialog defaults to concrete and accepts only Concrete or Steel
            // materials.
            CustomMaterialDialog.SetProgramMaterialDefaults(Concrete.Default, m => { return (m is Concrete || m is Steel); });

            // Uses the same 2-unit spacing that SetupGrid applies to the first visible rectangular
            // grid after a quick add.
            PrePopulatedGrids.DefaultXSpacing.DoubleValue = 2;
            PrePopulatedGrids.DefaultYSpacing.DoubleValue = 2;
        }

        /// <summary>
        /// Shows the docking site with the ribbon expanded while a project is open. Otherwise it
        /// refreshes the recent-file list, shows the start-up control and minimizes the ribbon. It
        /// runs on load and at the start of every broadcast.
        /// </summary>
        void CheckVis()
        {
            if (CS.Controller.IsProjectOpen)
            {
                mDockingSite.Visibility = System.Windows.Visibility.Visible;
                mStartupControl.Visibility = System.Windows.Visibility.Hidden;

                ((System.Windows.Controls.Ribbon.Ribbon)mRibbon.Content).IsMinimized = false;

            }
            else
            {
                // Refreshed before the control is shown, so a file saved or opened during the last
                // session is listed.
                mStartupControl.UpdateRecentFileList();
                mStartupControl.Visibility = System.Windows.Visibility.Visible;
                mDockingSite.Visibility = System.Windows.Visibility.Hidden;

                ((System.Windows.Controls.Ribbon.Ribbon)mRibbon.Content).IsMinimized = true;
            }
        }

        /// <summary>
        /// Hooks WPFMaximizeWindow.WindowProc into the window's message loop. The handle only
        /// exists from SourceInitialized onward.
        /// </summary>
        private void OnSourceInitialized(object sender, EventArgs e)
        {
            var hwndSource = HwndSource.FromHwnd(new WindowInteropHelper(this).Handle);
            hwndSource.AddHook(WPFMaximizeWindow.WindowProc);
        }

        /// <summary>
        /// Fades the splash out over a quarter second and pads the preview pane by the caption
        /// height. It then restores the saved maximized state and shows the start-up screen or the
        /// panes.
        /// </summary>
        private void MainWindow_Loaded(object sender, RoutedEventArgs e)
        {
            mSplash.Close(TimeSpan.FromSeconds(0.25));
            mPreviewWindow.Padding = new Thickness(0, SystemParameters.WindowCaptionHeight, 0, 0);

            // A null location manager counts as not maximized.
            if (mWinLocation?.IsMaximized ?? false)
            {
                WindowState = WindowState.Maximized;
            }

            CheckVis();
        }

        /// <summary>
        /// Built on first read while a project is open, and set back to null on any read after the
        /// project closes.
        /// </summary>
        public ProjectManager ProjectManager
        {
            get
            {
                if (CS.Controller.IsProjectOpen)
                {
                    if (mProjectManager == null)
                    {
                        // Reading the frame property forces the tabbed frame to be built, with its
                        // change delegate, before the project manager and filters start sending
                        // changes.
                        var dummy = TabbedWindowFrame;

                        mProjectManager = new ProjectManager(BroadcastChangeMessage);
                        // The model filter, result filter and ribbon all report back into this
                        // window. Unit changes from the ribbon go to the controller through
                        // SendUnitsChange.
                        ModelFilter.Filter.SetChangeDelegate(BroadcastChangeMessage);
                        ResultFilter.Filter.SetChangeDelegate(BroadcastChangeMessage);
                        mRibbon.SetChangeDelegate(SendUnitsChange);
                    }
                }
                else
                {
                    mProjectManager = null;
                }
                return mProjectManager;
            }
        }

        /// <summary>
        /// Same open-project lifetime as ProjectManager: created on demand, nulled once no project
        /// is open.
        /// </summary>
        public ProjectStatus ProjectStatus
        {
            get
            {
                if (CS.Controller.IsProjectOpen)
                {
                    if (mProjectStatus == null)
                    {
                        mProjectStatus = new ProjectStatus();
                    }
                }
                else
                {
                    mProjectStatus = null;
                }
                return mProjectStatus;
            }
        }

        /// <summary>
        /// Created on demand while a project is open. After layout and a redraw it is ready to show
        /// at once. When the project is gone, its graphic controller is closed before the frame is
        /// dropped.
        /// </summary>
        public TabbedWindowFrame TabbedWindowFrame
        {
            get
            {
                if (CS.Controller.IsProjectOpen)
                {
                    if (mTabbedWindowFrame == null)
                    {
                        mTabbedWindowFrame = new TabbedWindowFrame();
                        mTabbedWindowFrame.SetChangeDelegate(BroadcastChangeMessage);
                        mTabbedWindowFrame.UpdateLayout();
                        mTabbedWindowFrame.InvalidateVisual();
                    }
                }
                else
                {
                    // The null-conditional skips the close when no frame was ever built.
                    mTabbedWindowFrame?.GraphicController.Close();
                    mTabbedWindowFrame = null;
                }
                return mTabbedWindowFrame;
            }
        }

        /// <summary>
        /// Created on demand while a project is open and nulled once none is.
        /// </summary>
        public StatusBar StatusBar
        {
            get
            {
                if (CS.Controller.IsProjectOpen)
                {
                    if (mStatusBar == null)
                    {
                        mStatusBar = new StatusBar();
                    }
                }
                else
                {
                    mStatusBar = null;
                }
                return mStatusBar;
            }
        }

        /// <summary>
        /// Created on demand while a project is open and nulled once none is.
        /// </summary>
        public FindTool FindTool
        {
            get
            {
                if (CS.Controller.IsProjectOpen)
                {
                    if (mFindTool == null)
                    {
                        mFindTool = new FindTool();
                    }
                }
                else
                {
                    mFindTool = null;
                }
                return mFindTool;
            }
        }

        /// <summary>
        /// Central change hub used by the controller and the panes. It updates visibility, passes
        /// the change to each pane while a project is open or resets the filters and grids when
        /// none is, then raises PropertyChanged for every bound property.
        /// </summary>
        public void BroadcastChangeMessage(Change change)
        {
            // Runs first so that the panes are shown or hidden before they handle the change.
            CheckVis();
            if (CS.Controller.IsProjectOpen)
            {
                ProjectManager.OnChange(change);
                ProjectStatus.OnChange();
                TabbedWindowFrame.OnChange(change);
                // Must precede FindTool.OnChange, because it may auto-hide or dock the find tool,
                // which changes the IsVisible value passed next.
                ToggleFindToolState(change);
                // The find tool is told whether its window is visible. When the popup of an
                // auto-hidden tool opens, a project change is sent to it again with true.
                FindTool.OnChange(change, mFindToolParent.IsVisible);
                StatusBar.OnChange(change);
                mRibbon.OnChange(change);

                // Runs last so that every pane already holds the new items when the selection
                // changes.
                SelectNew(change);
            }
            else
            {
                // Closing is detected here: any change arriving with no project open resets the
                // filters, the grid manager and the viewport.
                OnCloseProject();
            }

            // Raised for both branches so that bindings drop panes the getters now return as null,
            // or pick up panes they just built.
            OnPropertyChanged("ProjectManager");
            OnPropertyChanged("ProjectStatus");
            OnPropertyChanged("TabbedWindowFrame");
            OnPropertyChanged("FindTool");
            OnPropertyChanged("WindowTitle");
            OnPropertyChanged("StatusBar");
            OnPropertyChanged("RecentFiles");

            UpdateDebugWindow();
        }

        /// <summary>
        /// After a data change that asks for it, this selects the newly added items of one type.
        /// That type is the exact runtime type of the last added item with a visual. For example,
        /// if a Area and two bars with visuals are added, both bars are selected and the area is
        /// not. Subclasses of that type are not included.
        /// </summary>
        private void SelectNew(Change change)
        {
            if (change.TrySelectNew && change.Type == ChangeType.Data)
            {
                if (change.Added.Any())
                {
                    var lastType = change.Added.LastOrDefault(o => o.HasVisual)?.GetType();

                    if (lastType != null)
                    {
                        var selected = change.Added.Where(t => t.GetType() == lastType).ToList();
                        CS.Controller.ChangeSelection(selected);
                    }
                }
            }
        }

        /// <summary>
        /// Acts only on view-type changes. Entering a view that has no find tool auto-hides a
        /// docked find tool. Coming back to a view that has one docks it again, but only if it was
        /// docked before.
        /// </summary>
        private void ToggleFindToolState(Change change)
        {
            if (change is ViewTypeChange viewChange)
            {
                if (NoFindToolMode(viewChange.Mode))
                {
                    if (!mFindToolIsHiddenForReport)
                    {
                        // The state is recorded even when the tool is floating or already
                        // auto-hidden. In those cases the hidden flag stays false, so nothing is
                        // restored later.
                        mFindToolLastState = mFindToolParent.State;
                        if (mFindToolParent.State == DockingWindowState.Docked)
                        {
                            mFindToolParent.AutoHide();
                            // Layout is updated at once so the IsVisible value read by the
                            // following FindTool.OnChange reflects the new state.
                            UpdateLayout();
                            mFindToolIsHiddenForReport = true;
                        }
                    }
                }
                else
                {
                    if (mFindToolIsHiddenForReport)
                    {
                        // A tool that was auto-hidden before the switch stays auto-hidden. Only
                        // the flag is cleared.
                        if (mFindToolLastState == DockingWindowState.Docked)
                        {
                            mFindToolParent.Dock();
                            UpdateLayout();
                        }

                        mFindToolIsHiddenForReport = false;
                    }
                }
            }
        }

        /// <summary>
        /// Clears the per-project singletons, so the next project starts with fresh filters, grids
        /// and viewport state.
        /// </summary>
        private void OnCloseProject()
        {
            ModelFilter.ResetInstance();
            ResultFilter.ResetInstance();
            GridManager.Manager.Reset();
            GraphicsViewport.OnProjectClosed();
        }

        /// <summary>
        /// Clears the busy state first so the warning appears with a normal cursor and no progress
        /// display.
        /// </summary>
        public void BroadcastFailure(string message)
        {
            BroadcastReady();
            MessageBox.Show(message, System.Windows.Forms.Application.ProductName,
                            MessageBoxButton.OK, MessageBoxImage.Warning);
        }

        /// <summary>
        /// The wait cursor appears only when a long task is expected. Progress is shown whenever
        /// the controller currently has a progress object.
        /// </summary>
        public void BroadcastBusy(bool expectLong)
        {
            mBusy = true;
            if (expectLong)
            {
                Mouse.OverrideCursor = Cursors.Wait;
            }

            var progress = IXRARIX.ConcreteSection.Management.CS.Controller.CurrentProgress;
            if (progress != null)
            {
                mControllerProgress.Start(progress, this, false);
            }
        }

        /// <summary>
        /// Undoes everything BroadcastBusy set. It can be called when not busy.
        /// </summary>
        public void BroadcastReady()
        {
            mBusy = false;
            Mouse.OverrideCursor = null;
            mControllerProgress.Stop();
        }

        /// <summary>
        /// Callback passed to the copy, import and export helpers so they can switch the window
        /// between busy and ready.
        /// </summary>
        private void ReadyOrBusy(bool isBusy)
        {
            if (isBusy)
            {
                BroadcastBusy(true);
            }
            else
            {
                BroadcastReady();
            }
        }

        public void BroadcastMessage(string format, params object[] args)
        {
            MessageBox.Show(string.Format(format, args), Controller<Project, Change>.ProductName,
                            MessageBoxButton.OK, MessageBoxImage.Information);
        }

        /// <summary>
        /// While busy, the busy state is cleared so the dialog is usable, then restored afterwards.
        /// The restore always passes true for a long task, so the wait cursor returns even if the
        /// original busy call did not show it. Returns the chosen index, or null when the dialog is
        /// not confirmed.
        /// </summary>
        public int? AskMultipleChoice(string question, string[] options)
        {
            var previousBusyState = mBusy;

            if (previousBusyState)
            {
                BroadcastReady();
            }

            var dlg = new MultipleChoice(this, Controller<Project, Change>.ProductName, question, options);
            dlg.ShowDialog();
            int? results = null;
            if (dlg.DialogResult == true)
            {
                results = dlg.Choice;
            }

            if (previousBusyState)
            {
                BroadcastBusy(true);
            }

            return results;
        }

        /// <summary>
        /// Uses the same busy save-and-restore as AskMultipleChoice. OK returns true, and Cancel or
        /// closing the box returns false.
        /// </summary>
        public bool AskQuestion(string format, params object[] args)
        {
            var previousBusyState = mBusy;

            if (previousBusyState)
            {
                BroadcastReady();
            }

            var yesNo = MessageBox.Show(string.Format(format, args), Controller<Project, Change>.ProductName,
                MessageBoxButton.OKCancel, MessageBoxImage.Information);

            if (previousBusyState)
            {
                BroadcastBusy(true);
            }

            return (yesNo == MessageBoxResult.OK);
        }

        /// <summary>
        /// Either Ctrl key counts.
        /// </summary>
        public bool IsControlKeyDown =>
            Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl);

        /// <summary>
        /// Either Shift key counts. Also passed to the location manager at construction.
        /// </summary>
        public bool IsShiftKeyDown =>
            Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift);

        /// <summary>
        /// Layout: version marker, grids, model filter, result filter, graphic controller state,
        /// the same version marker again, then a 96-dpi image of the full model. ReadUI reads up to
        /// the second marker and checks it.
        /// </summary>
        public void WriteUI(BinaryWriter stream)
        {
            stream.Write(20170622);
            GridManager.Manager.Write(stream);
            ModelFilter.Filter.Write(stream);
            ResultFilter.Filter.Write(stream);
            // Uses the property, so writing with no project open would meet a null frame.
            TabbedWindowFrame.GraphicController.Write(stream);

            // The repeated marker is what DoubleCheckVersion compares against on read. It sits
            // before the image, so the image is outside the checked block.
            stream.Write(20170622);
            // The thumbnail is optional. A failure to render or write it is ignored and the rest
            // of the stream stands.
            try
            {
                var full = mTabbedWindowFrame.GetFullModelImage(96);
                FileImage.WriteImageUI(stream, full);
            }
            catch
            {
                // keep going, this is not super important
            }
        }

        /// <summary>
        /// Mirrors WriteUI: it reads the version, grids, filters and graphics state, checks the
        /// closing marker and redraws the grids. Any failure logs the error, resets the grids and
        /// refreshes both filters with a project change, so a bad layout never blocks opening the
        /// project.
        /// </summary>
        public void ReadUI(BinaryReader stream)
        {
            try
            {
                var version = IXRARIX.Core.Interfaces.ReadFile.CheckVersion(stream, "MainWindow", 20170622);

                GridManager.Manager.Read(stream);
                // Streams older than this version hold one more length-prefixed block after the
                // grids. Its byte count is read and the bytes are skipped before the filters are
                // read.
                if (version < 20160826)
                {
                    //// Handle prior UUI layout files
                    int eatBytes = stream.ReadInt32();
                    IXRARIX.Core.Interfaces.ReadFile.EatTheStream(stream, eatBytes);
                }

                ModelFilter.Filter.Read(stream);
                ResultFilter.Filter.Read(stream);
                TabbedWindowFrame.GraphicController.Read(stream);

                // Compares the marker written after the graphics state with the version read at
                // the start. A mismatch throws into the recovery path below.
                IXRARIX.Core.Interfaces.ReadFile.DoubleCheckVersion(stream, version);

                TabbedWindowFrame.GraphicController.RedrawGrids();
            }
            catch
            {
                Log.Error("Failed to read window layout from project file. (ignored)");

                GridManager.Manager.Reset();
                var change = new Change(ChangeType.Project);
                ModelFilter.Filter.OnChange(change);
                ResultFilter.Filter.OnChange(change);
            }
        }

        /// <summary>
        /// After any change in preferences, the saved plot settings files for 2D and 3D plots are
        /// cleared. The color update callback is handed to the dialog so colors apply as they
        /// change.
        /// </summary>
        public void ShowPreferencesUI(UserPreferences prefs, UserPreferences settings)
        {
            var dlg = new UserPreferencesDialog(Controller<Project, Change>.ProductName + " Preferences",
                                                prefs, settings, ProgramColors.UpdateProgramColors);
            dlg.ShowDialog();
            if (dlg.HasChanged)
            {
                IXRARIX.UI.Graphics.Plotting.PlotBase.ClearSettingsFiles();

                IXRARIX.UI.Graphics.Plotting.Plot3DBase.ClearSettingsFiles();
            }
        }

        /////////////////////////////////////////////////////////////////////
        private void OnPreferences(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.ModifyUserPreferences();
        }

        /// <summary>
        /// Returns the centre of the window in screen units. For example, Left 100 and Width 800
        /// give x = 500.
        /// </summary>
        public void GetPosition(out double x, out double y)
        {
            x = Left + Width / 2;
            y = Top + Height / 2;
        }

        /// <summary>
        /// Shared CanExecute for commands that need only an open project.
        /// </summary>
        private void IsProjectOpen(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen;
            e.Handled = true;
        }

        /// <summary>
        /// Preview is offered in every view except the report view.
        /// </summary>
        private void CanPreview(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && (GraphicsViewport.ActiveViewType != CSGraphicMode.ReportView);
            e.Handled = true;
        }

        /// <summary>
        /// Printing also needs at least one printer installed.
        /// </summary>
        private void CanPrint(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && IXRARIX.UI.Utilities.Printers.HavePrinters;
            e.Handled = true;
        }

        /// <summary>
        /// Undo and redo are offered only in the model and report views, as ViewCanUndoRedo
        /// decides, and only when the controller has a step.
        /// </summary>
        private void CanUndo(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && CS.Controller.CanUndo && ViewCanUndoRedo();
            e.Handled = true;
        }

        private void CanRedo(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && CS.Controller.CanRedo && ViewCanUndoRedo();
            e.Handled = true;
        }

        private bool ViewCanUndoRedo()
        {
            return GraphicsViewport.ActiveViewType == CSGraphicMode.Model ||
                   GraphicsViewport.ActiveViewType == CSGraphicMode.ReportView;
        }

        /// <summary>
        /// True when a project is open and a graphic window is the active view.
        /// </summary>
        private void IsActiveGraphicsView(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveGraphicWindow;
            e.Handled = true;
        }

        /// <summary>
        /// True when a project is open and the model view is active.
        /// </summary>
        private void IsActiveModelView(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveModelView;
            e.Handled = true;
        }

        /// <summary>
        /// Drawing needs a snap reference: at least one visible grid, or at least one column grid
        /// line in the project.
        /// </summary>
        private void CanDraw(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveModelView &&
                           (GridManager.Manager.Grids.Any(g => g.IsVisible) ||
                            CS.Controller.Project.ColumnLines.GridLines.Count > 0);
            e.Handled = true;
        }

        /// <summary>
        /// The test differs by view. The model view pastes copies of the selection, so it needs
        /// selected items and does not check the clipboard. The report view pastes images, so it
        /// needs an image on the clipboard. All other views stay disabled.
        /// </summary>
        private void CanPaste(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;

            if (CS.Controller.IsProjectOpen)
            {
                switch (GraphicsViewport.ActiveViewType)
                {
                    case CSGraphicMode.Model:
                        e.CanExecute = CS.Controller.Project.SelectedItems.Any();
                        break;
                    case CSGraphicMode.ReportView:
                        e.CanExecute = System.Windows.Clipboard.ContainsImage();
                        break;
                    default:
                        break;
                }
            }
            e.Handled = true;
        }

        /// <summary>
        /// Placing needs at least one area in the project.
        /// </summary>
        private void CanPlace(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveModelView &&
                           CS.Controller.Project.Areas.Any();
            e.Handled = true;
        }

        /// <summary>
        /// Analysis commands need a project the controller reports as analyzable, with the model
        /// view active.
        /// </summary>
        private void HaveModel(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && CS.Controller.Project.CanAnalyze &&
                           GraphicsViewport.ActiveViewType == CSGraphicMode.Model;
            e.Handled = true;
        }

        /// <summary>
        /// Like HaveModel, but any active graphic window is enough.
        /// </summary>
        private void HaveGraphicModel(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = CS.Controller.IsProjectOpen && CS.Controller.Project.CanAnalyze &&
                           GraphicsViewport.IsActiveGraphicWindow;
            e.Handled = true;
        }

        /// <summary>
        /// Enabled for any selection while a graphic window is active.
        /// </summary>
        private void HaveSelection(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;
            if (CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveGraphicWindow)
            {
                e.CanExecute = CS.Controller.Project.SelectedItems.Any();
            }
            e.Handled = true;
        }

        /// <summary>
        /// Like HaveSelection, but selected loads do not count. A selection made only of loads
        /// leaves the command disabled.
        /// </summary>
        private void HaveNonLoadSelection(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;
            if (CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveGraphicWindow)
            {
                e.CanExecute = CS.Controller.Project.SelectedItems.Any(it => !(it is Load));
            }
            e.Handled = true;
        }

        /// <summary>
        /// Enabled only when exactly two vertices are selected and their midpoint lies on the
        /// outside boundary of some area. For example, vertices at (0,0) and (4,2) give a midpoint
        /// of (2,1), which must be on a boundary edge.
        /// </summary>
        private void CanInsertVertex(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;
            if (CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveModelView)
            {
                if (CS.Controller.Project.Vertices.Count(v => v.IsSelected) == 2)
                {
                    var verts = CS.Controller.Project.Vertices.Where(v => v.IsSelected);
                    var mid = new Point3D((verts.ElementAt(0).X + verts.ElementAt(1).X) / 2, (verts.ElementAt(0).Y + verts.ElementAt(1).Y) / 2);
                    e.CanExecute = CS.Controller.Project.Areas.Any(a => { return a.OutsideBoundary.IsPointOnBoundary(mid); });
                }
            }
            e.Handled = true;
        }

        /// <summary>
        /// Repeats the two-vertex check before inserting, because the command can reach here
        /// through other routes. Unlike the CanExecute check, it looks for the Model view type
        /// directly.
        /// </summary>
        private void OnInsertVertex(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen && GraphicsViewport.ActiveViewType == CSGraphicMode.Model)
            {
                var verts = CS.Controller.Project.Vertices.Where(v => v.IsSelected);
                if (verts.Count() == 2)
                {
                    CS.Controller.InsertVertex(verts.ElementAt(0), verts.ElementAt(1));
                }
            }
        }

        /// <summary>
        /// Merging needs at least two selected areas.
        /// </summary>
        private void CanMergeSelectedAreas(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;
            if (CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveModelView)
            {
                e.CanExecute = CS.Controller.Project.Areas.Count(a => a.IsSelected) > 1;
            }
            e.Handled = true;
        }

        private void OnMergeSelectedAreas(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.MergeSelectedAreas();
        }

        /// <summary>
        /// Enabled when the model view is active and at least one load is selected.
        /// </summary>
        private void IsLoadSelected(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;
            if (CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveModelView)
            {
                e.CanExecute = CS.Controller.Project.SelectedLoads.Any();
            }
            e.Handled = true;
        }

        /// <summary>
        /// Handled is set before the checks, so with no project open the command stays disabled and
        /// is not routed further.
        /// </summary>
        private void CanAddLoad(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;
            e.Handled = true;

            if (CS.Controller.IsProjectOpen && GraphicsViewport.IsActiveModelView)
            {
                e.CanExecute = VisibleCaseAcceptsLoads;
            }
        }

        /// <summary>
        /// True only when a visible service case exists and reports IsEmpty. With no visible case,
        /// it is false.
        /// </summary>
        private bool VisibleCaseAcceptsLoads =>
            ModelFilter.Filter.VisibleServiceCase?.IsEmpty ?? false;

        /// <summary>
        /// True when the open project has at least one area.
        /// </summary>
        private void HaveABoundary(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = false;
            if (CS.Controller.IsProjectOpen)
            {
                if (CS.Controller.Project.Areas.Count() > 0)
                {
                    e.CanExecute = true;
                }
            }
            e.Handled = true;
        }

       

        public string WindowTitle
        {
            get
            {
                var title = new List<string>
                {
                    Controller<Project, Change>.ProductName + " " + Licensing.Product.Information.MajorVersion
                };

                if (CS.Controller.CurrentFileName != null)
                {
                    title.Add(CS.Controller.CurrentFileName);
                }
                else
                {
                    title.Add("Unsaved Project");
                }

                return string.Join(" - ", title);
            }
        }

        /// <summary>
        /// Only the maximized flag is passed. Size and position already sit in mWinLocation through
        /// the Window* properties.
        /// </summary>
        private void SaveWindowSettings()
        {
            mWinLocation.SaveLocation(WindowState == WindowState.Maximized);
        }

        /// <summary>
        /// Passes straight through to the location manager, so changes to these values are saved by
        /// SaveWindowSettings.
        /// </summary>
        public double WindowHeight
        {
            get { return mWinLocation.Height; }
            set { mWinLocation.Height = value; }
        }

        public double WindowWidth
        {
            get { return mWinLocation.Width; }
            set { mWinLocation.Width = value; }
        }

        public double WindowLeft
        {
            get { return mWinLocation.Left; }
            set { mWinLocation.Left = value; }
        }

        public double WindowTop
        {
            get { return mWinLocation.Top; }
            set { mWinLocation.Top = value; }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raised by BroadcastChangeMessage for each bound pane and text property.
        /// </summary>
        void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /////////////////////////////////////////////////////////////////////
        private void OnLoadCaseManager(object sender, ExecutedRoutedEventArgs e)
        {
            var loadDialog = new LoadCombinationDialog();
            loadDialog.ShowDialog();
        }

        /// <summary>
        /// Only user-defined cases may be edited. With no visible case, the command is disabled.
        /// </summary>
        private void CanEditLoadCase(object sender, CanExecuteRoutedEventArgs e)
        {
            //// Only allow user defined cases to be edited.
            var visibleCase = ModelFilter.Filter.VisibleServiceCase;

            e.CanExecute = CS.Controller.IsProjectOpen && (visibleCase?.IsUserDefined ?? false);
            e.Handled = true;
        }

        /// <summary>
        /// Opens the service case dialog for the visible case, with this window's Window as owner.
        /// </summary>
        private void OnEditLoadCase(object sender, ExecutedRoutedEventArgs e)
        {
            if (ModelFilter.Filter.VisibleServiceCase != null)
            {
                ServiceCase visibleCase = ModelFilter.Filter.VisibleServiceCase;
                if (visibleCase != null)
                {
                    var serviceCaseDialog = new ServiceCaseDialog(visibleCase, GetWindow(this));
                    serviceCaseDialog.ShowDialog();
                }
            }
        }

        /// <summary>
        /// A load is added only to a visible case that reports IsEmpty, the same test
        /// VisibleCaseAcceptsLoads uses.
        /// </summary>
        private void OnCreateLoad(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen)
            {
                if (ModelFilter.Filter.VisibleServiceCase.IsEmpty)
                {
                    CS.Controller.AddLoad(ModelFilter.Filter.VisibleServiceCase);
                }
            }
        }

        /////////////////////////////////////////////////////////////////////
        private void OnFAQ(object sender, ExecutedRoutedEventArgs e)
        {
            WebUtilities.OnFAQ(sender, e);
        }

        private void OnHelp(object sender, ExecutedRoutedEventArgs e)
        {
            // The "cs" argument is passed so the help and training pages are chosen for this
            // program.
            WebUtilities.OnHelp(sender, e, "cs");
        }

        private void OnViewTraining(object sender, ExecutedRoutedEventArgs e)
        {
            WebUtilities.OnViewTraining(sender, e, "cs");
        }

        private void OnTechnicalSupport(object sender, ExecutedRoutedEventArgs e)
        {
            WebUtilities.OnTechnicalSupport(sender, e);
        }

        /// <summary>
        /// Beta-test licenses skip the licensing information dialog.
        /// </summary>
        private void OnSoftwareLicense(object sender, ExecutedRoutedEventArgs e)
        {
            if (Licensing.LicenseType.BetaTest != Licensing.LicenseeInformation.License)
            {
                LicensingServices.ShowLicensingInformation();
            }
            e.Handled = true;
        }

        private void OnAbout(object sender, ExecutedRoutedEventArgs e)
        {
            var dlg = new IXRARIX.UI.Dialogs.AboutDialog();
            dlg.ShowDialog();
            e.Handled = true;
        }

        /////////////////////////////////////////////////////////////////////
        private void OnOpenCustomData(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.OpenCustomDataFolder();
            e.Handled = true;
        }

        /// <summary>
        /// Column lines returned by the custom dialog are added in one step. The view zooms to the
        /// column line visual only when the controller reports that it added them.
        /// </summary>
        private void OnOpenCustomColumnLines(object sender, ExecutedRoutedEventArgs e)
        {
            var lines = CustomColumnLines.GetLines(CS.Controller.Project.ColumnLines);

            if (lines.Any())
            {
                if (CS.Controller.AddColumnLines(lines))
                {
                    mTabbedWindowFrame.GraphicController.ZoomToVisual((CSBaseVisual3D)CS.Controller.Project.ColumnLines.Visual);
                }
            }

            e.Handled = true;
        }

        /// <summary>
        /// The draw command handlers only set the model filter's draw mode. The graphics then act
        /// on the new mode.
        /// </summary>
        private void OnPlaceReinforcement(object sender, ExecutedRoutedEventArgs e)
        {
            ModelFilter.Filter.DrawMode = DrawMode.PLACE_REINFORCEMENT;
            e.Handled = true;
        }

        private void OnCreateReinforcementGroup(object sender, ExecutedRoutedEventArgs e)
        {
            var copyResult = ReinforcementGroupDialog.Display();
            if (copyResult != null)
            {
                CS.Controller.AddReinforcement(copyResult.BarLocations, copyResult.Section);
            }

            e.Handled = true;
        }

        private void OnDrawAreas(object sender, ExecutedRoutedEventArgs e)
        {
            ModelFilter.Filter.DrawMode = DrawMode.DRAW_AREAS;
            e.Handled = true;
        }

        private void OnDrawRectangularBoundary(object sender, ExecutedRoutedEventArgs e)
        {
            ModelFilter.Filter.DrawMode = DrawMode.DRAW_RECTANGLE_BOUNDARY;
            e.Handled = true;
        }

        private void OnDrawCircularBoundary(object sender, ExecutedRoutedEventArgs e)
        {
            ModelFilter.Filter.DrawMode = DrawMode.DRAW_CIRCLE_BOUNDARY;
            e.Handled = true;
        }

        private void OnDrawPolygonBoundary(object sender, ExecutedRoutedEventArgs e)
        {
            ModelFilter.Filter.DrawMode = DrawMode.DRAW_POLYGON_BOUNDARY;
            e.Handled = true;
        }

        /// <summary>
        /// Also sends Escape to the frame, when one exists, to cancel any drawing already in
        /// progress.
        /// </summary>
        private void OnDrawNothing(object sender, ExecutedRoutedEventArgs e)
        {
            ModelFilter.Filter.DrawMode = DrawMode.DRAW_NOTHING;

            if (TabbedWindowFrame != null)
            {
                TabbedWindowFrame.Escape();
            }
            e.Handled = true;
        }

        private void OnQuickRectangle(object sender, ExecutedRoutedEventArgs e)
        {
            QuickAdd(CSModelType.Rectangle, e);
        }

        private void OnQuickTee(object sender, ExecutedRoutedEventArgs e)
        {
            QuickAdd(CSModelType.Tee, e);
        }

        private void OnQuickSpandrel(object sender, ExecutedRoutedEventArgs e)
        {
            QuickAdd(CSModelType.Spandrel, e);
        }

        private void OnQuickCircle(object sender, ExecutedRoutedEventArgs e)
        {
            QuickAdd(CSModelType.Circle, e);
        }

        private void OnQuickWall(object sender, ExecutedRoutedEventArgs e)
        {
            QuickAdd(CSModelType.Wall, e);
        }

        private void OnQuickEncasedRectangle(object sender, ExecutedRoutedEventArgs e)
        {
            QuickAdd(CSModelType.EncasedRectangle, e);
        }

        private void OnQuickEncasedCircle(object sender, ExecutedRoutedEventArgs e)
        {
            QuickAdd(CSModelType.EncasedCircle, e);
        }

        /// <summary>
        /// Quick shapes always start a new project. If the controller does not create one, nothing
        /// happens and the event is left unhandled. The grid is fitted only when the shape is
        /// actually added. The event argument may be null so code can call this directly.
        /// </summary>
        private void QuickAdd(CSModelType type, RoutedEventArgs e)
        {
            if (CS.Controller.NewProject())
            {
                var addResult = QuickShapeDialog.Show(type, this);
                if (addResult != null)
                {
                    if (CS.Controller.QuickAdd(addResult))
                    {
                        SetupGrid();
                    }
                }

                if (e != null)
                {
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Fits the first visible grid to the model, provided that grid is rectangular. Spacing is
        /// set to 2 and both axes get the same division count, enough to cover 1.25 times the
        /// larger model side and never fewer than 5. For example, a 20 by 8 model gives dim 25,
        /// then Ceiling(12.5) = 13 divisions, so the grid spans 26.
        /// </summary>
        public void SetupGrid()
        {
            if (!CS.Controller.IsProjectOpen) return;

            // If the first visible grid is some other kind, the cast gives null and the method
            // returns without changes.
            var grid = GridManager.Manager.Grids.FirstOrDefault(g => g.IsVisible) as RectangularGrid;
            if (grid == null) return;

            var gridBuilder = new RectangularGridBuilder(grid)
            {
                SpacingX = 2,
                SpacingY = 2
            };

            var modelSize = IXRARIX.ConcreteSection.Management.CS.Controller.Project.Model.Size;
            var dim = Math.Max(modelSize.X, modelSize.Y) * 1.25;

            // Dividing by 2 matches the spacing set above. A small model, such as 3 by 2, gives
            // Ceiling(1.875) = 2, which the floor raises to 5.
            gridBuilder.DivisionsX = gridBuilder.DivisionsY = Math.Max((int)Math.Ceiling(dim / 2), 5);
            GridManager.Manager.Modify(grid, gridBuilder.ToImmutable());

            // Zooms to the whole model first and then redraws the grids, so they show at the new
            // extent.
            TabbedWindowFrame.ZoomWindowToAll();
            mTabbedWindowFrame.GraphicController.RedrawGrids();
        }

        /// <summary>
        /// Opens the move dialog and, only when it returns true, moves the model by the entered X
        /// and Y distances using the chosen move type.
        /// </summary>
        private void OnMove(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen)
            {
                var dlg = new MoveObjectsDialog(this);
                var ok = dlg.ShowDialog();
                if (ok != null && ok.Value)
                {
                    CS.Controller.MoveModel(dlg.Data.DistanceX, dlg.Data.DistanceY, dlg.Data.MoveType);
                }
            }
        }

        /// <summary>
        /// Applies the rotation only when the dialog returns true. It passes the chosen point, the
        /// angle, and whether to rotate only the selection.
        /// </summary>
        private void OnRotate(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen)
            {
                var dlg = new RotateDialog(this);
                var ok = dlg.ShowDialog();
                if (ok != null && ok.Value)
                {
                    CS.Controller.RotateModel(dlg.AboutPoint, dlg.Angle, dlg.OnlySelected);
                }
            }
        }

        /// <summary>
        /// Column lines can be added only in the model view. The direct field read assumes the
        /// frame exists, which an open project ensures.
        /// </summary>
        private void OnAddVerticalColumnLine(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen && GraphicsViewport.ActiveViewType == CSGraphicMode.Model)
            {
                mTabbedWindowFrame.AddVerticalColumnLine();
            }
        }

        private void OnAddHorizontalColumnLine(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen && GraphicsViewport.ActiveViewType == CSGraphicMode.Model)
            {
                mTabbedWindowFrame.AddHorizontalColumnLine();
            }
        }

        /// <summary>
        /// The copies control receives ReadyOrBusy and the visible service case, so the controller
        /// can switch the window between busy and ready while it generates copies.
        /// </summary>
        private void OnGenerateCopies(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen)
            {
                var copyUI = new WPFGenerateCopiesControl(this, ReadyOrBusy, ModelFilter.Filter.VisibleServiceCase);
                CS.Controller.GenerateCopiesFromSelected(copyUI);
            }
        }

        /// <summary>
        /// Copies the selected data and then also puts the view on the clipboard: an image for
        /// graphic views, or tab-separated text for the report view.
        /// </summary>
        private void OnCopy(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen)
            {
                CS.Controller.CopySelectedToClipBoard();
                if (GraphicsViewport.ActiveViewType != CSGraphicMode.ReportView)
                {
                    mTabbedWindowFrame.CopyImageToClipboard();
                }
                else
                {
                    mTabbedWindowFrame.CopyTextToClipboard('\t');
                }
            }
        }

        /// <summary>
        /// In the model view the clipboard content becomes copies made through the same copies
        /// control. In the report view a clipboard image is pasted into the report. Other views
        /// ignore paste.
        /// </summary>
        private void OnPaste(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen)
            {
                switch (GraphicsViewport.ActiveViewType)
                {
                    case CSGraphicMode.Model:
                        {
                            var copyUI = new WPFGenerateCopiesControl(this, ReadyOrBusy, ModelFilter.Filter.VisibleServiceCase);
                            CS.Controller.GenerateCopiesFromClipBoard(copyUI);
                            break;
                        }
                    case CSGraphicMode.ReportView:
                        {
                            if (System.Windows.Clipboard.ContainsImage())
                            {
                                mTabbedWindowFrame.ReportPasteClipboard();
                            }
                            break;
                        }
                    default:
                        break;
                }
            }
        }

        private void OnCopySelectedLoadsToOtherCases(object sender, ExecutedRoutedEventArgs e)
        {
            if (CS.Controller.IsProjectOpen)
            {
                var copyUI = new WPFGenerateCopiesControl(this, ReadyOrBusy, ModelFilter.Filter.VisibleServiceCase);
                CS.Controller.CopySelectedLoadsToOtherCases(copyUI);
            }
        }

        /// <summary>
        /// After the units dialog closes, a units change is sent whether or not anything was
        /// altered, so every view formats values again.
        /// </summary>
        private void OnChangeUnits(object sender, ExecutedRoutedEventArgs e)
        {
            UnitsDialog.ShowUnitsDialog();
            e.Handled = true;
            SendUnitsChange();
        }

        /// <summary>
        /// Adds one decimal place to displayed values, then sends a units change so views redraw
        /// with it.
        /// </summary>
        private void OnIncreasePrecision(object sender, ExecutedRoutedEventArgs e)
        {
            UIUtilities.IncrementDecimals();
            e.Handled = true;
            SendUnitsChange();
        }

        /// <summary>
        /// Also handed to the ribbon as its change delegate in the ProjectManager getter.
        /// </summary>
        private void SendUnitsChange() =>
            CS.Controller.UnitsChange();

        private void OnUndo(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.Undo();
            e.Handled = true;
        }

        private void OnRedo(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.Redo();
            e.Handled = true;
        }

        private void OnDelete(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.DeleteSelected();
            e.Handled = true;
        }

        private void OnZoomToFit(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.ZoomWindowToAll();
            e.Handled = true;
        }

        /// <summary>
        /// Zoom in passes the reciprocal of the zoom factor preference, and zoom out passes the
        /// factor itself. A factor of 1.25 gives 0.8 for zoom in.
        /// </summary>
        private void OnZoomIn(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.ZoomWindow(1 / IXRARIX.ConcreteSection.Data.Preferences.GraphicZoomFactor.DoubleValue);
            e.Handled = true;
        }

        private void OnZoomOut(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.ZoomWindow(IXRARIX.ConcreteSection.Data.Preferences.GraphicZoomFactor.DoubleValue);
            e.Handled = true;
        }

        public void ZoomToObject(BaseData dataItem)
        {
            TabbedWindowFrame.ZoomToObject(dataItem);
        }

        /// <summary>
        /// Decides whether deleting the item counts as visible. A sticky note follows its own view
        /// rule. Anything else must be in the model view and visible in the graphics or in the find
        /// tool. Any exception counts as not visible.
        /// </summary>
        public bool IsVisibleForDelete(BaseData dataItem)
        {
            try
            {
                if (dataItem is StickeyNote note)
                {
                    return IsNoteVisible(note);
                }

                return GraphicsViewport.ActiveViewType == CSGraphicMode.Model &&
                       (IsVisibleInGraphics(dataItem) || IsVisibleInFindTool(dataItem));

            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// An all-views note is always visible. A model or result note is visible only in its
        /// matching view. Any other value returns false.
        /// </summary>
        private bool IsNoteVisible(StickeyNote note)
        {
            switch (note.ViewType)
            {
                case StickeyNote.NoteView.AllViewsNote:
                    return true;

                case StickeyNote.NoteView.ModelViewNote:
                    return GraphicsViewport.ActiveViewType == CSGraphicMode.Model;

                case StickeyNote.NoteView.ResultViewNote:
                    return GraphicsViewport.ActiveViewType == CSGraphicMode.Results;

                default:
                    break;
            }
            return false;
        }

        /// <summary>
        /// Unlike IsVisibleForDelete, this ignores the active view and the note rules.
        /// </summary>
        public bool IsObjectVisible(BaseData dataItem)
        {
            return IsVisibleInGraphics(dataItem) || IsVisibleInFindTool(dataItem);
        }

        private bool IsVisibleInFindTool(BaseData dataItem)
        {
            return mFindTool != null && mFindTool.IsObjectVisible(dataItem);
        }

        private bool IsVisibleInGraphics(BaseData dataItem)
        {
            return dataItem != null && dataItem.IsGraphicsVisible;
        }

        /// <summary>
        /// Pans by the pan percentage preference. Negative values pan left or up, and positive
        /// values pan right or down.
        /// </summary>
        private void OnPanLeft(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.Pan(-IXRARIX.ConcreteSection.Data.Preferences.GraphicPanPercentage.DoubleValue, 0);
        }

        private void OnPanRight(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.Pan(IXRARIX.ConcreteSection.Data.Preferences.GraphicPanPercentage.DoubleValue, 0);
        }

        private void OnPanUp(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.Pan(0, -IXRARIX.ConcreteSection.Data.Preferences.GraphicPanPercentage.DoubleValue);
        }

        private void OnPanDown(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.Pan(0, IXRARIX.ConcreteSection.Data.Preferences.GraphicPanPercentage.DoubleValue);
        }

        /// <summary>
        /// The expression reduces to the rotation angle preference divided by 2π. Holding Shift or
        /// the Down arrow reverses the direction, so one command serves both keys.
        /// </summary>
        private void OnRotateAboutHoriz(object sender, ExecutedRoutedEventArgs e)
        {
            var angle = 360 / (Math.PI * 2) * IXRARIX.ConcreteSection.Data.Preferences.GraphicRotationAngle.DoubleValue / 360;

            if (IsShiftKeyDown || Keyboard.IsKeyDown(Key.Down))
            {
                TabbedWindowFrame.Rotate(0, -angle);
            }
            else
            {
                TabbedWindowFrame.Rotate(0, angle);
            }
        }

        /// <summary>
        /// Same angle as OnRotateAboutHoriz. Shift or the Left arrow gives the negative direction.
        /// </summary>
        private void OnRotateAboutVert(object sender, ExecutedRoutedEventArgs e)
        {
            var angle = 360 / (Math.PI * 2) * IXRARIX.ConcreteSection.Data.Preferences.GraphicRotationAngle.DoubleValue / 360;

            if (IsShiftKeyDown || Keyboard.IsKeyDown(Key.Left))
            {
                TabbedWindowFrame.Rotate(-angle, 0);
            }
            else
            {
                TabbedWindowFrame.Rotate(angle, 0);
            }
        }

        private void OnToggleProjectManager(object sender, ExecutedRoutedEventArgs e)
        {
            Toggle(ProgramManagerTool);
        }

        /// <summary>
        /// The find tool can be toggled only in the Model and Results views, the same views
        /// ToggleFindToolState keeps it for.
        /// </summary>
        private void OnToggleFindTool(object sender, ExecutedRoutedEventArgs e)
        {
            if (!NoFindToolMode(GraphicsViewport.ActiveViewType))
            {
                Toggle(mFindToolParent);
            }
        }

        /// <summary>
        /// True for every view except Model and Results.
        /// </summary>
        private static bool NoFindToolMode(CSGraphicMode mode) =>
            mode != CSGraphicMode.Model && mode != CSGraphicMode.Results;

        /// <summary>
        /// A floating window is left alone. A docked window is auto-hidden, and one in any other
        /// state is docked. Nothing happens with no project open or a null window.
        /// </summary>
        private static void Toggle(ToolWindow window)
        {
            if (CS.Controller.IsProjectOpen)
            {
                if (window != null)
                {
                    if (window.DockSite.FloatingDockHosts.Contains(window.DockHost))
                    { 
                        return; 
                    }
                    if (window.State == DockingWindowState.Docked)
                    {
                        window.AutoHide();
                    }
                    else
                    {
                        window.Dock();
                    }
                }
            }
        }

        private void OnZoomArea(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.StartZoomBox();
        }

        private void OnInvertSelection(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.InvertSelection();
        }

        /// <summary>
        /// The note is placed where the view's context menu was last opened, as the menu's new note is.
        /// </summary>
        private void OnAddStickyNote(object sender, ExecutedRoutedEventArgs e)
        {
            mTabbedWindowFrame.GraphicController.PopupNewAbsolute2DStickey(sender, e);
        }

        /// <summary>
        /// The command parameter carries the location text. A non-string parameter becomes null,
        /// and that null is passed on.
        /// </summary>
        private void OnMouseLocationChanged(object sender, ExecutedRoutedEventArgs e)
        {
            if (mStatusBar != null && e != null)
            {
                var s = e.Parameter as string;
                mStatusBar.SetMouseLocation(s);
            }
        }

        /// <summary>
        /// Walks up the visual tree, one parent per call, until it reaches a Window. Returns null
        /// once the tree ends with none found.
        /// </summary>
        static public Window GetParentWindow(DependencyObject child)
        {
            DependencyObject parentObject = VisualTreeHelper.GetParent(child);

            if (parentObject == null) return null;

            var parent = parentObject as Window;
            if (parent != null)
            {
                return parent;
            }

            return GetParentWindow(parentObject);

        }

        private void OnEmptyReport(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.CreateReport(null);
        }

        private void OnReportFullProject(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.CreateFullProjectReport();
        }

        /// <summary>
        /// Builds a report from the selection using the visible case of the active view. In any
        /// view other than Model or Results, or when the report is not created, the frame's
        /// selected tab index is updated instead.
        /// </summary>
        private void OnReportSelectedItems(object sender, ExecutedRoutedEventArgs e)
        {
            var okay = false;
            switch (GraphicsViewport.ActiveViewType)
            {
                case CSGraphicMode.Model:
                    okay = CS.Controller.CreateSelectedModelReport(ModelFilter.Filter.VisibleServiceCase);
                    break;
                case CSGraphicMode.Results:
                    {
                        var resultCase = ResultFilter.Filter.VisibleResultCase;
                        okay = CS.Controller.CreateSelectedResultReport(resultCase);
                        break;
                    }
                default:
                    break;
            }

            if (!okay)
            {
                TabbedWindowFrame.UpdateSelectedIndex();
            }

        }

        /////////////////////////////////////////////////////////////////////
        protected override void OnKeyUp(KeyEventArgs e)
        {
            // Escape goes to the frame to cancel the current action. The key still passes to the
            // base handler.
            if (e.Key == Key.Escape)
            {
                TabbedWindowFrame?.Escape();
                e.Handled = true;
            }
            base.OnKeyUp(e);
        }

        /// <summary>
        /// With the start-up screen preference on, "new" closes the current project, asking to save
        /// first. That leaves no project open, which CheckVis shows as the start-up control.
        /// Otherwise a blank project is created at once.
        /// </summary>
        private void OnNewProject(object sender, ExecutedRoutedEventArgs e)
        {
            if (IXRARIX.ConcreteSection.Data.Preferences.ShowStartupScreen.BoolValue)
            {
                CS.Controller.CloseProject(ProjectFile.CloseOption.AskToSave);
            }
            else
            {
                CS.Controller.NewProject();
            }
        }

        /// <summary>
        /// Visuals are cleared before opening so no old-project visuals remain. Afterwards the UI
        /// resets to the first ribbon tab with no draw mode and zooms to the model. The
        /// null-conditionals cover an open that leaves no project, where the frame property returns
        /// null.
        /// </summary>
        private void HandleProjectOpen(string fileName = null, bool isExample = false)
        {
            BaseVisual3D.ClearAllVisuals();

            IXRARIX.ConcreteSection.Management.CS.Controller.OpenProject(fileName, isExample, true, true);

            TabbedWindowFrame?.ResetUI();
            mRibbon.RibbonIndex = 0;
            ModelFilter.Filter.DrawMode = DrawMode.DRAW_NOTHING;

            TabbedWindowFrame?.ZoomWindowToAll();
        }

        /// <summary>
        /// The recent file path comes as the command parameter. An empty or non-string value is
        /// ignored.
        /// </summary>
        private void OnOpenRecent(object sender, ExecutedRoutedEventArgs e)
        {
            var fileName = e.Parameter as string;
            if (!string.IsNullOrEmpty(fileName))
            {
                HandleProjectOpen(fileName);
            }
        }

        private void OnOpenProject(object sender, ExecutedRoutedEventArgs e)
        {
            HandleProjectOpen();
        }

        private void OnOpenExample(object sender, ExecutedRoutedEventArgs e)
        {
            HandleProjectOpen(isExample: true);
        }

        private void OnSaveProject(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.SaveProject();
        }

        private void OnSaveProjectAs(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.SaveProjectAs(null);
        }

        private void OnCloseProject(object sender, ExecutedRoutedEventArgs e)
        {
            CS.Controller.CloseProject(ProjectFile.CloseOption.AskToSave);
        }

        private void OnPrintPreview(object sender, ExecutedRoutedEventArgs e)
        {
            TabbedWindowFrame.PrintPreviewCurrentView();
        }

        /// <summary>
        /// The window closes only when the controller agrees to exit, and its location is saved
        /// first.
        /// </summary>
        private void OnExitApplication(object sender, ExecutedRoutedEventArgs e)
        {
            if (IXRARIX.ConcreteSection.Management.CS.Controller.Exit())
            {
                SaveWindowSettings();
                Close();
            }
        }

        /// <summary>
        /// Closing by any route asks the controller. If it refuses, the close is cancelled. If it
        /// agrees, the location is saved, the application is shut down, and the docking layout is
        /// written.
        /// </summary>
        private void OnClosing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (!CS.Controller.Exit())
            {
                e.Cancel = true;
            }
            else
            {
                SaveWindowSettings();
                System.Windows.Application.Current.Shutdown(0);

                WriteDocking();
            }
        }

        /// <summary>
        /// Lets the user pick a DXF or DWG file and imports it with a progress helper that switches
        /// busy state. On success the view zooms to fit.
        /// </summary>
        private void OnImportDXF(object sender, ExecutedRoutedEventArgs e)
        {
            var filter = "CAD Files|*.dxf;*.dwg";
            var filePath = RequestFilePath(filter);

            if (filePath != null)
            {
                var progress = new ImportDXF(this, ReadyOrBusy);

                if (CS.Controller.ImportDxf(filePath, progress))
                {
                    OnZoomToFit(sender, e);
                }
            }
        }

        /// <summary>
        /// Returns the chosen path only when the file exists. A confirmed choice with no file
        /// reports a failure and returns null, and a cancelled dialog returns null with no message.
        /// </summary>
        private string RequestFilePath(string filter)
        {
            var dialog = new OpenFileDialog { Filter = filter };

            string filePath = null;

            var dialogResult = dialog.ShowDialog();
            if (dialogResult == true)
            {
                filePath = dialog.FileName;

                if ((filePath != null) && File.Exists(filePath))
                {
                    return filePath;
                }

                string message = string.IsNullOrWhiteSpace(filePath) ?
                                 "Unable to open the requested file." :
                                 "Unable to open the file at: " + filePath;
                BroadcastFailure(message);
            }

            return null;
        }

        /// <summary>
        /// After new printer settings are accepted, a units change is sent so the views update.
        /// </summary>
        private void OnPageSetup(object sender, ExecutedRoutedEventArgs e)
        {
            if (IXRARIX.UI.Utilities.Printers.ShowPageSetupDialog() == System.Windows.Forms.DialogResult.OK)
            {
                IXRARIX.UI.Utilities.Printers.UpdatePrinterSettings();
                SendUnitsChange();
            }
        }

        private void OnPrint(object sender, ExecutedRoutedEventArgs e)
        {
            if (TabbedWindowFrame != null)
            {
                TabbedWindowFrame.PrintCurrentView();
            }
        }

        /// <summary>
        /// Offers DXF and DWG as save types and exports only when a path was chosen.
        /// </summary>
        private void OnExportDXF(object sender, ExecutedRoutedEventArgs e)
        {
            if (FileDialogs.GetFilePathAndName("DXF/DWG", new[] { "DXF File", "DWG File" }, new[] { ".dxf", ".dwg" }, out var path))
            {
                var progress = new ExportDXF(this, ReadyOrBusy);
                CS.Controller.ExportDxf(path, progress);
            }
        }

        private void UpdateDebugWindow()
        {
        }

        /// <summary>
        /// Path of the saved docking layout. ReadDocking resolves it, and an empty value means not
        /// resolved.
        /// </summary>
        string mDockManagerLayoutFile;

        /// <summary>
        /// Written as a digit suffix after the serialized layout. ReadDocking discards any file
        /// whose suffix differs.
        /// </summary>
        const long myGridVer = 20151103;

        /// <summary>
        /// Restores the tool-window layout from the customer data file. Holding Shift while loading
        /// deletes a saved file so the default layout is used. The last myGridVer-length characters
        /// must parse to myGridVer, or the file is deleted. The rest is loaded for tool windows
        /// only. Any failure deletes the file.
        /// </summary>
        private void ReadDocking()
        {
            if (mDockManagerLayoutFile == "")
            {
                mDockManagerLayoutFile = DataFolders.GetCustomerFilePath("CS.DockingLayout.xml");
            }

            if (File.Exists(mDockManagerLayoutFile))
            {
                if (Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift))
                {
                    File.Delete(mDockManagerLayoutFile);
                    return;
                }
            }
            try
            {
                StreamReader reader = new StreamReader(mDockManagerLayoutFile);
                string layout = reader.ReadToEnd();
                reader.Close();

                // The constant has 8 digits, so the final 8 characters are read as the version and
                // the remaining text is the layout.
                int verLength = myGridVer.ToString().Length;
                if (!int.TryParse(layout.Substring(layout.Length - verLength), out int ver) || ver != myGridVer)
                {
                    File.Delete(mDockManagerLayoutFile);
                    return;
                }
                layout = layout.Substring(0, layout.Length - verLength);
                if (layout != null && layout.Length > 0)
                {
                    var serializer = new DockSiteLayoutSerializer
                    {
                        SerializationBehavior = DockSiteSerializationBehavior.ToolWindowsOnly
                    };

                    serializer.LoadFromString(layout, mDockingSite);
                    // Queued at Send priority so the first document is activated right after the
                    // loaded layout settles.
                    Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Send, new System.Windows.Threading.DispatcherOperationCallback(a =>
                    {
                        if (mDockingSite.Documents.Count > 0)
                            mDockingSite.Documents[0].Activate();
                        return null;
                    }), null);
                }
            }
            catch (Exception)
            {
                if (File.Exists(mDockManagerLayoutFile))
                {
                    File.Delete(mDockManagerLayoutFile);
                }
                return;
            }
        }

        /// <summary>
        /// Before saving, a find tool hidden for a report view is docked again, unless it was
        /// auto-hidden before. The saved layout then keeps the user's own choice. The version
        /// suffix is appended, and any error leaves the old file in place.
        /// </summary>
        private void WriteDocking()
        {
            try
            {
                if (mFindToolIsHiddenForReport && mFindToolLastState != DockingWindowState.AutoHide)
                {
                    mFindToolParent.Dock();
                }

                if (mDockManagerLayoutFile.Length > 0)
                {
                    var serializer = new DockSiteLayoutSerializer
                    {
                        SerializationBehavior = DockSiteSerializationBehavior.ToolWindowsOnly
                    };

                    string layout = serializer.SaveToString(mDockingSite);


                    layout += myGridVer.ToString();

                    StreamWriter stream = new StreamWriter(mDockManagerLayoutFile, false);
                    stream.Write(layout);
                    stream.Close();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Restores the docking layout once the window's elements exist.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            ReadDocking();
        }

        /// <summary>
        /// An auto-hidden find tool gets changes with visible set to false. When its popup opens,
        /// it is refreshed with a project change and visible set to true, so it shows current data.
        /// </summary>
        private void mDockingSite_WindowAutoHidePopupOpened(object sender, DockingWindowEventArgs e)
        {
            if (e.Window == mFindToolParent)
            {
                //// Enable updating of FindTool data@onClick
                FindTool?.OnChange(new Change(ChangeType.Project), true);
            }
        }

        // ReSharper disable once UnusedMember.Local
        private void FileDragEnter(object sender, DragEventArgs e)
        {
            // Rejects drags that carry no file list or that start from the same element. Otherwise
            // the cursor shows that a drop will start work.
            if (!e.Data.GetDataPresent(DataFormats.FileDrop) || sender == e.Source)
            {
                e.Effects = DragDropEffects.None;
            }
            else
            {
                Cursor = System.Windows.Input.Cursors.AppStarting;
            }
        }

        // ReSharper disable once UnusedMember.Local
        private void FileDrop(object sender, DragEventArgs e)
        {
            // Opens a drop only when it is exactly one existing file. Several files, or a missing
            // path, are ignored.
            Cursor = System.Windows.Input.Cursors.Arrow;
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {
                var items = (string[])e.Data.GetData(DataFormats.FileDrop);
                if (items.Length == 1)
                {
                    if (System.IO.File.Exists(items[0]))
                    {
                        HandleProjectOpen(items[0]);
                    }
                }
            }
        }

        /// <summary>
        /// The preview pane is made visible only for a real preview. When only printing, the bitmap
        /// is still handed to the pane without showing it.
        /// </summary>
        public void SwitchToPrintPreview(RenderTargetBitmap bmp, bool justPrint)
        {
            if (!justPrint)
            {
                mPreviewWindow.Visibility = System.Windows.Visibility.Visible;
            }
            mPreviewWindow.ShowPreview(bmp, justPrint);
        }

        /////////////////////////////////////////////////////////////////////
        private void LoadCursors()
        {
            // Each cursor is read from an embedded resource byte array through a memory stream.
            mSlabCursor = new System.Windows.Input.Cursor(new MemoryStream(ConcreteSection.Properties.Resources.Slab));
            mRectangleCursor = new System.Windows.Input.Cursor(new MemoryStream(ConcreteSection.Properties.Resources.Rectangle));
            mReinforcementCursor = new System.Windows.Input.Cursor(new MemoryStream(ConcreteSection.Properties.Resources.Column));
            mCircleCursor = new System.Windows.Input.Cursor(new MemoryStream(ConcreteSection.Properties.Resources.Circle));
            mPolygonCursor = new System.Windows.Input.Cursor(new MemoryStream(ConcreteSection.Properties.Resources.Polygon));
        }

        /// <summary>
        /// Each cursor falls back to the system hand cursor until LoadCursors has run.
        /// </summary>
        static public System.Windows.Input.Cursor SlabCursor => mSlabCursor ?? System.Windows.Input.Cursors.Hand;
        static public System.Windows.Input.Cursor RectangleCursor => mRectangleCursor ?? System.Windows.Input.Cursors.Hand;
        static public System.Windows.Input.Cursor ReinforcementCursor => mReinforcementCursor ?? System.Windows.Input.Cursors.Hand;
        static public System.Windows.Input.Cursor CircleCursor => mCircleCursor ?? System.Windows.Input.Cursors.Hand;
        static public System.Windows.Input.Cursor PolygonCursor => mPolygonCursor ?? System.Windows.Input.Cursors.Hand;

        /// <summary>
        /// Opens the shape database picker, limited to shapes whose primary material is Steel or
        /// that have none.
        /// </summary>
        static public DB_Base ShowReinforcementDB(DB_Base initial)
        {
            return ShapeDialog.Show(initial, d => d.PrimaryMaterial == typeof(Steel) || d.PrimaryMaterial == null);
        }
    }
}
