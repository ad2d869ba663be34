using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Design.Members.Concrete;
using IXRARIX.UI.Inspector;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using CS = IXRARIX.ConcreteSection.Management.CS;

namespace IXRARIX.ConcreteSection.Dialogs
{
    /// <summary>
    /// A dialog to get the info required to copy bars into a given space
    /// </summary>
    public partial class ReinforcementGroupDialog 
    {
        /// <summary>
        /// Different types of copy methods that have different associated data
        /// </summary>
        public enum CopyMethod
        {
            /// <summary>
            /// Represents a rectangular grid of rebar
            /// </summary>
            RectangularPattern,

            /// <summary>
            /// Represents a circular grid of rebar
            /// </summary>
            CircularPattern,

            /// <summary>
            /// Represents a line of bar
            /// </summary>
            LinearPattern,

            /// <summary>
            /// Represents the copy for a regular, inscribed shape of bar
            /// </summary>
            CircleShape,

            /// <summary>
            /// Represents the copy for a regular shape with equally spaced bar
            /// </summary>
            RectangleShape
        }

        #region Copy Method Specific Data

        /// <summary>
        /// Inspector object that holds the chosen copy method and rebuilds the matching copy data
        /// whenever the method changes.
        /// </summary>
        private class ReinforcementCopyBuilder : UIObject
        {
            private CopyMethod mMethod = CopyMethod.LinearPattern;
            private readonly Area mSingleOrSelectedArea;

            /// <summary>
            /// Creates a new one
            /// </summary>
            public ReinforcementCopyBuilder()
            {
                // Exactly one area is used even if it isn't selected; otherwise the first selected
                // area is used, and this stays null when none is selected.
                mSingleOrSelectedArea = CS.Controller.Project.Model.Areas.Count == 1
                                            ? CS.Controller.Project.Model.Areas.FirstOrDefault()
                                            : CS.Controller.Project.Model.Areas.FirstOrDefault(a => a.IsSelected);

                // CopyInfo must be non-null from the start, because SetCopyInfo reads its bar size
                // and metric flag when the method changes.
                CopyInfo = GetUICopyInfo(RebarSize.REBAR_8, false); //We need a valid UI object to have the UI Controls built properly
            }

            private UIBaseCopyReinforcement GetUICopyInfo(RebarSize initial, bool useMetric)
            {
                switch (mMethod)
                {
                    case CopyMethod.RectangularPattern:
                        return new UIRectangularGridCopyReinforcement(initial, useMetric);

                    case CopyMethod.CircularPattern:
                        return new UICircularCopyReinforcement(initial, useMetric);

                    case CopyMethod.LinearPattern:
                        return new UILinearCopyReinforcement(initial, useMetric);

                    // Both shape methods share one data type, built from the area found in the
                    // constructor.
                    case CopyMethod.CircleShape:
                    case CopyMethod.RectangleShape:
                        return new UIRegularShapeCopyReinforcement(mSingleOrSelectedArea, initial, useMetric);

                    default:
                        throw new ArgumentOutOfRangeException("CopyMethod", mMethod, Core.Properties.Resources.AddedANewEnumValue);
                }
            }

            /// <summary>
            /// Gets or sets the specific copy method that is currently being used.
            /// </summary>
            [Category("Bar Pattern")]
            [Description("Choose what pattern you would like to use for the reinforcement copy.")]
            [DisplayName("Copy Method")]
            public CopyMethod Method
            {
                get { return mMethod; }
                set
                {
                    // Setting the same method again does nothing, so the user's current entries
                    // are kept.
                    if (mMethod != value)
                    {
                        mMethod = value;
                        SetCopyInfo();
                    }
                }
            }

            /// <summary>
            /// The actual copy information that is used
            /// </summary>
            public UIBaseCopyReinforcement CopyInfo { get; private set; }

            private void SetCopyInfo()
            {
                // Only the bar size and the metric flag carry over to the new method; every other
                // entry starts from its defaults.
                CopyInfo = GetUICopyInfo(CopyInfo.BarSize, CopyInfo.MetricSizes);

                // Each copy data type shows different properties, so the inspector's categories
                // must be rebuilt.
                InvalidateCategories();
            }

            public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
            {
                if (propertyName == nameof(Method))
                {
                    var methods = new Dictionary<string, Enum>
                    {
                        { "Linear Bars", CopyMethod.LinearPattern },
                        { "Rectangular Grid", CopyMethod.RectangularPattern },
                        { "Circular Pattern", CopyMethod.CircularPattern }
                    };

                    // Shape options are offered only when an area was found. Rectangles and
                    // equal-sided polygons both map to RectangleShape, under different labels.
                    switch (mSingleOrSelectedArea?.Type)
                    {
                        case Area.AreaType.Rectangle:
                            methods.Add("Rectangle Shape w/ Face Bars", CopyMethod.RectangleShape);
                            break;

                        case Area.AreaType.EqualSidedPolygon:
                            methods.Add("Polygon Shape w/ Face Bars", CopyMethod.RectangleShape);
                            break;

                        case Area.AreaType.Circle:
                            methods.Add("Circular Shape w/ Circular Pattern", CopyMethod.CircleShape);
                            break;

                        // With no area, or another area type, only the three pattern methods are
                        // offered.
                        case null:
                        default:
                            break;
                    }

                    return methods;
                }

                return base.EnumConverter(propertyName);
            }
        }
        #endregion

        private ReinforcementGroupDialog()
        {
            Owner = Application.Current.MainWindow!;
            DataContext = this;
            InitializeComponent();
            // This must run after InitializeComponent, which creates mInspector.
            mInspector.Inspector = new SingleInspector<ReinforcementCopyBuilder>(new ReinforcementCopyBuilder());
        }

        private Return<ReinforcementCopyResult> GetResult()
        {
            // Returns null if the inspector no longer holds this builder.
            return (mInspector.Inspector as SingleInspector<ReinforcementCopyBuilder>)?.Single.CopyInfo.GetCopyResult();
        }

        /// <summary>
        /// Gets results from the dialog.  If the dialog is closed with cancel it will return a null object.
        /// </summary>
        public static ReinforcementCopyResult Display()
        {
            ReinforcementGroupDialog dlg = new ReinforcementGroupDialog();

            bool? result = dlg.ShowDialog();

            // The result is built again from the inspector values that OnOK already checked. Any
            // outcome other than true, including closing the window, returns null.
            return result == true ? dlg.GetResult() : null;
        }

        private void OnOK(object sender, RoutedEventArgs e)
        {
            Return<ReinforcementCopyResult> result = GetResult();

            // An error shows a warning and keeps the dialog open so the user can correct the
            // values.
            if (result.Error != null)
            {
                MessageBoxLink.ShowWarning(result.Error, Product.Information.Name);
                return;
            }

            DialogResult = true;
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }
    }
}
