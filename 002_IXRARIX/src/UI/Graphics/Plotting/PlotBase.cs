using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Gigasoft.ProEssentials;
using Gigasoft.ProEssentials.Enums;
using IXRARIX.Core.Units;
using IXRARIX.Data.Preferences;

namespace IXRARIX.UI.Graphics.Plotting
{
    /// <summary>
    /// The base of a 2D plot: a scientific graph control and the data a derived plot gathers for
    /// it (titles, an X array and one array per subset, with names and units, axis annotations
    /// and labelled points). The derived plot fills the data through SetTitles, SetupGraphCounts,
    /// SetDataPoints and the annotation setters, then hands it to the control itself.
    /// </summary>
    public abstract class PlotBase : UserControl, IPlotBase
    {
        #region Static Fields

        /// <summary>
        /// The value the control leaves out of the plot.
        /// </summary>
        public const double NULL_VALUE = -99999.0;

        /// <summary>
        /// Values this large are not real points.
        /// </summary>
        protected const double BIG = 1.0e20;

        /// <summary>
        /// The size of the axis annotation text, in the control's hundredths.
        /// </summary>
        protected const int DATATEXTSIZE = 85;

        private static readonly Color[] sSubsetColors = { Colors.Red, Colors.Blue, Colors.Green, Colors.DarkOrange, Colors.Purple };

        #endregion

        #region Private Data

        protected PesgoWpf Pesgo1;
        protected FontPreference mTitleFont;
        protected FontPreference mPlotDataFont;
        protected bool bResetting;

        protected int m_nSubGraphs;
        protected bool m_bMaxMinPlot;
        protected int m_nPointCount;
        protected double[] m_pXArray;
        protected string m_pXTitle = "";
        protected string m_pXUnit = "";
        protected double[][] m_pDataArray = new double[0][];
        protected string[] m_pDataTitles = new string[0];
        protected ETUnit[] m_pDataUnits = new ETUnit[0];
        protected double[] m_pDataRange = new double[0];
        protected double[] m_pDataMax = new double[0];

        protected string m_pMainTitle = "";
        protected string[] m_pSubTitles = new string[0];
        protected int m_nSubTitles;

        protected int m_nXAnnotations;
        protected double[] m_pXAnnotationLocations = new double[0];
        protected string[] m_pXAnnotations = new string[0];

        protected Tuple<double, double, string>[] m_PointAnnotations;
        protected Color mPointAnnotationColor = Colors.Blue;
        protected int m_nGraphAnnotations;
        protected bool m_bHaveAnnotation;
        protected double m_AnnotationXvalue;
        protected double m_AnnotationYvalue;

        /// <summary>
        /// How the subsets of each unit are drawn.
        /// </summary>
        protected Dictionary<ETUnit, SGraphPlottingMethod> mPlottingMethods = new Dictionary<ETUnit, SGraphPlottingMethod>();

        private bool mDataPoints = true;
        private GridStyle mGridLines = GridStyle.Thin;
        private DataShadows mShadows = DataShadows.None;
        private bool mAnnotations = true;

        #endregion

        #region Accessors

        /// <summary>
        /// The name of the kind of plot, for its titles and printing.
        /// </summary>
        public abstract string PlotStyle { get; }

        /// <summary>
        /// Whether the points of the data are marked on the lines.
        /// </summary>
        public bool DataPoints
        {
            get => mDataPoints;
            set
            {
                mDataPoints = value;
                ApplyDisplaySettings();
            }
        }

        public GridStyle GridLines
        {
            get => mGridLines;
            set
            {
                mGridLines = value;
                ApplyDisplaySettings();
            }
        }

        public DataShadows Shadows
        {
            get => mShadows;
            set
            {
                mShadows = value;
                ApplyDisplaySettings();
            }
        }

        /// <summary>
        /// Whether the graph annotations (labelled points) are shown.
        /// </summary>
        public bool Annotations
        {
            get => mAnnotations;
            set
            {
                mAnnotations = value;
                if (Pesgo1 != null) Pesgo1.PeAnnotation.Graph.Moveable = value;
            }
        }

        #endregion

        #region Abstract Methods

        public abstract void SetupGraph(object _diagram, string fileName = null, int width = 0, int height = 0);

        public abstract void PrintPreview(bool justPrint = false);

        public abstract BitmapSource GetImage();

        #endregion

        #region Public Methods

        /// <summary>
        /// Hands the plot to the print preview (or straight to the printer).
        /// </summary>
        public void PrintPreview(Action<UserControl, bool> switchToPrintPreview, bool justPrint)
        {
            switchToPrintPreview?.Invoke(this, justPrint);
        }

        public void CopyToClipboard()
        {
            BitmapSource image = GetImage();
            if (image != null)
            {
                Clipboard.SetImage(image);
            }
        }

        /// <summary>
        /// Lets the user set up the chart in the control's own dialog.
        /// </summary>
        public void DoCustomizeDialog()
        {
            Pesgo1.PeFunction.ShowCustomizeDialog();
        }

        public virtual void Pesgo1_MouseMove(object sender, MouseEventArgs e)
        {
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Makes the graph control on first use and shows it.
        /// </summary>
        protected void CreateGraph()
        {
            if (Pesgo1 != null) return;
            Pesgo1 = new PesgoWpf();
            Pesgo1.MouseMove += Pesgo1_MouseMove;
            Content = Pesgo1;
            sPlots.Add(new WeakReference<PlotBase>(this));
        }

        /// <summary>
        /// Sets the control's look from the display settings after a reset.
        /// </summary>
        protected void LoadCurrentSettings()
        {
            if (Pesgo1 == null) return;
            Pesgo1.PeColor.Desk = Colors.White;
            Pesgo1.PeConfigure.AntiAliasGraphics = true;
            Pesgo1.PeConfigure.AntiAliasText = true;
            Pesgo1.PeGrid.LineControl = GridLineControl.Both;
            Pesgo1.PeLegend.Style = LegendStyle.OneLine;
            ApplyDisplaySettings();
        }

        protected void SetupSubgraphColors()
        {
            if (Pesgo1 == null) return;
            for (int i = 0; i < m_nSubGraphs; i++)
            {
                Pesgo1.PeColor.SubsetColors[i] = sSubsetColors[i % sSubsetColors.Length];
                Pesgo1.PeLegend.SubsetLineTypes[i] = LineType.MediumSolid;
                Pesgo1.PeLegend.SubsetPointTypes[i] = PointType.DotSolid;
            }
        }

        /// <summary>
        /// Forgets the data of the last plot.
        /// </summary>
        protected void ClearGraphData()
        {
            m_nPointCount = 0;
            m_pXArray = null;
            m_pDataArray = new double[0][];
            m_pDataTitles = new string[0];
            m_pDataUnits = new ETUnit[0];
            m_pDataRange = new double[0];
            m_pDataMax = new double[0];
            m_pMainTitle = "";
            m_pSubTitles = new string[0];
            m_nSubTitles = 0;
            m_nXAnnotations = 0;
            m_pXAnnotationLocations = new double[0];
            m_pXAnnotations = new string[0];
            m_PointAnnotations = null;
            m_nGraphAnnotations = 0;
            m_bHaveAnnotation = false;
        }

        /// <summary>
        /// The main title and the first count of the subtitles.
        /// </summary>
        protected void SetTitles(string mainTitle, string[] titles, int count)
        {
            m_pMainTitle = mainTitle ?? "";
            m_nSubTitles = Math.Min(count, titles?.Length ?? 0);
            m_pSubTitles = (titles ?? new string[0]).Take(m_nSubTitles).ToArray();
        }

        /// <summary>
        /// Makes room for count points in arrays data arrays (the X array and arrays - 1
        /// subsets); false when there is nothing to plot.
        /// </summary>
        protected bool SetupGraphCounts(int subsets, int count, int arrays, bool maxMin)
        {
            if (count <= 0 || arrays < 2 || subsets < 1) return false;
            m_nSubGraphs = subsets;
            m_bMaxMinPlot = maxMin;
            m_nPointCount = count;
            int n = arrays - 1;
            m_pXArray = new double[count];
            m_pDataArray = Enumerable.Range(0, n).Select(_ => new double[count]).ToArray();
            m_pDataTitles = new string[n];
            m_pDataUnits = new ETUnit[n];
            m_pDataRange = new double[n];
            m_pDataMax = new double[n];
            return true;
        }

        /// <summary>
        /// The values of array index: 0 is the X array, 1 on the subsets. The values are in
        /// display units; the unit names the axis.
        /// </summary>
        protected void SetDataPoints(int index, double[] values, string name, ETUnit unit)
        {
            int count = Math.Min(values.Length, m_nPointCount);
            if (index == 0)
            {
                Array.Copy(values, m_pXArray, count);
                m_pXTitle = name ?? "";
                m_pXUnit = Unit.showUnit(unit);
                return;
            }
            int subset = index - 1;
            Array.Copy(values, m_pDataArray[subset], count);
            m_pDataTitles[subset] = name ?? "";
            m_pDataUnits[subset] = unit;
            m_pDataMax[subset] = count > 0 ? values.Take(count).Max() : 0;
            m_pDataRange[subset] = count > 0 ? m_pDataMax[subset] - values.Take(count).Min() : 0;
        }

        /// <summary>
        /// An X axis annotation; index counts from 1.
        /// </summary>
        protected void SetXAnnotations(int index, double location, string text)
        {
            if (index < 1) return;
            if (index > m_pXAnnotationLocations.Length)
            {
                Array.Resize(ref m_pXAnnotationLocations, index);
                Array.Resize(ref m_pXAnnotations, index);
            }
            m_pXAnnotationLocations[index - 1] = location;
            m_pXAnnotations[index - 1] = text ?? "";
            m_nXAnnotations = Math.Max(m_nXAnnotations, index);
        }

        /// <summary>
        /// The labelled points (x, y, label) drawn over the data, in the given colour.
        /// </summary>
        protected void SetDataPointAnnotations(List<Tuple<double, double, string>> annotations, Color color)
        {
            m_PointAnnotations = annotations?.ToArray() ?? new Tuple<double, double, string>[0];
            mPointAnnotationColor = color;
        }

        #endregion

        #region Static Methods

        private static readonly List<WeakReference<PlotBase>> sPlots = new List<WeakReference<PlotBase>>();

        /// <summary>
        /// Drops the display choices made on the open plots, which go back to the defaults and are
        /// drawn again with the current preferences.
        /// </summary>
        public static void ClearSettingsFiles()
        {
            sPlots.RemoveAll(r => !r.TryGetTarget(out _));
            foreach (var reference in sPlots)
            {
                reference.TryGetTarget(out PlotBase plot);
                plot.mDataPoints = true;
                plot.mGridLines = GridStyle.Thin;
                plot.mShadows = DataShadows.None;
                plot.LoadCurrentSettings();
            }
        }

        #endregion

        #region Private Methods

        private void ApplyDisplaySettings()
        {
            if (Pesgo1 == null) return;
            Pesgo1.PePlot.Method = mDataPoints ? SGraphPlottingMethod.PointsPlusLine : SGraphPlottingMethod.Line;
            Pesgo1.PeGrid.Style = mGridLines;
            Pesgo1.PePlot.DataShadows = mShadows;
            Pesgo1.Invalidate();
        }

        #endregion
    }
}
