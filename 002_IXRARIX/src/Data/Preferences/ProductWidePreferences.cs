/*
 * Declares shared, read-only preference objects for grid highlight color, grid line color, line
 * thickness, highlight size and default-grid visibility, each with a string key and a default
 * value. All of them are created in the static constructor, so any code that reads one of these
 * fields gets an object that is already built.
 */
#region

using IXRARIX.Core.Utility;

#endregion

namespace IXRARIX.Data.Preferences {
    #region

    #endregion

    public class ProductWidePreferences {
        #region Public Fields

        public static readonly ColorPreference GridHighlightColorPreference;
        public static readonly ColorPreference GridLineColorPreference;
        public static readonly IntPreference GridLineThickness;
        public static readonly IntPreference GridHighlightSize;

        public static readonly BoolPreference ShowDefaultGrid;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// The runtime runs this once, before any of these fields is first read; the fields are
        /// readonly, so these are their only assignments.
        /// </summary>
        static ProductWidePreferences() {
            GridHighlightColorPreference = new ColorPreference( "GridHighColor", IXRARIXColor.LightGray );
            GridLineColorPreference = new ColorPreference( "GridLinesColor", IXRARIXColor.Blue );
            GridLineThickness = new IntPreference( "GridLineThick", 1, 1, 10 );
            GridHighlightSize = new IntPreference( "GridHighSize", 4, 1, 10 );
            ShowDefaultGrid = new BoolPreference( "ShowDefGrid", true, BoolPreference.Display.TrueFalse, null );
        }

        #endregion
    }
}
