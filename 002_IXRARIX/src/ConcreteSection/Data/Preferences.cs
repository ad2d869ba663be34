/*
 * Defines this program's user preferences as static readonly fields and groups them into six named
 * categories, together with shared preferences owned by other classes. Because every preference is
 * static, any code can read its value through the class without an instance. The constructor only
 * hands the product name and major version to the UserPreferences base and then registers those
 * fields. InitializeCategories adds each category and passes it straight to a setup method that
 * fills it. GraphicSizes turns the stored graphic-size option back into the Sizes enum.
 */
using System;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;
using IXRARIX.Data;
using IXRARIX.Data.Report;
using IXRARIX.Data.Preferences;

namespace IXRARIX.ConcreteSection.Data
{
    public class Preferences : UserPreferences
    {
        /// <summary>
        /// The option names for DefaultGraphicSizes come from Enum.GetNames on this enum, so a
        /// stored option index maps by position: 0 is Small, 1 is Normal and 2 is Large. Reordering
        /// or inserting members changes what an already stored index means.
        /// </summary>
        public enum Sizes
        {
            Small,
            Normal,
            Large
        }

        public static Sizes GraphicSizes
        {
            get
            {
                // Casts the current option index straight to Sizes, so the default index 1 gives
                // Normal.
                return (Sizes)DefaultGraphicSizes.CurrentOption;
            }
        }

        /// <summary>
        /// Each font preference pairs a display name with a default font. All of them default to
        /// Arial: size 10 for labels and plot data, 12 bold for graphic and plot-graph titles, and
        /// 16 for plot titles.
        /// </summary>
        public static readonly FontPreference GraphicLabelFont =
            new FontPreference("Graphic Labels",
                               new IXRARIXFont("Arial", 10),
                               false);

        public static readonly FontPreference PlotTitleFont =
            new FontPreference("Plot Titles",
                               new IXRARIXFont("Arial", 16),
                               false);

        public static readonly FontPreference PlotGraphTitleFont =
            new FontPreference("Plot Graph Titles",
                               new IXRARIXFont("Arial", 12, IXRARIXFontStyle.Bold),
                               false);

        public static readonly FontPreference PlotDataFont =
            new FontPreference("Plot Data",
                               new IXRARIXFont("Arial", 10),
                               false);

        public static readonly FontPreference GraphicTitleFont =
            new FontPreference("Graphic Titles",
                               new IXRARIXFont("Arial", 12, IXRARIXFontStyle.Bold),
                               false);

        /// <summary>
        /// Index 1 makes Normal the default. This field is declared after GraphicSizes, but that
        /// property reads it only when called, so static initialization order does not affect it.
        /// </summary>
        public static readonly OptionPreference DefaultGraphicSizes =
            new OptionPreference("Graphic Sizes", 1, Enum.GetNames(typeof(Sizes)));

        /// <summary>
        /// The default is π/18, which is 10 degrees, in angle units. The two values after the unit
        /// are π/180 and π/4, which are 1 and 45 degrees.
        /// </summary>
        public static readonly PhysicalPreference GraphicRotationAngle =
            new PhysicalPreference("Rotation Nudge Angle", Math.PI / 18,
                                   ETUnit.ANGLE_UNIT, Math.PI / 180, Math.PI / 4);
        /// <summary>
        /// The default is 0.10, unitless, with 0.01 and 0.5 given after the unit.
        /// </summary>
        public static readonly PhysicalPreference GraphicPanPercentage =
            new PhysicalPreference("Pan Percentage", 0.10,
                                   ETUnit.UNITLESS_UNIT, 0.01, 0.5);
        /// <summary>
        /// The default is 1.20, unitless, with 1.01 and 2 given after the unit.
        /// </summary>
        public static readonly PhysicalPreference GraphicZoomFactor =
            new PhysicalPreference("Zoom Factor", 1.20,
                                   ETUnit.UNITLESS_UNIT, 1.01, 2);
        public static readonly BoolPreference ShowPictureView =
            new BoolPreference("Picture view mode",
                              true,
                              BoolPreference.Display.YesNo);

        public static readonly BoolPreference ShowStartupScreen =
            new BoolPreference("Show Startup Screen",
                               true,
                               BoolPreference.Display.YesNo);

        /// <summary>
        /// The default is 1, with 0 and 10 passed after it. The help text added in
        /// SetupGraphicPreferences says that 0 turns the feature off.
        /// </summary>
        public static readonly IntPreference DefaultSnapPoints =
            new IntPreference("Default Snap Points", 1, 0, 10);

        /// <summary>
        /// Strain0, StrainU and K are all unitless and use the positive-value range. Their defaults
        /// are 0.002, 0.0038 and 1.
        /// </summary>
        public static readonly PhysicalPreference Strain0 =
            new PhysicalPreference("εo",
                                0.002,
                                ETUnit.UNITLESS_UNIT,
                                ETUnitRange.POSITIVE_VALUE);
        public static readonly PhysicalPreference StrainU =
            new PhysicalPreference("εu",
                                0.0038,
                                ETUnit.UNITLESS_UNIT,
                                ETUnitRange.POSITIVE_VALUE);

        public static readonly PhysicalPreference K =
            new PhysicalPreference("K",
                                1,
                                ETUnit.UNITLESS_UNIT,
                                ETUnitRange.POSITIVE_VALUE);

        /// <summary>
        /// Gamma defaults to 0.15. Unlike the three values above, it takes the explicit numbers 0
        /// and 1 after its unit instead of a range constant.
        /// </summary>
        public static readonly PhysicalPreference Gamma =
            new PhysicalPreference("γ",
                                0.15,
                                ETUnit.UNITLESS_UNIT,
                                0,
                                1);

        /// <summary>
        /// productName and majorVersion go to the base together with the fixed name "Preferences".
        /// The categories are filled only after the base constructor has run.
        /// </summary>
        public Preferences(string productName, string majorVersion) : 
            base(productName, majorVersion, "Preferences")
        {
            InitializeCategories();
        }

        private void InitializeCategories()
        {
            // Categories are added in this sequence, and each one is filled right after it is
            // created, before the next one is added.
            IPreferenceCategory p = AddCategory("Project");
            SetupProjectPreferences(p);

            IPreferenceCategory a = AddCategory("Analysis");
            SetupAnalysisPreferences(a);

            IPreferenceCategory f = AddCategory("Fonts");
            SetupFontPreferences(f);

            IPreferenceCategory r = AddCategory("Reports");
            SetupReportPreferences(r);

            IPreferenceCategory g = AddCategory("Graphics");
            SetupGraphicPreferences(g);

            IPreferenceCategory c = AddCategory("Colors");
            SetupColorPreferences(c);
        }

        private void SetupProjectPreferences(IPreferenceCategory p)
        {
            // This category mixes preferences owned by other classes (history file count,
            // enter-as-tab) with this class's startup-screen flag. The same static objects are
            // registered here without being copied.
            p.AddPreference(HistoryFiles.HistoryFileCount);
            p.AddPreference(ShowStartupScreen);

            p.AddPreference(UIObject.TreatEnterAsTab);
        }

        private void SetupAnalysisPreferences(IPreferenceCategory a)
        {
            // Registers the four unitless analysis values declared above.
            a.AddPreference(Strain0);
            a.AddPreference(StrainU);
            a.AddPreference(K);
            a.AddPreference(Gamma);
        }

        private void SetupFontPreferences(IPreferenceCategory f)
        {
            f.AddPreference(GraphicTitleFont);
            f.AddPreference(GraphicLabelFont);
            // The report fonts are defined on BaseTextReport and are registered here between the
            // graphic fonts and the plot fonts.
            f.AddPreference(BaseTextReport.PageTitleFont);
            f.AddPreference(BaseTextReport.TableTitleFont);
            f.AddPreference(BaseTextReport.TableTextFont);
            f.AddPreference(BaseTextReport.ExtremesFont);
            f.AddPreference(BaseTextReport.HeaderFont);
            f.AddPreference(BaseTextReport.FooterFont);
            f.AddPreference(PlotTitleFont);
            f.AddPreference(PlotGraphTitleFont);
            f.AddPreference(PlotDataFont);
        }

        private void SetupGraphicPreferences(IPreferenceCategory g)
        {
            g.AddPreference(DefaultGraphicSizes);
            g.AddPreference(ShowPictureView);
            g.AddPreference(GraphicRotationAngle);
            g.AddPreference(GraphicPanPercentage);
            g.AddPreference(GraphicZoomFactor);
            // This overload attaches help text to the preference.
            g.AddPreference(DefaultSnapPoints,
                            "Helps you sketch members to 1/4, or 1/10 points, for example. \r\nSet to 0 to disable the feature in the filter settings.");
            // GraphicPrintResolution is not declared in this class, so it comes from the
            // UserPreferences base.
            g.AddPreference(GraphicPrintResolution,
                            "Set the DPI (dots per inch) precision to be used when displaying\r\n" +
                            "graphics views on your printer or when placing graphics information\r\n" +
                            "on the clipboard.");
        }

        private void SetupReportPreferences(IPreferenceCategory r)
        {
            // Every report setting comes from BaseTextReport; none is declared in this class.
            r.AddPreference(BaseTextReport.CustomImageFilePath);
            r.AddPreference(BaseTextReport.CustomImageAlignment);
            r.AddPreference(BaseTextReport.HeaderHeight);
            r.AddPreference(BaseTextReport.ColumnJustificationText);
            r.AddPreference(BaseTextReport.ColumnJustificationPhysical);
        }

        private void SetupColorPreferences(IPreferenceCategory c)
        {
            // The color preferences come from ProgramColors and GridManager.
            c.AddPreference(ProgramColors.WindowBackgroundPreference);
            c.AddPreference(ProgramColors.AxisXColorPreference);
            c.AddPreference(ProgramColors.AxisYColorPreference);
            c.AddPreference(ProgramColors.AxisZColorPreference);
            c.AddPreference(ProgramColors.SelectedMaterialColorPreference);
            c.AddPreference(ProgramColors.HighlightedColorPreference);
            c.AddPreference(IXRARIX.Data.Grids.GridManager.GridHighlightColorPreference);
            c.AddPreference(IXRARIX.Data.Grids.GridManager.GridLineColorPreference);
            c.AddPreference(ProgramColors.DimensionLineColorPreference);
            c.AddPreference(ProgramColors.AreaHoleColorPreference);
            c.AddPreference(ProgramColors.ReinforecementColorPreference);
            c.AddPreference(ProgramColors.LoadPointColorPreference);
            c.AddPreference(ProgramColors.ConcreteBoundaryColorPreference);
            c.AddPreference(ProgramColors.MeshedPlateColorPreference);
            c.AddPreference(ProgramColors.VertexColorPreference);
            c.AddPreference(ProgramColors.LoadPointLoadColorPreference);
            c.AddPreference(ProgramColors.TableHeaderBackgroundColorPreference);
            c.AddPreference(ProgramColors.ExtremeValueColorPreference);
            c.AddPreference(ProgramColors.ColumnMaximumBackgroundColorPreference);
            c.AddPreference(ProgramColors.ColumnMinimumBackgroundColorPreference);
            // Only this category is sorted after it is filled, so the order of the calls above
            // need not be its final order.
            c.Sort();
        }
        
    }
}
