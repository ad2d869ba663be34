/*
 * Defines the application's commands as static FullCommand fields, each built once by the static
 * constructor with a label, routed name, tooltip, icon paths and keyboard gestures. The
 * constructor first fills two hot-key tables through SetupHotKeys, then calls CreateCommand for
 * each command. CreateCommand looks up the command name in those tables to attach gestures and to
 * append the primary shortcut to the display text. Icon paths come from the command name or an
 * override image name, so the routed names, the table keys and the image file names must all
 * agree.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Windows.Input;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Utilities;

namespace IXRARIX.ConcreteSection
{
    /// <summary>
    /// Every command built by CreateCommand gets UICommands as its owner type.
    /// </summary>
    public static class UICommands
    {
        // menu File
        public static readonly FullCommand ExitApplication;
        public static readonly FullCommand ExportDXF;
        public static readonly FullCommand ImportDXF;
        public static readonly FullCommand NewProject;
        public static readonly FullCommand OpenExample;
        public static readonly FullCommand OpenProject;
        public static readonly FullCommand OpenRecentFile;
        public static readonly FullCommand PageSetup;
        public static readonly FullCommand Print;
        public static readonly FullCommand PrintPreview;
        public static readonly FullCommand SaveProject;
        public static readonly FullCommand SaveProjectAs;
        // menu Edit
        public static readonly FullCommand Copy;
        public static readonly FullCommand Delete;
        public static readonly FullCommand Paste;
        public static readonly FullCommand Preferences;
        public static readonly FullCommand Redo;
        public static readonly FullCommand Undo;
        // ribbon View
        public static readonly FullCommand InvertSelection;
        public static readonly FullCommand PanDown;
        public static readonly FullCommand PanLeft;
        public static readonly FullCommand PanRight;
        public static readonly FullCommand PanUp;
        public static readonly FullCommand RotateAboutHorizontal;
        public static readonly FullCommand RotateAboutVertical;
        public static readonly FullCommand ZoomArea;
        public static readonly FullCommand ZoomIn;
        public static readonly FullCommand ZoomOut; 
        public static readonly FullCommand ZoomToFit;
        public static readonly FullCommand ToggleFindTool;
        public static readonly FullCommand ToggleProjectManager;
        // ribbon Draw
        public static readonly FullCommand DrawAreas;
        public static readonly FullCommand PlaceReinforcement;
        public static readonly FullCommand CreateReinforcementGroup;
        public static readonly FullCommand PlaceLoadPoints;
        public static readonly FullCommand DrawBeams;
        public static readonly FullCommand DrawNothing;
        public static readonly FullCommand DrawLineSupports;
        public static readonly FullCommand DrawRectangularBoundary;
        public static readonly FullCommand DrawCircularBoundary;
        public static readonly FullCommand DrawPolygonBoundary;
        public static readonly FullCommand DrawRectangularLoad;
        public static readonly FullCommand DrawCircularLoad;
        public static readonly FullCommand DrawTubularLoad;
        public static readonly FullCommand DrawRingLoad;
        public static readonly FullCommand QuickRectangle;
        public static readonly FullCommand QuickTee;
        public static readonly FullCommand QuickSpandrel;
        public static readonly FullCommand QuickCircle;
        public static readonly FullCommand QuickWall;
        public static readonly FullCommand QuickEncasedRectangle;
        public static readonly FullCommand QuickEncasedCircle;
        // ribbon Model
        public static readonly FullCommand GenerateCopies;
        public static readonly FullCommand MergeSelectedAreas;
        public static readonly FullCommand Move;
        public static readonly FullCommand Rotate;
        public static readonly FullCommand AddVerticalColumnLine;
        public static readonly FullCommand AddHorizontalColumnLine;
        public static readonly FullCommand InsertVertex;
        // ribbon Loads
        public static readonly FullCommand CopySelectedLoadsToOtherCases;
        public static readonly FullCommand CreateLoad;
        public static readonly FullCommand EditLoadCase;
        public static readonly FullCommand LoadCaseManager;
        // menu Tools
        public static readonly FullCommand ReportSelectedItems;
        public static readonly FullCommand EmptyReport;
        public static readonly FullCommand ReportFullProject;
        public static readonly FullCommand AddStickyNote;
        public static readonly FullCommand ChangeUnits;
        public static readonly FullCommand IncreasePrecision;
        // menu Help
        public static readonly FullCommand About;
        public static readonly FullCommand FAQ;
        public static readonly FullCommand Help;
        public static readonly FullCommand OpenCustomData;
        public static readonly FullCommand CustomColumnLines;
        public static readonly FullCommand SoftwareLicense;
        public static readonly FullCommand TechnicalSupport;
        public static readonly FullCommand ViewTraining;
        /// <summary>
        /// This command is a bare RoutedUICommand with no gestures, tooltip or icons. It is created
        /// before the hot-key tables exist because it does not need them.
        /// </summary>
        public static readonly RoutedUICommand MouseLocationChanged;
        /// <summary>
        /// Runs once, before first use of any member. An exception thrown here, such as a duplicate
        /// key added in SetupHotKeys, surfaces as a TypeInitializationException and leaves the
        /// whole class unusable for the rest of the process.
        /// </summary>
        static UICommands()
        {
            UICommands.MouseLocationChanged = new RoutedUICommand("MouseLocationChanged", "MouseLocationChanged", typeof(UICommands));
            // Must run before the first CreateCommand call. CreateCommand reads smHotKeys and
            // smAlternateHotKeys, which stay null until this call assigns them.
            UICommands.SetupHotKeys();
            // Each call passes the visible label, the routed name and the tooltip. The routed name
            // is also the hot-key table key and the base of the icon file names. "ExitApplication"
            // matches the Alt+F4 entry, so the text becomes "Exit [" plus that gesture's display
            // string and "]".
            UICommands.ExitApplication = UICommands.CreateCommand("Exit", "ExitApplication", "Shut down the ConcreteSection application, prompting you to save your work, if necessary.");
            // The "File_DXF" override replaces the command name in the icon paths. Both DXF
            // commands therefore load ".../32x32/File_DXF32.png" and ".../20x20/File_DXF20.png",
            // while each keeps its own routed name and tooltip.
            UICommands.ExportDXF = UICommands.CreateCommand("Export DXF/DWG File", "ExportDXF", "Export basic model geometry out to a CAD drawing exchange or AUTOCAD dwg file.", "File_DXF");
            UICommands.ImportDXF = UICommands.CreateCommand("Import DXF/DWG File", "ImportDXF", "Import model objects and geometry from a CAD drawing exchange or AutoCAD dwg file into the open project.", "File_DXF");
            UICommands.NewProject = UICommands.CreateCommand("New Project", "NewProject", "Start a new blank project, where you can sketch your custom cross section.");
            UICommands.OpenExample = UICommands.CreateCommand("Open Example Project", "OpenExample", "Open an IXRARIX example ConcreteSection project file (.csp).");
            UICommands.OpenProject = UICommands.CreateCommand("Open Project", "OpenProject", "Open an existing ConcreteSection project file (.csp).");
            UICommands.OpenRecentFile = UICommands.CreateCommand("Open Recent File", "OpenRecentFile", "Open a recently saved project file.");
            UICommands.PageSetup = UICommands.CreateCommand("Page Setup", "PageSetup", "Define the print, page orientation, and other print settings.");
            UICommands.Print = UICommands.CreateCommand("Print", "Print", "Prints the active window.");
            UICommands.PrintPreview = UICommands.CreateCommand("Print Preview", "PrintPreview", "Preview how the active report will look when printed.");
            UICommands.SaveProject = UICommands.CreateCommand("Save Project", "SaveProject", "Save the open ConcreteSection project to a file.");
            UICommands.SaveProjectAs = UICommands.CreateCommand("Save Project As", "SaveProjectAs", "Save the open ConcreteSection project to a file, specifying a filename and location.");
            UICommands.Copy = UICommands.CreateCommand("Copy", "Copy", "Copy the selected items to the clipboard. Copies the Graphic window as an image.");
            UICommands.Delete = UICommands.CreateCommand("Delete", "Delete", "Remove the selected items.");
            UICommands.Paste = UICommands.CreateCommand("Paste", "Paste", "Generate copies. Paste items from the clipboard.");
            UICommands.Preferences = UICommands.CreateCommand("Preferences", "Preferences", "Customize your settings for colors, sizes, fonts, reports, files, warnings, etc...");
            UICommands.Redo = UICommands.CreateCommand("Redo", "Redo", "Restore the previous undo operation.");
            UICommands.Undo = UICommands.CreateCommand("Undo", "Undo", "Repeal the last command action.");
            UICommands.InvertSelection = UICommands.CreateCommand("Invert", "InvertSelection", "Toggle the selection status of objects in the view.");
            UICommands.PanDown = UICommands.CreateCommand("Pan Down", "PanDown", "Pan the view to the downward.");
            UICommands.PanLeft = UICommands.CreateCommand("Pan Left", "PanLeft", "Pan the view to the left.");
            UICommands.PanRight = UICommands.CreateCommand("Pan Right", "PanRight", "Pan the view to the right.");
            UICommands.PanUp = UICommands.CreateCommand("Pan Up", "PanUp", "Pan the view upward.");
            // Two gestures are bound to this one command: Ctrl+Up from smHotKeys and Ctrl+Down
            // from smAlternateHotKeys.
            UICommands.RotateAboutHorizontal = UICommands.CreateCommand("Rotate Horizontal", "RotateAboutHorizontal", "Spin the view up a bit about the screen horizontal axis. (Shift+Click rotates down)");
            UICommands.RotateAboutVertical = UICommands.CreateCommand("Rotate Vertical", "RotateAboutVertical", "Spin the view left a bit about the screen vertical axis. (Shift+Click rotates right)");
            UICommands.ZoomArea = UICommands.CreateCommand("Zoom Area", "ZoomArea", "Draw a box around the area to view.");
            UICommands.ZoomIn = UICommands.CreateCommand("Zoom In", "ZoomIn", "Get a closer look at the structure. Hint: Use the mouse wheel to zoom into a specific location.");
            UICommands.ZoomOut = UICommands.CreateCommand("Zoom Out", "ZoomOut", "Back out the view, making the structure smaller.");
            UICommands.ZoomToFit = UICommands.CreateCommand("Zoom All", "ZoomToFit", "Fit the entire structure in the window.");
            // The label is produced from the routed name by StringHelpers.SplitCamelCase rather
            // than written as a literal. The hot-key lookup still uses the unsplit name, which
            // matches the F7 entry here and the F10 entry on the next line.
            UICommands.ToggleFindTool = UICommands.CreateCommand(StringHelpers.SplitCamelCase("ToggleFindTool"), "ToggleFindTool", "Show or hide the find tool");
            UICommands.ToggleProjectManager = UICommands.CreateCommand(StringHelpers.SplitCamelCase("ToggleProjectManager"), "ToggleProjectManager", "Show or hide the project manager");
            UICommands.DrawAreas = UICommands.CreateCommand("Draw Arbitrary", "DrawAreas", "Set drawing mode: Draw a boundary for the cross section. Once drawn you can toggle its 'Is a Hole' property.");
            UICommands.DrawRectangularBoundary = UICommands.CreateCommand("Draw Rectangular", "DrawRectangularBoundary", "Set drawing mode: Draw a rectangular section boundary or hole.");
            UICommands.DrawCircularBoundary = UICommands.CreateCommand("Draw Circular", "DrawCircularBoundary", "Set drawing mode: Draw a circular section boundary or hole.");
            UICommands.DrawPolygonBoundary = UICommands.CreateCommand("Draw Polygon", "DrawPolygonBoundary", "Set drawing mode: Draw a regular polygon section boundary or hole.");
            UICommands.PlaceReinforcement = UICommands.CreateCommand("Place Rebar", "PlaceReinforcement", "Set drawing mode: Place reinforcing steel by clicking on any grid point. You may edit location after placing.");
            UICommands.CreateReinforcementGroup = UICommands.CreateCommand("Create Rebar Group", "CreateReinforcementGroup", "Create a reinforcing pattern by selecting a shape and then making copies of it.");
            UICommands.DrawNothing = UICommands.CreateCommand("Draw Nothing", "DrawNothing", "Disable drawing mode: Mouse clicks or drags do not create anything.");
            // The seven quick-section commands share one tooltip and differ only in label, routed
            // name and icon. None has a hot key, so each text equals its label and each gesture
            // collection stays empty.
            UICommands.QuickRectangle = UICommands.CreateCommand("Rectangle", "QuickRectangle", "Quickly create a reinforced concrete section");
            UICommands.QuickTee = UICommands.CreateCommand("Tee", "QuickTee", "Quickly create a reinforced concrete section");
            UICommands.QuickSpandrel = UICommands.CreateCommand("Spandrel", "QuickSpandrel", "Quickly create a reinforced concrete section");
            UICommands.QuickCircle = UICommands.CreateCommand("Circle", "QuickCircle", "Quickly create a reinforced concrete section");
            UICommands.QuickWall = UICommands.CreateCommand("Wall", "QuickWall", "Quickly create a reinforced concrete section");
            UICommands.QuickEncasedRectangle = UICommands.CreateCommand("Encased Rectangle", "QuickEncasedRectangle", "Quickly create a reinforced concrete section");
            UICommands.QuickEncasedCircle = UICommands.CreateCommand("Encased Circle", "QuickEncasedCircle", "Quickly create a reinforced concrete section");
            UICommands.GenerateCopies = UICommands.CreateCommand("Generate Copies", "GenerateCopies", "Make copies of selected model and load items.");
            UICommands.MergeSelectedAreas = UICommands.CreateCommand("Merge Boundaries", "MergeSelectedAreas", "Combine selected boundaries.");
            UICommands.Move = UICommands.CreateCommand("Move Model", "Move", "Relocate the entire model in the global coordinate system, or just the selected portion.");
            UICommands.Rotate = UICommands.CreateCommand("Rotate Model", "Rotate", "Rotate the model or selected items about an arbitrary point and axis.  Areas will be changed to customized vertex areas.");
            UICommands.AddVerticalColumnLine = UICommands.CreateCommand("Add Column Line Y", "AddVerticalColumnLine", "Add a column line, parallel to the global Y direction, at the X position you specify.");
            UICommands.AddHorizontalColumnLine = UICommands.CreateCommand("Add Column Line X", "AddHorizontalColumnLine", "Add a column line, parallel to the global X direction, at the Y position you specify.");
            UICommands.InsertVertex = UICommands.CreateCommand("Insert Vertex", "InsertVertex", "Add a vertex between the two selected vertices.");
            UICommands.CopySelectedLoadsToOtherCases = UICommands.CreateCommand("Copy Loads to Cases", "CopySelectedLoadsToOtherCases", "Copy and scales loads from one service case to others.");
            UICommands.CreateLoad = UICommands.CreateCommand("Apply Load", "CreateLoad", "Create a load on any selected slabs, load points, beams or walls in the active load case.");
            UICommands.LoadCaseManager = UICommands.CreateCommand("Load Case Manager", "LoadCaseManager", "View or make changes to load cases and combinations. Manage building code combinations and create custom combinations.");
            UICommands.ReportSelectedItems = UICommands.CreateCommand("Report Selected", "ReportSelectedItems", "Create a quick report for selected items in the active window.");
            UICommands.EmptyReport = UICommands.CreateCommand("Create Custom Report", "EmptyReport", "Creates a new empty report and shows it for you.  Tables of your choice can be added.");
            UICommands.ReportFullProject = UICommands.CreateCommand("Report All", "ReportFullProject", "Creates a new report which shows most relevant project information as well as graphic images, using many of the current window settings.");
            UICommands.AddStickyNote = UICommands.CreateCommand("Add Sticky Note", "AddStickyNote", "Place a note on the screen with your own text, saves with the project, and prints.");
            UICommands.ChangeUnits = UICommands.CreateCommand("Manage Units", "ChangeUnits", "Customize unit styles available for the display of physical quantities.");
            // The tooltip comes from DisplayPrecision.PrecisionTooltip. The hot key was registered
            // with an explicit display string, so the text becomes "Precision [Ctrl+'.']" rather
            // than a name derived from Key.OemPeriod.
            UICommands.IncreasePrecision = UICommands.CreateCommand("Precision", "IncreasePrecision", IXRARIX.Core.Units.Support.DisplayPrecision.PrecisionTooltip);
            UICommands.About = UICommands.CreateCommand("About", "About", "Get copyright, build, license and system information. Check for IXRARIX updates.");
            UICommands.FAQ = UICommands.CreateCommand("FAQ Answers", "FAQ", "IXRARIX licensing and business policy answers, available 24/7.");
            UICommands.Help = UICommands.CreateCommand("Help", "Help", "View User's Guide");
            UICommands.OpenCustomData = UICommands.CreateCommand("Custom Data", "OpenCustomData", "Open the folder that contains your custom shapes, materials, unit styles, and more.");
            UICommands.CustomColumnLines = UICommands.CreateCommand("Custom Column Lines", "CustomColumnLines", "Open a dialog to create custom column lines.");
            UICommands.SoftwareLicense = UICommands.CreateCommand("License", "SoftwareLicense", "View, refresh, or deactivate your current license.");
            UICommands.TechnicalSupport = UICommands.CreateCommand("Support", "TechnicalSupport", "Visit vendor.example to get information regarding technical support.");
            UICommands.ViewTraining = UICommands.CreateCommand("Training", "ViewTraining", "Visit vendor.example to see free training videos on how to use ConcreteSection.");
        }

        /// <summary>
        /// Holds the primary gestures, keyed by routed command name. CreateCommand adds the gesture
        /// to the command and shows it in the text. The default comparer matches names exactly, so
        /// a key that differs from the cmdName passed to CreateCommand is never used.
        /// </summary>
        private static Dictionary<string, KeyGesture> smHotKeys;
        /// <summary>
        /// Holds second gestures. They are read only after a primary match, so an entry for a
        /// command with no smHotKeys entry is never used. An alternate never appears in the display
        /// text.
        /// </summary>
        private static Dictionary<string, KeyGesture> smAlternateHotKeys;
        /// <summary>
        /// Called only from the static constructor. Dictionary.Add throws on a repeated name, so a
        /// command can have at most one primary and one alternate gesture.
        /// </summary>
        private static void SetupHotKeys()
        {
            UICommands.smHotKeys = new Dictionary<string, KeyGesture>();
            UICommands.smAlternateHotKeys = new Dictionary<string, KeyGesture>();
            // Gestures are tied to commands by name, not by field, so the order of these entries
            // does not matter. Only the string keys must match the routed names given to
            // CreateCommand.
            UICommands.smHotKeys.Add("ZoomIn", new KeyGesture(Key.Add, ModifierKeys.Control));
            UICommands.smHotKeys.Add("GenerateCopies", new KeyGesture(Key.B, ModifierKeys.Control));
            UICommands.smHotKeys.Add("Copy", new KeyGesture(Key.C, ModifierKeys.Control));
            UICommands.smHotKeys.Add("ZoomArea", new KeyGesture(Key.End, ModifierKeys.Control));
            UICommands.smHotKeys.Add("ZoomToFit", new KeyGesture(Key.Home, ModifierKeys.Control));
            UICommands.smHotKeys.Add("LoadCaseManager", new KeyGesture(Key.L, ModifierKeys.Control));
            UICommands.smHotKeys.Add("Move", new KeyGesture(Key.M, ModifierKeys.Control));
            UICommands.smHotKeys.Add("NewProject", new KeyGesture(Key.N, ModifierKeys.Control));
            UICommands.smHotKeys.Add("OpenProject", new KeyGesture(Key.O, ModifierKeys.Control));
            // The third argument sets the display string. GetDisplayStringForCulture returns it in
            // place of the culture-formatted key name, and it is what appears in the command text.
            UICommands.smHotKeys.Add("IncreasePrecision", new KeyGesture(Key.OemPeriod, ModifierKeys.Control, "Ctrl+'.'"));
            UICommands.smHotKeys.Add("Print", new KeyGesture(Key.P, ModifierKeys.Control));
            UICommands.smHotKeys.Add("ReportSelectedItems", new KeyGesture(Key.Q, ModifierKeys.Control));
            UICommands.smHotKeys.Add("SaveProject", new KeyGesture(Key.S, ModifierKeys.Control));
            UICommands.smHotKeys.Add("ZoomOut", new KeyGesture(Key.Subtract, ModifierKeys.Control));
            UICommands.smHotKeys.Add("ChangeUnits", new KeyGesture(Key.U, ModifierKeys.Control));
            UICommands.smHotKeys.Add("Paste", new KeyGesture(Key.V, ModifierKeys.Control));
            UICommands.smHotKeys.Add("Redo", new KeyGesture(Key.Y, ModifierKeys.Control));
            UICommands.smHotKeys.Add("Undo", new KeyGesture(Key.Z, ModifierKeys.Control));
            UICommands.smHotKeys.Add("RotateAboutVertical", new KeyGesture(Key.Left, ModifierKeys.Control));
            // Ctrl+Right becomes a second gesture on the same command as Ctrl+Left, and only
            // Ctrl+Left appears in the text. Ctrl+Up and Ctrl+Down are paired the same way.
            UICommands.smAlternateHotKeys.Add("RotateAboutVertical", new KeyGesture(Key.Right, ModifierKeys.Control));
            UICommands.smHotKeys.Add("RotateAboutHorizontal", new KeyGesture(Key.Up, ModifierKeys.Control));
            UICommands.smAlternateHotKeys.Add("RotateAboutHorizontal", new KeyGesture(Key.Down, ModifierKeys.Control));
            // Shift+arrow pans, while Ctrl+arrow rotates. A KeyGesture matches only when the
            // pressed modifiers equal its own, so the same arrow key reaches different commands
            // through its modifiers alone.
            UICommands.smHotKeys.Add("PanDown", new KeyGesture(Key.Down, ModifierKeys.Shift));
            UICommands.smHotKeys.Add("PanLeft", new KeyGesture(Key.Left, ModifierKeys.Shift));
            UICommands.smHotKeys.Add("PanRight", new KeyGesture(Key.Right, ModifierKeys.Shift));
            UICommands.smHotKeys.Add("PanUp", new KeyGesture(Key.Up, ModifierKeys.Shift));
            UICommands.smHotKeys.Add("Rotate", new KeyGesture(Key.I, ModifierKeys.Control | ModifierKeys.Shift));
            // Ctrl+O, Ctrl+Shift+O and Ctrl+Alt+O go to three different commands. The modifier
            // sets must stay distinct, because two commands given the same key and modifiers would
            // compete for one key press.
            UICommands.smHotKeys.Add("OpenRecentFile", new KeyGesture(Key.O, ModifierKeys.Control | ModifierKeys.Shift));
            UICommands.smHotKeys.Add("PrintPreview", new KeyGesture(Key.P, ModifierKeys.Control | ModifierKeys.Shift));
            UICommands.smHotKeys.Add("SaveProjectAs", new KeyGesture(Key.S, ModifierKeys.Control | ModifierKeys.Shift));
            UICommands.smHotKeys.Add("DrawAreas", new KeyGesture(Key.A, ModifierKeys.Alt | ModifierKeys.Control));
            UICommands.smHotKeys.Add("PlaceReinforcement", new KeyGesture(Key.R, ModifierKeys.Alt | ModifierKeys.Control));
            // Escape, Delete and the function-key entries carry no modifier, so a single key press
            // invokes them.
            UICommands.smHotKeys.Add("DrawNothing", new KeyGesture(Key.Escape));
            UICommands.smHotKeys.Add("OpenExample", new KeyGesture(Key.O, ModifierKeys.Alt | ModifierKeys.Control));
            UICommands.smHotKeys.Add("EmptyReport", new KeyGesture(Key.F5));
            UICommands.smHotKeys.Add("Preferences", new KeyGesture(Key.F6));
            UICommands.smHotKeys.Add("PageSetup", new KeyGesture(Key.F8));
            UICommands.smHotKeys.Add("ToggleFindTool", new KeyGesture(Key.F7));
            UICommands.smHotKeys.Add("ToggleProjectManager", new KeyGesture(Key.F10));
            UICommands.smHotKeys.Add("Help", new KeyGesture(Key.F1));
            UICommands.smHotKeys.Add("ExitApplication", new KeyGesture(Key.F4, ModifierKeys.Alt));
            UICommands.smHotKeys.Add("Delete", new KeyGesture(Key.Delete));
        }

        /// <summary>
        /// Builds one command from its label, routed name and tooltip. cmdName drives the routed
        /// name, the hot-key lookup and, unless overrideImage is given, the icon file names. For
        /// ("Zoom In", "ZoomIn", ...) the icon paths end in "32x32/ZoomIn32.png" and
        /// "20x20/ZoomIn20.png", the gestures hold Ctrl+Add, and the text is "Zoom In [" plus that
        /// gesture's display string and "]".
        /// </summary>
        private static FullCommand CreateCommand(string userText, string cmdName, string toolTipDescription, string overrideImage = null)
        {
            // This is the pack URI base for ribbon images inside this assembly. Each icon size
            // lives in a subfolder named by its pixel size, and each file name appends the size to
            // the image name.
            string str = "pack://application:,,,/IXRARIX.ConcreteSection;component/Controls/RibbonImages/";
            // A non-null overrideImage takes precedence; otherwise the icons are named after
            // cmdName.
            string str2 = overrideImage ?? cmdName;
            string iconUri = string.Format("{0}32x32/{1}32.png", str, str2);
            string smallUri = string.Format("{0}20x20/{1}20.png", str, str2);
            // The text starts as the plain label and gains a shortcut suffix only when a primary
            // hot key exists. userText itself is still passed unchanged as the command's first
            // argument.
            string text = userText;
            InputGestureCollection gestureCollection = new InputGestureCollection();
            KeyGesture k;
            // With no entry, the gesture collection stays empty and the text equals userText, but
            // the command is still created with its icons.
            if (UICommands.smHotKeys.TryGetValue(cmdName, out k))
            {
                gestureCollection.Add(k);
                // Only the primary gesture is shown. It is formatted for the culture current at
                // type initialization, so a later culture change does not update the text.
                text = string.Format("{0} [{1}]", userText, k.GetDisplayStringForCulture(CultureInfo.CurrentCulture));
                KeyGesture gesture;
                // This lookup sits inside the primary branch, so an alternate takes effect only
                // when a primary entry exists.
                if (UICommands.smAlternateHotKeys.TryGetValue(cmdName, out gesture))
                {
                    gestureCollection.Add(gesture);
                }
            }
            // MethodBase.GetCurrentMethod().DeclaringType resolves to UICommands. The plain label
            // and the text carrying the shortcut are passed as separate arguments.
            return new FullCommand(userText, cmdName, MethodBase.GetCurrentMethod().DeclaringType, gestureCollection, text, toolTipDescription, iconUri, smallUri);
        }
    }
}
