using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using Gigasoft.ProEssentials.Enums;

using IXRARIX.Data;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.ConcreteSection.Controls;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Graphics.Views;
using ETUnit = IXRARIX.Core.Units.ETUnit;
using Results = IXRARIX.ConcreteSection.Data.Results;

namespace IXRARIX.ConcreteSection.Filters
{
    /// <summary>
    /// This class handles the settings for all the interaction graphs instance in the application.
    /// </summary>
    public class InteractionGraphFilter : UIObject
    {
        /// <summary>
        /// The singleton instance for this controller.
        /// </summary>
        private static readonly InteractionGraphFilter mInstance = new InteractionGraphFilter();

        /// <summary>
        /// The singleton instance for this controller.
        /// </summary>
        [Browsable(false)]
        public static InteractionGraphFilter Filter { get { return mInstance; } }

        /// <summary>
        /// The map linking the C# grid lines enum to the native ProE description.
        /// </summary>
        private Dictionary<string, Enum> mGridLinesMap ;

        /// <summary>
        /// The map linking the C# ProE graph shadow enum to the native ProE description.
        /// </summary>
        private Dictionary<string, Enum> mPlotShadowMap;

        /// <summary>
        /// The constructor that sets up the enumeration map for the static model setting object instance.
        /// </summary>
        public InteractionGraphFilter()
        {
            mGridLinesMap = new Dictionary<string, Enum>()
            {
                { "Thin", GridStyle.Thin},{ "Thick", GridStyle.Thick},{ "Dotted", GridStyle.Dotted},{ "Dashed", GridStyle.Dashed},
            };

            mPlotShadowMap = new Dictionary<string, Enum>()
            {
                { "None", DataShadows.None}, { "Shadow", DataShadows.Shadows}, { "3D", DataShadows.ThreeDimensional},
            };
        }

        /// <summary>
        /// Resolves the plot in the active tab each time it is read; null when there is no main
        /// window, no selected tab or an active view type without a plot, so every setting below
        /// becomes a no-op.
        /// </summary>
        private ICSPlot View
        {
            get
            {
                var main = Application.Current?.MainWindow as MainWindow;
                if (main == null) return null;
                var tabs = main.TabbedWindowFrame;
                if (tabs == null || tabs.SelectedIndex < 0) return null;

                switch (tabs.ActiveViewType)
                {
                    case CSGraphicMode.ResultsDiagram: return tabs.MomentResultsDiagramView;
                    case CSGraphicMode.MomentXDiagram: return tabs.MomentXGraphView;
                    case CSGraphicMode.MomentYDiagram: return tabs.MomentYGraphView;
                    case CSGraphicMode.BendingDiagram: return tabs.BendingGraphView;
                    case CSGraphicMode.SurfaceDiagram: return tabs.SurfaceGraphView;
                }
                return null;
            }
        }

        /// <summary>
        /// How far the P-MX plane is offset from the origin in the MY direction.
        /// </summary>
        [Description("How far the P-MX plane is offset from the origin in the MY direction.")]
        [Category("Offset")]
        [DisplayName("MY Offset")]
        [Units(ETUnit.MOMENT_UNIT)]
        public double OffsetMY
        {
            // NaN signals that no moment view is active and there is no offset to show.
            get
            {
                // All three offsets read and write the same Offset of the active moment view; the
                // one that is shown depends on the diagram type, so each maps to that view's
                // single plane offset.
                return (View as MomentView)?.Offset ?? double.NaN;
            }
            set
            {
                var view = View as MomentView;
                if (view != null)
                {
                    view.Offset = value;
                    OnPropertyChanged("OffsetMY");
                }
            }
        }

        /// <summary>
        /// How far the P-MY plane is offset from the origin in the MX direction.
        /// </summary>
        [Category("Offset")]
        [DisplayName("MX Offset")]
        [Units(ETUnit.MOMENT_UNIT)]
        [Description("How far the P-MY plane is offset from the origin in the MX direction.")]
        public double OffsetMX
        {
            get
            {
                return (View as MomentView)?.Offset ?? double.NaN;
            }
            set
            {
                var view = View as MomentView;
                if (view != null)
                {
                    view.Offset = value;
                    OnPropertyChanged("OffsetMX");
                }
            }
        }

        /// <summary>
        /// How far the MX-MY plane is offset from the origin in the P direction.
        /// </summary>
        [Description("How far the MX-MY plane is offset from the origin in the P direction.")]
        [Category("Offset")]
        [DisplayName("P Offset")]
        [Units(ETUnit.FORCE_UNIT)]
        public double OffsetP
        {
            get
            {
                return (View as MomentView)?.Offset ?? double.NaN;
            }
            set
            {
                var view = View as MomentView;
                if (view != null)
                {
                    view.Offset = value;
                    OnPropertyChanged("OffsetP");
                }
            }
        }

        /// <summary>
        /// Determines if the plot should show the fly by labels or not.
        /// </summary>
        [DisplayName("Fly-by Annotations")]
        [Category("Graph Details")]
        [Description("Show points coordinates when the mouse hovers over them?")]
        public bool ShowFlyBy
        {
            get
            {
                return (View as IFlyByPlot)?.FlyByLabels ?? true;
            }
            set
            {
                // Compares against the getter, which gives true without a fly-by plot, so setting
                // true then does nothing and no change event is raised.
                if (ShowFlyBy != value)
                {
                    var flyByPlot = View as IFlyByPlot;
                    if (flyByPlot != null)
                    {
                        flyByPlot.FlyByLabels = value;
                        OnPropertyChanged("ShowFlyBy");
                    }
                }
            }
        }

        /// <summary>
        /// Determines if the plot should show the demand points or not.
        /// </summary>
        [Category("Graph Details")]
        [Description("Should the demand locations be included in the plot?")]
        [DisplayName("Show Demands?")]
        public bool ShowDemands
        {
            get
            {
                return View?.PlotDemands ?? true;
            }
            set
            {
                // Change events are raised only when a view exists and the value really changes,
                // which keeps the property grid from looping on its own updates.
                if ((View != null) && (ShowDemands != value))
                {
                    View.PlotDemands = value;
                    OnPropertyChanged("ShowDemands");
                }
            }
        }

        /// <summary>
        /// Determines if the plot should draw a data point symbol to emphasize the exact location.
        /// </summary>
        [DisplayName("Data Points")]
        [Category("Graph Details")]
        [Description("Should individual data points have symbols displayed?")]
        public bool DataPoints
        {
            get
            {
                return View?.DataPoints ?? true;
            }
            set
            {
                if ((View != null) && (DataPoints != value))
                {
                    View.DataPoints = value;
                    OnPropertyChanged("DataPoints");
                }
            }
        }

        /// <summary>
        /// Determines what style grid lines that should be used, if any.
        /// </summary>
        [Description("What type of grid lines should be used?")]
        [DisplayName("Grid Lines")]
        [Category("Graph Details")]
        public GridStyle GridLines
        {
            get
            {
                // The fallbacks here and in the other getters are display defaults used when no
                // plot is active; nothing is written back.
                return View?.GridLines ?? GridStyle.Thin;
            }
            set
            {
                if ((View != null) && (GridLines != value))
                {
                    View.GridLines = value;
                    OnPropertyChanged("GridLines");
                }
            }
        }

        /// <summary>
        /// Determines what style of shadows to draw for plots.
        /// </summary>
        [DisplayName("Shadows")]
        [Category("Graph Details")]
        [Description("What type of shadows should be used?")]
        public DataShadows Shadows
        {
            get
            {
                return View?.Shadows ?? DataShadows.None;
            }
            set
            {
                if ((View != null) && (Shadows != value))
                {
                    View.Shadows = value;
                    OnPropertyChanged("Shadows");
                }
            }
        }

        /// <summary>
        /// Opens a dialog to customize details for the plot appearance.
        /// </summary>
        [Category("Graph Details")]
        [Description("Change specific graph format information like colors and fonts as well as the basic type of plot used.")]
        [DialogControl]
        [DisplayName("Details Dialog")]
        public string CustomizeDialog
        {
            get
            {
                // A fixed caption for the dialog button in the property grid; the property has no
                // setter and carries no setting.
                return "Customize";
            }
        }

        /// <summary>
        /// Opens the dialog to customize additional information for the plot if the property has a dialog button.
        /// </summary>
        public override void ShowDialog(string propertyName)
        {
            // The dialog opens only for the active view; with no view the request is passed to the
            // base handler alone.
            if (propertyName == "CustomizeDialog")
            {
                View?.DoCustomizeDialog();
            }

            base.ShowDialog(propertyName);
        }

        /// <summary>
        /// Converts a string into the correct alignment for the plot style.
        /// </summary>
        public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
        {
            // The map keys are the names shown to the user, and each maps to the plot library's
            // enum value; other properties get null, meaning no custom conversion.
            if (propertyName == "GridLines")
            {
                return mGridLinesMap;
            }
            else if (propertyName == "Shadows")
            {
                return mPlotShadowMap;
            }

            return null;
        }

        public override bool Visible(string propertyName, string categoryName)
        {
            // Shadows and data points are offered only for plots derived from PlotBase.
            if (propertyName == "Shadows" || propertyName == "DataPoints")
            {
                return View != null && View is IXRARIX.UI.Graphics.Plotting.PlotBase;
            }
            if (propertyName == "ShowFlyBy")
            {
                return View is IXRARIX.ConcreteSection.Graphics.Views.IFlyByPlot;
            }
            // Each offset is shown only for the diagram type whose plane it moves: MY offset for
            // MomentX, MX offset for MomentY and P offset for Bending.
            if (propertyName == "OffsetMY")
            {
                return (View as MomentView)?.Type == IXRARIX.ConcreteSection.Data.Results.DiagramType.MomentX;
            }
            if (propertyName == "OffsetMX")
            {
                return (View as MomentView)?.Type == IXRARIX.ConcreteSection.Data.Results.DiagramType.MomentY;
            }
            if (propertyName == "OffsetP")
            {
                return (View as MomentView)?.Type == IXRARIX.ConcreteSection.Data.Results.DiagramType.Bending;
            }

            // Properties with no rule here use the base visibility.
            return base.Visible(propertyName, categoryName);
        }
    }
}
