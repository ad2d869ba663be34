/*
 * Shows a modal dialog that lets the user set up a quick concrete section of one chosen model type
 * and returns it as a result object. Show builds the dialog, which picks a preview image path and
 * an editable UI object for the type, each seeded with a starting parametric shape, and places
 * that object in a single-object inspector. On OK the inspector's object is converted to its
 * result type. A result carrying an Error keeps the dialog open with a message box; otherwise the
 * dialog closes and Show converts the object again to return it. The nested UI classes expose bar
 * sizes, counts, cover and stirrup settings to the inspector, decide which rows are visible and
 * switch size lists between metric and imperial. The two encased types combine an outer section
 * editor with a shared encased-shape chooser.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;
using IXRARIX.UI.Controls;
using IXRARIX.UI.Inspector;
using Rectangle = System.Windows.Shapes.Rectangle;

namespace IXRARIX.ConcreteSection.Dialogs
{
    public partial class QuickShapeDialog
    {
        /// <summary>
        /// Pack URI of the preview image for the chosen type, or null for a type with no image; set
        /// once in the constructor and exposed through ImageSource.
        /// </summary>
        private readonly string ImagePath;

        /// <summary>
        /// Read-only and raises no change notice, so anything bound to it sees only the value
        /// ImagePath held when it first read it.
        /// </summary>
        public string ImageSource => ImagePath;

        /// <summary>
        /// Entry point: builds the dialog for the given type and owner window and shows it modally.
        /// It returns the converted result only when the dialog closed with DialogResult true,
        /// which only OnOK sets; Cancel or closing the window gives null.
        /// </summary>
        internal static QuickAddResult Show(CSModelType type, Window owner)
        {
            var dialog = new QuickShapeDialog(type, owner);
            return dialog.ShowDialog() == true ? dialog.GetResult() : null;
        }

        /// <summary>
        /// Private, so Show is the only way to create and run the dialog.
        /// </summary>
        private QuickShapeDialog(CSModelType type, Window owner)
        {
            // The dialog is its own data context, so XAML bindings such as ImageSource read from
            // this instance.
            DataContext = this;
            Owner = owner;
            // ImagePath is filled before InitializeComponent so the value is already present when
            // the XAML is loaded.
            ImagePath = GetImagePath(type);
            InitializeComponent();
            // mInspector is created by InitializeComponent, so it can only be set up after that
            // call. GetUIObj throws for a type it does not handle, so such a type fails here
            // before the window is ever shown.
            mInspector.Inspector = new SingleInspector(GetUIObj(type));
            mInspector.NameWidth = 125;
            // For example, for Wall the title is "Quick Add " followed by the text GetNiceName
            // returns for Wall.
            Title = SetWindowTitle(type);
        }

        #region Helpers

        /// <summary>
        /// Converts the object currently held by the inspector into its result type by matching its
        /// runtime class. Each ToImmutable reads the current property values, so a later call after
        /// more edits gives a new result. Any other object gives null. OnOK calls this to check the
        /// Error, and Show calls it again for the value it returns.
        /// </summary>
        private QuickAddResult GetResult()
        {
            // The cast relies on the inspector still being the SingleInspector set in the
            // constructor.
            var obj = ((SingleInspector)mInspector.Inspector).Single;
            switch (obj)
            {
                case UIQuickAngularSection uiAngular:
                    return uiAngular.ToImmutable();
                case UIQuickRoundSection uiRound:
                    return uiRound.ToImmutable();
                case UIQuickWallSection uiWall:
                    return uiWall.ToImmutable();
                case UIQuickEncasedRectangleSection encR:
                    return encR.ToImmutable();
                case UIQuickEncasedCircleSection encC:
                    return encC.ToImmutable();
            }
            return null;
        }

        #region Events

        /// <summary>
        /// Validates before closing; the result built here is used only to inspect its Error.
        /// </summary>
        private void OnOK(object sender, RoutedEventArgs e)
        {
            var res = GetResult();

            // A null result passes through and still closes the dialog with true; only a non-null
            // Error keeps the dialog open.
            if (res != null && res.Error != null)
            {
                // The dialog stays open so the values can be corrected; the message box shows only
                // the error text.
                MessageBox.Show(res.Error);
                return;
            }

            // Setting DialogResult on a modal window closes it and makes ShowDialog return true.
            DialogResult = true;
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            // Closes the dialog, so Show returns null.
            DialogResult = false;
        }

        #endregion

        #region Static

        /// <summary>
        /// Maps each model type to a pack URI for its preview image in this assembly's Resources
        /// folder. Types that are not listed give null, which leaves ImageSource null.
        /// </summary>
        private static string GetImagePath(CSModelType type)
        {
            switch (type)
            {
                case CSModelType.Rectangle:
                    // nameof(ConcreteSection) yields the text "ConcreteSection", the last part of
                    // the assembly name in the pack URI. Renaming that namespace changes every
                    // resource path here.
                    return $"pack://application:,,,/IXRARIX.{nameof(ConcreteSection)};component/Resources/RCRectangle.png";
                case CSModelType.Tee:
                    return $"pack://application:,,,/IXRARIX.{nameof(ConcreteSection)};component/Resources/RCTee.png";
                case CSModelType.Spandrel:
                    return $"pack://application:,,,/IXRARIX.{nameof(ConcreteSection)};component/Resources/RCSpandrel.png";
                case CSModelType.Circle:
                    return $"pack://application:,,,/IXRARIX.{nameof(ConcreteSection)};component/Resources/RCCircle.png";
                case CSModelType.Wall:
                    return $"pack://application:,,,/IXRARIX.{nameof(ConcreteSection)};component/Resources/RCWall.png";
                case CSModelType.EncasedRectangle:
                    return $"pack://application:,,,/IXRARIX.{nameof(ConcreteSection)};component/Resources/RCEncasedRectangle.png";
                case CSModelType.EncasedCircle:
                    return $"pack://application:,,,/IXRARIX.{nameof(ConcreteSection)};component/Resources/RCEncasedCircle.png";

                default:
                    return null;
            }
        }

        /// <summary>
        /// Chooses the inspector object for a type and seeds it with InitialShape. Rectangle,
        /// Spandrel and Tee share the angular editor. Any unlisted value throws
        /// ArgumentOutOfRangeException, so a new enum member needs a case here.
        /// </summary>
        private static UIObject GetUIObj(CSModelType type)
        {
            switch (type)
            {
                case CSModelType.Rectangle:
                case CSModelType.Spandrel:
                case CSModelType.Tee:
                    return new UIQuickAngularSection(InitialShape(type));
                case CSModelType.Circle:
                    return new UIQuickRoundSection(InitialShape(type));
                case CSModelType.Wall:
                    return new UIQuickWallSection(InitialShape(type));
                case CSModelType.EncasedRectangle:
                    return new UIQuickEncasedRectangleSection(InitialShape(type));
                case CSModelType.EncasedCircle:
                    return new UIQuickEncasedCircleSection(InitialShape(type));
                default:
                    throw new ArgumentOutOfRangeException(nameof(type), type, Core.Properties.Resources.AddedANewEnumValue);
            }
        }

        /// <summary>
        /// Starting shape for each type. The encased types reuse RectangleShape and CircleShape,
        /// which matches what the angular and round editors they wrap assert.
        /// </summary>
        private static BaseParametricShape InitialShape(CSModelType type)
        {
            switch (type)
            {
                case CSModelType.Rectangle:
                    return new RectangleShape(16, 12);
                case CSModelType.Tee:
                    return new TeeShape(16, 24, 6, 12);
                case CSModelType.Spandrel:
                    return new SpandrelShape(16, 18, 12, 6);
                case CSModelType.Circle:
                    return new CircleShape(14);
                case CSModelType.Wall:
                    return new RectangleShape(10, 120);
                case CSModelType.EncasedRectangle:
                    return new RectangleShape(16, 16);
                case CSModelType.EncasedCircle:
                    return new CircleShape(20);
                default:
                    // ignore the error but provide a default
                    return new RectangleShape(16, 12);
            }
        }

        /// <summary>
        /// Returns the title text only; the constructor assigns it to Title.
        /// </summary>
        private static string SetWindowTitle(CSModelType type)
        {
            return "Quick Add " + type.GetNiceName();
        }

        #endregion

        #endregion

        #region Inner Classes

        /// <summary>
        /// Editor for rectangle, tee and spandrel sections. It wraps the parametric shape and keeps
        /// the bar layout in a BeamReinforcement and the cover in a ConcreteBeamCover. Every setter
        /// assigns the value returned by With, WithTop, WithBottom or WithSide back to these
        /// properties.
        /// </summary>
        private class UIQuickAngularSection : UIObject
        {
            /// <summary>
            /// Backing field for MetricSizes. The constructor writes it directly so that the
            /// starting US sizes are not run through a conversion.
            /// </summary>
            private bool mMetricSizes;

            /// <summary>
            /// Defaults: two top and two bottom continuous bars and one side bar, all REBAR_6, with
            /// stirrups included at REBAR_3 and the default beam cover.
            /// </summary>
            public UIQuickAngularSection(BaseParametricShape shape)
            {
                // ensure proper shape
                Debugging.AssertCondition(shape is RectangleShape || shape is TeeShape || shape is SpandrelShape, "unsupported shape in UIQuickAngularSection");
                UIShape = new UIParametricShape(shape);

                Reinforcement = BeamReinforcement.Empty
                    .With(BeamBarLocation.TopContinuous, 2, RebarSize.REBAR_6)
                    .With(BeamBarLocation.BottomContinuous, 2, RebarSize.REBAR_6)
                    .With(BeamBarLocation.Side, 1, RebarSize.REBAR_6)
                    ;

                Cover = ConcreteBeamCover.Default;
                StirrupSize = RebarSize.REBAR_3;
                IncludeStirrups = true;

                mMetricSizes = false;
            }

            #region Validation

            /// <summary>
            /// Builds the result from the current shape, bars and cover. The last argument is the
            /// stirrup diameter from Rebar.RebarDiameter, or 0 when IncludeStirrups is off, so a
            /// hidden StirrupSize has no effect.
            /// </summary>
            public QuickAngularShape ToImmutable()
            {
                return new QuickAngularShape(UIShape.Shape,
                    Reinforcement,
                    Cover,
                    IncludeStirrups ? Rebar.RebarDiameter(StirrupSize) : 0);
            }

            #endregion

            #region Properties

            /// <summary>
            /// Hidden from the inspector; it is edited through the Top, Bottom and Side Size and
            /// Count properties, which read and replace bar sets in it.
            /// </summary>
            [Browsable(false)]
            public BeamReinforcement Reinforcement { get; private set; }
            /// <summary>
            /// Hidden as well; the three cover properties below each replace it with the value
            /// returned by WithTop, WithBottom or WithSide.
            /// </summary>
            [Browsable(false)]
            public ConcreteBeamCover Cover { get; private set; }

            public UIParametricShape UIShape { get; }

            [Category("Reinforcement")]
            [BooleanText("Yes", "No")]
            [DisplayName("Use Metric Bars?")]
            [Description("Would you like to select from Metric reinforcement sizes?\r\nLength units are set globally by changing the Project Units.")]
            public bool MetricSizes
            {
                get => mMetricSizes;
                // The flag is stored first because EnumConverter reads it to choose which size
                // list the inspector offers. After that, every current bar size is converted
                // through Rebar.ClosestMetricRebar or Rebar.ClosestUSRebar. Setting the same value
                // again runs the conversion again.
                set
                {
                    mMetricSizes = value;
                    if (mMetricSizes)
                        ToggleRebarSizes(Rebar.ClosestMetricRebar);
                    else
                        ToggleRebarSizes(Rebar.ClosestUSRebar);
                }
            }
            [Category("Reinforcement")]
            [DisplayName("Include Stirrups?")]
            [BooleanText("Yes", "No")]
            [Description("Should a stirrup be included when laying out the reinforcement?")]
            public bool IncludeStirrups { get; set; }

            /// <summary>
            /// Each Size and Count pair reads and writes one bar location of Reinforcement through
            /// GetSize, SetSize, GetCount and SetCount.
            /// </summary>
            [Category("Top Reinforcement")]
            [Description("Rebar size of the top reinforcing.")]
            [DisplayName("Size")]
            public RebarSize TopSize
            {
                get => GetSize(BeamBarLocation.TopContinuous);
                set => SetSize(BeamBarLocation.TopContinuous, value);
            }
            [Category("Top Reinforcement")]
            [IntValueRange(0)]
            [DisplayName("Count")]
            [Description("Number of rebar in the top of the section.")]
            public int TopCount
            {
                get => GetCount(BeamBarLocation.TopContinuous);
                set => SetCount(BeamBarLocation.TopContinuous, value);
            }

            [Category("Bottom Reinforcement")]
            [Description("Rebar size of the bottom reinforcing.")]
            [DisplayName("Size")]
            public RebarSize BottomSize
            {
                get => GetSize(BeamBarLocation.BottomContinuous);
                set => SetSize(BeamBarLocation.BottomContinuous, value);
            }
            [Category("Bottom Reinforcement")]
            [IntValueRange(0)]
            [DisplayName("Count")]
            [Description("Number of rebar in the bottom of the section.")]
            public int BottomCount
            {
                get => GetCount(BeamBarLocation.BottomContinuous);
                set => SetCount(BeamBarLocation.BottomContinuous, value);
            }

            [Category("Side Reinforcement")]
            [Description("Rebar size of the side reinforcing.")]
            [DisplayName("Size")]
            public RebarSize SideSize
            {
                get => GetSize(BeamBarLocation.Side);
                set => SetSize(BeamBarLocation.Side, value);
            }
            [Category("Side Reinforcement")]
            [IntValueRange(0)]
            [DisplayName("Count")]
            [Description("Number of rebar in EACH side of the section.")]
            public int SideCount
            {
                get => GetCount(BeamBarLocation.Side);
                set => SetCount(BeamBarLocation.Side, value);
            }

            /// <summary>
            /// Hidden by Visible whenever IncludeStirrups is false. Its value is kept, but
            /// ToImmutable then ignores it.
            /// </summary>
            [Category("Stirrups")]
            [DisplayName("Size")]
            [Description("The rebar size of the stirrup reinforcement.")]
            public RebarSize StirrupSize { get; set; }

            /// <summary>
            /// Setting one face replaces Cover with the result of WithTop, and the other faces are
            /// taken from the current Cover.
            /// </summary>
            [Category("Cover")]
            [DisplayName("Top")]
            [Description("Clear distance between the top of the section and the stirrups.")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            public double TopCover
            {
                get => Cover.Top;
                set => Cover = Cover.WithTop(value);
            }
            [Category("Cover")]
            [DisplayName("Bottom")]
            [Description("Clear distance between the bottom of the section and the stirrups.")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            public double BottomCover
            {
                get => Cover.Bottom;
                set => Cover = Cover.WithBottom(value);
            }
            [Category("Cover")]
            [DisplayName("Side")]
            [Description("Clear distance between the side of the section and the stirrups.")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            public double SideCover
            {
                get => Cover.Side;
                set => Cover = Cover.WithSide(value);
            }
            #endregion

            #region Converters

            /// <summary>
            /// Supplies the enum list for any property whose lower-cased name contains "size",
            /// which here means TopSize, BottomSize, SideSize and StirrupSize. It offers the metric
            /// or imperial map according to MetricSizes, and other names fall back to the base
            /// class.
            /// </summary>
            public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
            {
                if (propertyName.ToLower().Contains("size"))
                    return MetricSizes
                        ? Rebar.MetricSizeMap
                        : Rebar.ImperialSizeMap;
                return base.EnumConverter(propertyName);
            }
            #endregion

            #region Overrides

            /// <summary>
            /// The StirrupSize row is shown only while IncludeStirrups is true; every other row
            /// follows the base rule.
            /// </summary>
            public override bool Visible(string propertyName, string categoryName)
            {
                if (propertyName == nameof(StirrupSize))
                    return IncludeStirrups;
                return base.Visible(propertyName, categoryName);
            }
            #endregion

            #region Helpers

            /// <summary>
            /// The size and count helpers all go through GetSet, which reads the bar set for one
            /// location from Reinforcement.
            /// </summary>
            private RebarSize GetSize(BeamBarLocation location)
            {
                return GetSet(location).Size;
            }

            /// <summary>
            /// Keeps the current count and swaps in the new size. For example, with 2 top bars of
            /// REBAR_6, setting TopSize to REBAR_8 gives 2 top bars of REBAR_8.
            /// </summary>
            private void SetSize(BeamBarLocation location, RebarSize size)
            {
                Reinforcement = Reinforcement.With(location,
                    GetCount(location), size);
            }

            private int GetCount(BeamBarLocation location)
            {
                return GetSet(location).Count;
            }

            /// <summary>
            /// Mirror of SetSize: it keeps the size at that location and swaps in the new count.
            /// </summary>
            private void SetCount(BeamBarLocation location, int count)
            {
                Reinforcement = Reinforcement.With(location,
                    count, GetSize(location));
            }

            private RebarSet GetSet(BeamBarLocation location)
            {
                return Reinforcement.BarSet(location);
            }

            /// <summary>
            /// All three converted sizes are read before any SetSize call, and the stirrup size is
            /// converted too. Counts stay as they were, because SetSize reuses the existing count.
            /// </summary>
            private void ToggleRebarSizes(Func<RebarSize, RebarSize> convert)
            {
                var topSize = convert(TopSize);
                var bottomSize = convert(BottomSize);
                var sideSize = convert(SideSize);

                SetSize(BeamBarLocation.TopContinuous, topSize);
                SetSize(BeamBarLocation.BottomContinuous, bottomSize);
                SetSize(BeamBarLocation.Side, sideSize);
                StirrupSize = convert(StirrupSize);
            }

            #endregion
        }

        /// <summary>
        /// Editor for circular sections. It holds one set of bars, described by a single Size and
        /// Count, one Cover value and an optional confinement tie size.
        /// </summary>
        private class UIQuickRoundSection : UIObject
        {
            private bool mMetricSizes;

            /// <summary>
            /// Defaults: five REBAR_6 bars, a cover of 1.5, and ties included at REBAR_3.
            /// </summary>
            public UIQuickRoundSection(BaseParametricShape shape)
            {
                Debugging.AssertCondition(shape is CircleShape,
                    "shape sent to UIQuickRoundSection");
                Section = new UIParametricShape(shape);
                mMetricSizes = false;
                IncludeStirrups = true;
                Size = RebarSize.REBAR_6;
                Count = 5;
                Cover = 1.5;
                StirrupSize = RebarSize.REBAR_3;
            }

            #region Validation

            /// <summary>
            /// The shape is cast to CircleShape, as the constructor asserts. The tie diameter is 0
            /// when IncludeStirrups is off.
            /// </summary>
            public QuickRoundShape ToImmutable()
            {
                return new QuickRoundShape((Section.Shape as CircleShape)!,
                    Size,
                    Count,
                    Cover,
                    IncludeStirrups ? Rebar.RebarDiameter(StirrupSize) : 0);
            }

            #endregion

            #region Properties

            public UIParametricShape Section { get; }

            [DisplayName("Use Metric Bars?")]
            [Category("Reinforcement")]
            [Description("Would you like to select from Metric reinforcement sizes?\r\nLength units are set globally by changing the Project Units.")]
            [BooleanText("Yes", "No")]
            public bool MetricSizes
            {
                get => mMetricSizes;
                // Stores the flag first, because EnumConverter reads it, then converts Size and
                // StirrupSize through ToggleRebarSizes.
                set
                {
                    mMetricSizes = value;
                    if (mMetricSizes)
                        ToggleRebarSizes(Rebar.ClosestMetricRebar);
                    else
                        ToggleRebarSizes(Rebar.ClosestUSRebar);
                }
            }
            [Category("Reinforcement")]
            [DisplayName("Include Stirrups?")]
            [BooleanText("Yes", "No")]
            [Description("Should a confinement tie be included when laying out the reinforcement?")]
            public bool IncludeStirrups { get; set; }

            [Category("Reinforcement")]
            [Description("Rebar size of the section reinforcement.")]
            [DisplayName("Size")]
            public RebarSize Size { get; set; }
            [Category("Reinforcement")]
            [IntValueRange(0)]
            [DisplayName("Count")]
            [Description("Number of rebar in the section.")]
            public int Count { get; set; }
            [Category("Reinforcement")]
            [DisplayName("Cover")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            [Description("Clear distance between the section and the stirrups.")]
            public double Cover { get; set; }

            [Category("Reinforcement")]
            [DisplayName("Confinement Size")]
            [Description("The rebar size of the confining reinforcement")]
            public RebarSize StirrupSize { get; set; }

            #endregion

            #region Converters

            /// <summary>
            /// The lower-cased name test matches Size and StirrupSize, so both rows draw from the
            /// metric or imperial map according to MetricSizes.
            /// </summary>
            public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
            {
                if (propertyName.ToLower().Contains("size"))
                    return MetricSizes
                        ? Rebar.MetricSizeMap
                        : Rebar.ImperialSizeMap;
                return base.EnumConverter(propertyName);
            }
            #endregion

            #region Overrides

            /// <summary>
            /// The confinement size row shows only while IncludeStirrups is true.
            /// </summary>
            public override bool Visible(string propertyName, string categoryName)
            {
                if (propertyName == nameof(StirrupSize))
                    return IncludeStirrups;
                return base.Visible(propertyName, categoryName);
            }
            #endregion

            #region Helpers

            private void ToggleRebarSizes(Func<RebarSize, RebarSize> convert)
            {
                Size = convert(Size);
                StirrupSize = convert(StirrupSize);
            }

            #endregion
        }

        /// <summary>
        /// Editor for walls. The dimensions are plain Length and Thickness values rather than a
        /// wrapped shape. Bars are laid out by size, maximum spacing and end distance, in one mat
        /// or two.
        /// </summary>
        private class UIQuickWallSection : UIObject
        {
            /// <summary>
            /// Backing field for SingleLayer. Its setter also changes CenterMat, so the constructor
            /// writes the field directly and sets CenterMat on its own.
            /// </summary>
            private bool mSingleLayer;
            private bool mMetricSizes;

            /// <summary>
            /// Length and Thickness are read once from the seed shape's Width and Depth; later
            /// edits change only these properties and leave the seed shape alone. Defaults: one
            /// centered mat of REBAR_6 at spacing 12, end distance 3 and cover 0.
            /// </summary>
            public UIQuickWallSection(BaseParametricShape shape)
            {
                Debugging.AssertCondition(shape is RectangleShape,
                    "shape sent to UIQuickWallSection");

                mMetricSizes = false;
                mSingleLayer = true;

                CenterMat = true;
                Length = shape.Width;
                Thickness = shape.Depth;

                Size = RebarSize.REBAR_6;
                Spacing = 12;
                EndDistance = 3;
                
                Cover = 0;
            }

            #region Validation

            /// <summary>
            /// A new RectangleShape is built with Thickness first and Length second. Cover is
            /// passed as 0 whenever CenterMat is true, so a cover value kept while the bars are
            /// centered is ignored.
            /// </summary>
            public QuickWallShape ToImmutable()
            {
                return new QuickWallShape(new RectangleShape(Thickness, Length), Size,
                    Spacing, EndDistance, SingleLayer, CenterMat,
                    CenterMat ? 0 : Cover);
            }

            #endregion

            #region Properties

            /// <summary>
            /// The Units attribute limits the value to a specified range of 12 to 1200.
            /// </summary>
            [Category("Dimensions")]
            [Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.SPECIFIED_RANGE, 12, 1200)]
            [DisplayName("Length")]
            [Description("The length of the wall.")]
            public double Length { get; set; }

            [Category("Dimensions")]
            [DisplayName("Thickness")]
            [Description("The thickness of the wall.")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            public double Thickness { get; set; }

            [Category("Reinforcement")]
            [DisplayName("Use Metric Bars?")]
            [BooleanText("Yes", "No")]
            [Description("Would you like to select from Metric reinforcement sizes?\r\nLength units are set globally by changing the Project Units.")]
            public bool MetricSizes
            {
                get => mMetricSizes;
                set
                {
                    mMetricSizes = value;
                    if (mMetricSizes)
                        ToggleRebarSizes(Rebar.ClosestMetricRebar);
                    else
                        ToggleRebarSizes(Rebar.ClosestUSRebar);
                }
            }
            [Category("Reinforcement")]
            [Description("Size of the reinforcement.")]
            [DisplayName("Size")]
            public RebarSize Size { get; set; }
            [Category("Reinforcement")]
            [DisplayName("Max Spacing")]
            [Description("The maximum spacing of the reinforcement.")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            public double Spacing { get; set; }
            [Category("Reinforcement")]
            [DisplayName("End Distance")]
            [Description("The distance from the ends of the wall the first and last bar should be placed.")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            public double EndDistance { get; set; }

            /// <summary>
            /// True means a single mat, shown as "Single" and "Double". Setting it also copies the
            /// value to CenterMat, so choosing single turns centering on and choosing double turns
            /// it off.
            /// </summary>
            [Category("Reinforcement")]
            [DisplayName("Configuration")]
            [Description("Is the reinforcement in single or double mat configuration.")]
            [BooleanText("Single", "Double")]
            public bool SingleLayer
            {
                get => mSingleLayer;
                set
                {
                    mSingleLayer = value;
                    CenterMat = value;
                }
            }
            /// <summary>
            /// Visible only for a single mat. For a double mat it stays false, because the
            /// SingleLayer setter set it that way.
            /// </summary>
            [Category("Reinforcement")]
            [BooleanText("Yes", "No")]
            [DisplayName("Center Bars?")]
            [Description("Should the reinforcement be centered in the wall?")]
            public bool CenterMat { get; set; }
            /// <summary>
            /// Shown only when the bars are not centered; otherwise ToImmutable passes 0 in its
            /// place.
            /// </summary>
            [Category("Reinforcement")]
            [DisplayName("Cover")]
            [Description("Clear distance between the wall face and the bars.\r\nFor a double layer, cover is measured from both faces of the wall.\r\nFor a single layer, cover is measured from the +Y face of the wall.")]
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
            public double Cover { get; set; }

            #endregion

            #region Converters

            /// <summary>
            /// This editor matches the exact name Size, its only size property, rather than any
            /// name containing "size".
            /// </summary>
            public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
            {
                if (propertyName == nameof(Size))
                    return MetricSizes 
                        ? Rebar.MetricSizeMap
                        : Rebar.ImperialSizeMap;
                return base.EnumConverter(propertyName);
            }
            #endregion

            #region Overrides

            /// <summary>
            /// Visibility by configuration: a single centered mat shows CenterMat and hides Cover;
            /// a single uncentered mat shows both; a double mat hides CenterMat and shows Cover.
            /// </summary>
            public override bool Visible(string propertyName, string categoryName)
            {
                if (propertyName == nameof(CenterMat))
                    return SingleLayer;
                if (propertyName == nameof(Cover))
                    return !SingleLayer || !CenterMat;
                return base.Visible(propertyName, categoryName);
            }

            #endregion

            #region Helpers

            private void ToggleRebarSizes(Func<RebarSize, RebarSize> convert)
            {
                Size = convert(Size);
            }

            #endregion
        }

        /// <summary>
        /// Encased rectangle editor. It pairs an angular editor for the concrete rectangle and its
        /// supplemental bars with an encased-shape chooser, and ToImmutable combines the two
        /// results.
        /// </summary>
        private class UIQuickEncasedRectangleSection : UIObject
        {
            public UIQuickEncasedRectangleSection(BaseParametricShape shape)
            {
                Debugging.AssertCondition(shape is RectangleShape,
                    "unsupported shape in UIQuickEncasedRectangleSection");
                // The same rectangle seeds the angular editor, so that editor's bar, cover and
                // stirrup defaults apply here too.
                UISupplementalReinforcement = new UIQuickAngularSection(shape);
                UIEncasedSection = new UIEncasedSection();
            }

            #region Validation

            public QuickEncasedRectangleShape ToImmutable()
            {
                return new QuickEncasedRectangleShape(UISupplementalReinforcement.ToImmutable(),
                    UIEncasedSection.ToImmutable());
            }

            #endregion

            #region Properties

            public UIEncasedSection UIEncasedSection { get; set; }
            public UIQuickAngularSection UISupplementalReinforcement { get; }

            #endregion

            #region Overrides

            /// <summary>
            /// Gives the encased chooser the first chance to open its picker for the property, then
            /// calls the base handler as well; both run for every property name.
            /// </summary>
            public override void ShowDialog(string propertyName)
            {
                UIEncasedSection.ShowDialog(propertyName);
                base.ShowDialog(propertyName);
            }

            #endregion
        }

        /// <summary>
        /// Circle counterpart: a round editor for the outer section and its bars, plus the same
        /// encased-shape chooser.
        /// </summary>
        private class UIQuickEncasedCircleSection : UIObject
        {
            public UIQuickEncasedCircleSection(BaseParametricShape shape)
            {
                Debugging.AssertCondition(shape is CircleShape,
                    "unsupported shape in UIQuickEncasedCircleSection");
                UIBoundary = new UIQuickRoundSection(shape);
                UIEncasedSection = new UIEncasedSection();
            }

            #region Validation

            public QuickEncasedCircleShape ToImmutable()
            {
                return new QuickEncasedCircleShape(UIBoundary.ToImmutable(),
                    UIEncasedSection.ToImmutable());
            }

            #endregion

            #region Properties

            public UIEncasedSection UIEncasedSection { get; }
            public UIQuickRoundSection UIBoundary { get; }

            #endregion

            #region Overrides

            /// <summary>
            /// Same forwarding as the rectangle version: the encased chooser runs first, then the
            /// base handler.
            /// </summary>
            public override void ShowDialog(string propertyName)
            {
                UIEncasedSection.ShowDialog(propertyName);
                base.ShowDialog(propertyName);
            }

            #endregion
        }

        /// <summary>
        /// Chooser for the shape encased in the section. It keeps a database shape and a parametric
        /// shape at the same time. EncasedSource decides which one ToImmutable uses and which name
        /// row is visible, so switching source keeps the other choice.
        /// </summary>
        private class UIEncasedSection : UIObject
        {
            private DB_Base mEncasedDatabase;
            private BaseParametricShape mEncasedParametric;

            public UIEncasedSection()
            {
                // Looks up the shape named "W10X49" and falls back to DB_IShape.Default when the
                // lookup returns null. The parametric choice starts as a new IShape.
                mEncasedDatabase = ShapeDatabase.DB.FindShape("W10X49") ?? DB_IShape.Default;
                mEncasedParametric = new IShape();
                // Starts on the database source when a database shape is present, and on the
                // standard parametric source otherwise.
                EncasedSource = mEncasedDatabase != null ? ShapeSource.DatabaseShape : ShapeSource.StandardParametric;
            }

            #region Validation

            /// <summary>
            /// Wraps whichever shape EncasedSource selects; both fields are used through ISection.
            /// </summary>
            public ReinforcementSection ToImmutable()
            {
                ISection section = EncasedSource == ShapeSource.DatabaseShape
                    ? mEncasedDatabase
                    : mEncasedParametric;
                return new ReinforcementSection(section);
            }

            #endregion

            #region Properties

            [DisplayName("Source")]
            [Category("Encased Shape")]
            [Description("The source for the encased shape.")]
            public ShapeSource EncasedSource { get; set; }

            /// <summary>
            /// Read-only name marked DialogControl. ShowDialog below handles a request for this row
            /// by opening the database picker.
            /// </summary>
            [Category("Encased Shape")]
            [DisplayName("Section")]
            [DialogControl]
            [Description("The shape to use for the encased reinforcement.")]
            public string EncasedDatabaseName => mEncasedDatabase.SectionName;

            /// <summary>
            /// Parametric counterpart of the database name row; ShowDialog opens ParametricDialog
            /// for it.
            /// </summary>
            [Category("Encased Shape")]
            [DisplayName("Section")]
            [DialogControl]
            [Description("The shape to use for the encased reinforcement.")]
            public string EncasedParametricName => mEncasedParametric.SectionName;

            /// <summary>
            /// Built once on first use and shared by all instances. It holds the source values from
            /// DBAndParametricOnly, each labelled by Name().
            /// </summary>
            private static readonly Lazy<IReadOnlyDictionary<string, Enum>> mSourceMap = 
                MakeLazyMap(ShapeSourceExtensions.DBAndParametricOnly, static s => s.Name());

            #endregion

            #region Converters

            /// <summary>
            /// The Source row offers only the entries in mSourceMap.
            /// </summary>
            public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
            {
                if (propertyName == nameof(EncasedSource))
                    return mSourceMap.Value;
                return base.EnumConverter(propertyName);
            }
            #endregion

            #region Overrides

            /// <summary>
            /// Only the name row for the active source is visible, so the two rows that share the
            /// display name Section never appear together.
            /// </summary>
            public override bool Visible(string propertyName, string categoryName)
            {
                if (propertyName == nameof(EncasedDatabaseName))
                    return EncasedSource == ShapeSource.DatabaseShape;
                if (propertyName == nameof(EncasedParametricName))
                    return EncasedSource == ShapeSource.StandardParametric;
                return base.Visible(propertyName, categoryName);
            }

            /// <summary>
            /// Opens the matching picker for a name row. A non-null return replaces the stored
            /// shape and a null return keeps it. The early returns mean the base handler runs only
            /// for other property names.
            /// </summary>
            public override void ShowDialog(string propertyName)
            {
                if (propertyName == nameof(EncasedDatabaseName))
                {
                    var s = MainWindow
                        .ShowReinforcementDB(mEncasedDatabase);
                    if (s != null)
                        mEncasedDatabase = s;
                    return;
                }

                if (propertyName == nameof(EncasedParametricName))
                {
                    var s = ParametricDialog.ShowShapeDialog(mEncasedParametric);
                    if (s != null)
                        mEncasedParametric = s;
                    return;
                }

                base.ShowDialog(propertyName);
            }
            #endregion
        }

        #endregion
    }
}
