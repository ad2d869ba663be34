/*
 * Holds the display settings shared by the window filters and pushes each change to property
 * listeners and to a window through a replaceable change delegate. Each setter updates its field
 * only when the value differs, then calls OnFilterPropertyChanged, which raises the property
 * notification and hands a FilterChange to the delegate given to SetChangeDelegate. The title,
 * axes, fly-by and view-cube flags are static, so all filter instances share them, while drawing
 * quality, picture view, highlight and color mode belong to each instance. Write and Read store
 * these settings in a fixed order between version markers, and derived classes decide what passes
 * the name filter.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.UI.Filters;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Filters
{
    public abstract class BaseFilter : UIObject, IBaseFilter
    {
        #region Private Data

        /// <summary>
        /// Starts as a lambda that ignores its argument, so notifications raised before
        /// SetChangeDelegate do nothing instead of needing a null check.
        /// </summary>
        private Action<Change> mBroadCaster;

        /// <summary>
        /// Static, so a change made through any instance is seen by every filter.
        /// </summary>
        private static Boolean mShowProjectTitle;
        private static Boolean mShowAxes;
        /// <summary>
        /// Kept in step with mPictureView: true gives PICTURE_VIEW and false gives LINE_VIEW.
        /// </summary>
        private GraphicQuality mDrawingQuality;
        /// <summary>
        /// Derived classes can assign this directly, but such writes do not go through the
        /// PictureView setter, so mDrawingQuality and the notifications are left as they were.
        /// </summary>
        protected Boolean mPictureView;
        private static Boolean mFlyByTips;
        private static Boolean mViewCube;
        private Boolean mHighlightMode;

        /// <summary>
        /// The default constructor does not assign this, so a new filter holds the enum's default
        /// value until the copy constructor or Read sets it.
        /// </summary>
        private ColorMode mColorMode;

        protected const string NAME_FILTER_DESCRIPTION =
            "Enter a list of names or prefix values to show only those items \r\n" +
            "matching the prefix. Examples:\r\n" +
            "     A, B = Show if name starts with A or B\r\n" +
            "     !C, D = Hide if name starts with C or D\r\n" +
            "For full 'regular expression syntax' prefix with @";

        #endregion

        #region Converters
        /// <summary>
        /// Display text for each GraphicQuality value, returned by EnumConverter for
        /// DrawingQuality.
        /// </summary>
        protected static readonly Dictionary<String, Enum> mDrawingQualityConverter = new Dictionary<string, Enum>
        {
            { "Picture View", GraphicQuality.PICTURE_VIEW },
            { "Line Mode", GraphicQuality.LINE_VIEW }
        };

        private static readonly Dictionary<String, Enum> mColorModeConverter = new Dictionary<string, Enum>
        {
            { "Default Colors", ColorMode.Default_Colors },
            { "Named Colors", ColorMode.Name_Colors },
            { "Material Colors", ColorMode.Material_Colors }
        };
        #endregion

        #region Constructors

        /// <summary>
        /// New in-program window filter
        /// </summary>
        public BaseFilter()
        {
            mBroadCaster = x => { };

            mHighlightMode = false;

            // Each call to this constructor resets the shared static flags for all instances:
            // title hidden, axes shown, fly-by tips off and view cube on.
            mShowProjectTitle = false;
            mShowAxes = true;

            // The starting view comes from the stored preference, and the drawing quality is
            // derived from it so the two agree from the start.
            mPictureView = Preferences.ShowPictureView.BoolValue;

            if (mPictureView)
            {
                mDrawingQuality = GraphicQuality.PICTURE_VIEW;
            }
            else
            {
                mDrawingQuality = GraphicQuality.LINE_VIEW;
            }


            mFlyByTips = false;
            mViewCube = true;
        }

        /// <summary>
        /// New filter based on another
        /// </summary>
        /// <param name="f"></param>
        public BaseFilter(BaseFilter f)
        {
            // The copy gets a fresh no-op broadcaster rather than the source's delegate, so it
            // stays silent until SetChangeDelegate is called on it.
            mBroadCaster = x => { };

            mHighlightMode = f.mHighlightMode;

            mDrawingQuality = f.mDrawingQuality;
            mPictureView = f.mPictureView;
            mHighlightMode = f.mHighlightMode;
            mColorMode = f.mColorMode;
            //mViewCube is static...same...
        }


        #endregion

        #region Properties

        [Browsable(false)]
        public GraphicQuality DrawingQuality { get { return mDrawingQuality; } }

        #region Colors
        [Browsable(false)]
        public ColorMode ColorMode { get { return mColorMode; } }
        #endregion
        #endregion
        #region Required overrides

        [Browsable(false)]
        public bool HighLightViewMode => mHighlightMode;

        /// <summary>
        /// Supplies the display-text map for an enum property; any other name falls through to the
        /// base implementation.
        /// </summary>
        public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
        {
            if (propertyName == nameof(DrawingQuality))
            {
                return mDrawingQualityConverter;
            }
            // Matched by literal name, so renaming that property drops its color-mode text map.
            if (propertyName == "ModelObjectColors")
                return mColorModeConverter;

            return base.EnumConverter(propertyName);
        }
        #endregion

        #region Display Settings

        [Category("Window Options")]
        [DisplayName("Title")]
        [BooleanText("Shown", "Hidden")]
        [Description("Toggles the display of a descriptive title in the window. (This title is always shown when the window is printed.)")]
        public Boolean ShowProjectTitle
        {
            get { return mShowProjectTitle; }
            set
            {
                // The equality check stops repeated assignments of the same value from raising
                // notifications or broadcasting a change.
                if (mShowProjectTitle != value)
                {
                    mShowProjectTitle = value;
                    OnFilterPropertyChanged(nameof(ShowProjectTitle), null);
                }
            }
        }

        [Category("Window Options")]
        [DisplayName("Axes")]
        [BooleanText("Shown", "Hidden")]
        [Description("Toggles the display of the global coordinate axes.")]
        public Boolean ShowAxes
        {
            get { return mShowAxes; }
            set
            {
                if (mShowAxes != value)
                {
                    mShowAxes = value;
                    OnFilterPropertyChanged(nameof(ShowAxes), null);
                }
            }
        }

        [Category("Window Options")]
        [DisplayName("Picture View")]
        [BooleanText("Yes", "No")]
        [Description("Toggles between stick-figure (faster) or fully rendered (shows member shapes and orientations) views of the model.")]
        public Boolean PictureView
        {
            get { return mPictureView; }
            set
            {
                if (mPictureView != value)
                {
                    mPictureView = value;
                    OnFilterPropertyChanged("PictureView", null);

                    // Setting true, for example, raises PictureView, sets PICTURE_VIEW and then
                    // raises DrawingQuality, so listeners see two changes in that order.
                    if (value == true)
                    {
                        mDrawingQuality = GraphicQuality.PICTURE_VIEW;
                    }
                    else
                    {
                        mDrawingQuality = GraphicQuality.LINE_VIEW;
                    }
                    OnFilterPropertyChanged("DrawingQuality", null);
                }
            }
        }

        [Category("Window Options")]
        [DisplayName("Fly-by Information")]
        [BooleanText("On", "Off")]
        [Description("Toggle whether or not available information is shown when you hover the mouse\r\n" +
                     "over an object in the model. This information can be very helpful and quick for \r\n" +
                     "viewing model/result information, but it might get in your way sometimes.")]
        public Boolean FlyByTips
        {
            get { return mFlyByTips; }
            set
            {
                if (mFlyByTips != value)
                {
                    mFlyByTips = value;
                    OnFilterPropertyChanged(nameof(FlyByTips), null);
                }
            }
        }


        [Category("Window Options")]
        [DisplayName("View Cube")]
        [BooleanText("On", "Off")]
        [Description("Toggle whether or not the view cube is shown.  The view cube allows quick\r\n" +
                     "             orientation of the model but it might get in your way sometimes.")]
        public Boolean ViewCube
        {
            get { return mViewCube; }
            set
            {
                if (mViewCube != value)
                {
                    mViewCube = value;
                    OnFilterPropertyChanged(nameof(ViewCube), null);
                }
            }
        }
        #endregion

        #region Important Functions
        /// <summary>
        /// Replaces the no-op broadcaster after AssertObject checks the delegate; a later call
        /// replaces the earlier delegate.
        /// </summary>
        public void SetChangeDelegate(Action<Change> broadCastChange)
        {
            broadCastChange.AssertObject("change delegate sent to WindowFilter");
            mBroadCaster = broadCastChange;
        }
        /// <summary>
        /// Called by every setter here: it raises the ordinary property notification first, then
        /// sends a FilterChange naming the property and a type to the broadcaster.
        /// </summary>
        protected void OnFilterPropertyChanged(String propertyName, Type objectType = null)
        {
            OnPropertyChanged(propertyName);               // Changes the filter
            // With no type given, the runtime type is used, so a derived filter reports its own
            // class rather than BaseFilter.
            if (objectType == null)
                objectType = this.GetType();     // Get best object type for the filter
            mBroadCaster(new FilterChange(propertyName, objectType));    // Updates the window
        }

        /// <summary>
        /// Should the given object be shown to the user?
        /// </summary>
        /// <param name="dataObj"></param>
        /// <returns></returns>
        public virtual Boolean Visible(IBaseData dataObj)
        {
            // Name matching is the only test here; derived classes can override Visible to add
            // more.
            if (!PassesNameFilter(dataObj))
                return false;

            return true;
        }

        public abstract Boolean PassesNameFilter(IBaseData data);
        #endregion

        #region bin

        /// <summary>
        /// Layout: version marker, drawing quality as int, title, axes, picture view, highlight,
        /// fly-by, color mode as int, view cube, then the marker again. Read must consume the same
        /// fields in the same order.
        /// </summary>
        public virtual void Write(BinaryWriter stream)
        {
            stream.Write(20170622);

            //Window Settings
            stream.Write((int)mDrawingQuality);
            stream.Write(mShowProjectTitle);
            stream.Write(mShowAxes);
            stream.Write(mPictureView);
            stream.Write(mHighlightMode);
            stream.Write(mFlyByTips);
            stream.Write((int)mColorMode);
            stream.Write(mViewCube);

            stream.Write(20170622);
        }

        public virtual void Read(BinaryReader stream)
        {
            // The version returned here lets later steps handle older layouts.
            Int32 version = ReadFile.CheckVersion(stream, "VAFilter", 20170622);

            //Window Settings
            mDrawingQuality = (GraphicQuality)stream.ReadInt32();
            mShowProjectTitle = stream.ReadBoolean();
            mShowAxes = stream.ReadBoolean();
            mPictureView = stream.ReadBoolean();
            mHighlightMode = stream.ReadBoolean();
            mFlyByTips = stream.ReadBoolean();

            //Fix color issue
            if (version < 20160826)
            {
                // Files older than this version hold an extra block before the color mode: a count
                // is read and passed with the stream to ReadFile.EatTheStream, and its content is
                // not kept.
                Int32 num = stream.ReadInt32();

                ReadFile.EatTheStream(stream, num);
            }

            mColorMode = (ColorMode)stream.ReadInt32();

            mViewCube = stream.ReadBoolean();

            // The trailing marker written by Write is left for DoubleCheckVersion, which is given
            // the version read at the start.
            ReadFile.DoubleCheckVersion(stream, version);

            // Fields were assigned directly, without their setters, so one notification is raised
            // afterwards; by the property-changed convention an empty name stands for all
            // properties.
            OnFilterPropertyChanged("", null);
        }
        #endregion
    }
}
