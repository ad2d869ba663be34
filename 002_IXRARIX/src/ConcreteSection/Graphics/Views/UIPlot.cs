/*
 * Exposes the current plot view's chart settings as editable properties grouped under "Graph
 * Details". Each setting reads and writes straight through to CurrentView and raises a change
 * notification only when the value really changes. EnumConverter hands out the name-to-value maps
 * for the two enum settings. Visible hides Shadows and Data Points unless the view is a PlotBase.
 * ShowDialog opens the view's own customize dialog.
 */
using Gigasoft.ProEssentials.Enums;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.UI.Graphics.Plotting;
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace IXRARIX.ConcreteSection.Graphics.Views
{
    public class UIPlot : UIObject
    {
        private IPlotBase _CurrentView;

        private Dictionary<string, Enum> _GridStyle;
        private Dictionary<string, Enum> _Shadows;

        /// <summary>
        /// Hidden from the grid. Setting it raises no notification, so the displayed settings are
        /// not refreshed by this setter.
        /// </summary>
        [Browsable(false)]
        public IPlotBase CurrentView
        {
            get => _CurrentView;
            set { if (_CurrentView != value) _CurrentView = value; }
        }

        /// <summary>
        /// The value is just the property's own name; ShowDialog matches that name to open the
        /// view's dialog.
        /// </summary>
        [Category("Graph Details"), Description("Change specific graph format information like colors and fonts as well as the basic type of plot used."), DisplayName("Details Dialog"), DialogControl]
        public string CustomizeDialog => "CustomizeDialog";

        [Category("Graph Details"), Description("Should individual data points have symbols displayed?"), DisplayName("Data Points")]
        public bool DataPoints
        {
            // CurrentView must be set before these settings are read or written, since only
            // ShowDialog checks it for null.
            get => _CurrentView.DataPoints;
            set { if (_CurrentView.DataPoints != value) { _CurrentView.DataPoints = value; OnPropertyChanged("DataPoints"); } }
        }

        [Category("Graph Details"), Description("What type of grid lines should be used?"), DisplayName("Grid Lines")]
        public GridStyle GridLines
        {
            get => _CurrentView.GridLines;
            set { if (_CurrentView.GridLines == value) return; _CurrentView.GridLines = value; OnPropertyChanged("GridLines"); }
        }

        [Category("Graph Details"), Description("What type of shadows should be used?"), DisplayName("Shadows")]
        public DataShadows Shadows
        {
            get => _CurrentView.Shadows;
            set { if (_CurrentView.Shadows == value) return; _CurrentView.Shadows = value; OnPropertyChanged("Shadows"); }
        }

        [Category("Graph Details"), Description("Should key data points have their values displayed when the mouse hovers over them?"), DisplayName("Fly-by Annotations")]
        public bool Annotations
        {
            get => _CurrentView.Annotations;
            set { if (_CurrentView.Annotations == value) return; _CurrentView.Annotations = value; OnPropertyChanged("Annotations"); }
        }

        public override void ShowDialog(string propertyName)
        {
            if (propertyName == "CustomizeDialog" && _CurrentView != null) _CurrentView.DoCustomizeDialog();
        }

        public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
        {
            // Returns the maps held in _GridStyle or _Shadows; any other property gets null.
            if (propertyName == "GridLines") return _GridStyle;
            if (propertyName == "Shadows") return _Shadows;
            return null;
        }

        public override bool Visible(string propertyName, string categoryName)
        {
            // The is-test is also false when no view is set, so both settings stay hidden until a
            // PlotBase view is assigned.
            if (propertyName == "Shadows" || propertyName == "DataPoints") return _CurrentView is PlotBase;
            return base.Visible(propertyName, categoryName);
        }

        /// <summary>
        /// Only forwards to the base notification.
        /// </summary>
        protected override void OnPropertyChanged(string propertyName)
        {
            base.OnPropertyChanged(propertyName);
        }
    }
}
