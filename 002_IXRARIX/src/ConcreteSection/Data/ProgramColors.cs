using System;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Preferences;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The colours the program draws with, each a preference the user can change (Preferences
    /// lists them in its Colors category; the adorner colour is fixed).
    /// </summary>
    public static class ProgramColors
    {
        public static readonly ColorPreference WindowBackgroundPreference = new ColorPreference("Window Background", new IXRARIXColor(0xFFFFFFFF));
        public static readonly ColorPreference AxisXColorPreference = new ColorPreference("X Axis", new IXRARIXColor(0xFFFF0000));
        public static readonly ColorPreference AxisYColorPreference = new ColorPreference("Y Axis", new IXRARIXColor(0xFF008000));
        public static readonly ColorPreference AxisZColorPreference = new ColorPreference("Z Axis", new IXRARIXColor(0xFF0000FF));
        public static readonly ColorPreference SelectedMaterialColorPreference = new ColorPreference("Selected Objects", new IXRARIXColor(0xFFFFA500));
        public static readonly ColorPreference HighlightedColorPreference = new ColorPreference("Highlighted Objects", new IXRARIXColor(0xFFFFD700));
        public static readonly ColorPreference AdornerColorPreference = new ColorPreference("Adorners", new IXRARIXColor(0xFF00BFFF));
        public static readonly ColorPreference DimensionLineColorPreference = new ColorPreference("Dimension Lines", new IXRARIXColor(0xFF808080));
        public static readonly ColorPreference AreaHoleColorPreference = new ColorPreference("Area Holes", new IXRARIXColor(0xFFF5F5F5));
        public static readonly ColorPreference ReinforecementColorPreference = new ColorPreference("Reinforcement", new IXRARIXColor(0xFF8B0000));
        public static readonly ColorPreference LoadPointColorPreference = new ColorPreference("Load Points", new IXRARIXColor(0xFF800080));
        public static readonly ColorPreference ConcreteBoundaryColorPreference = new ColorPreference("Concrete Boundaries", new IXRARIXColor(0xFFA9A9A9));
        public static readonly ColorPreference MeshedPlateColorPreference = new ColorPreference("Meshed Plates", new IXRARIXColor(0xFFC0C0C0));
        public static readonly ColorPreference VertexColorPreference = new ColorPreference("Vertices", new IXRARIXColor(0xFF000000));
        public static readonly ColorPreference LoadPointLoadColorPreference = new ColorPreference("Point Loads", new IXRARIXColor(0xFFFF00FF));
        public static readonly ColorPreference TableHeaderBackgroundColorPreference = new ColorPreference("Table Header Background", new IXRARIXColor(0xFFE0E0E0));
        public static readonly ColorPreference ExtremeValueColorPreference = new ColorPreference("Extreme Values", new IXRARIXColor(0xFFFF0000));
        public static readonly ColorPreference ColumnMaximumBackgroundColorPreference = new ColorPreference("Column Maximum Background", new IXRARIXColor(0xFFFFE4E1));
        public static readonly ColorPreference ColumnMinimumBackgroundColorPreference = new ColorPreference("Column Minimum Background", new IXRARIXColor(0xFFE0FFFF));

        /// <summary>
        /// Raised by UpdateProgramColors, for the views to redraw in the new colours.
        /// </summary>
        public static event EventHandler ColorsUpdated;

        /// <summary>
        /// Called once the colour preferences are loaded or edited. The views read each colour from
        /// its preference when they draw, so they only need telling to redraw.
        /// </summary>
        public static void UpdateProgramColors()
        {
            ColorsUpdated?.Invoke(null, EventArgs.Empty);
        }
    }
}
